<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class form_progress
    Inherits System.Windows.Forms.Form

    'Form esegue l'override del metodo Dispose per pulire l'elenco dei componenti.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Richiesto da Progettazione Windows Form
    Private components As System.ComponentModel.IContainer

    'NOTA: la procedura che segue è richiesta da Progettazione Windows Form
    'Può essere modificata in Progettazione Windows Form.  
    'Non modificarla mediante l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(form_progress))
        Me.f3_groupbox_1 = New System.Windows.Forms.GroupBox()
        Me.s3_cbox_no_sort = New System.Windows.Forms.CheckBox()
        Me.s3_cbox_sort_DESC = New System.Windows.Forms.CheckBox()
        Me.s3_cbox_sort_ASC = New System.Windows.Forms.CheckBox()
        Me.f3_groupbox_2 = New System.Windows.Forms.GroupBox()
        Me.s3_cbox_deleted_toend = New System.Windows.Forms.CheckBox()
        Me.s3_cbox_deleted_remove = New System.Windows.Forms.CheckBox()
        Me.f3_groupbox_3 = New System.Windows.Forms.GroupBox()
        Me.s3_cbox_lfn_remove_long = New System.Windows.Forms.CheckBox()
        Me.s3_cbox_lfn_remove_short = New System.Windows.Forms.CheckBox()
        Me.f3_groupbox_4 = New System.Windows.Forms.GroupBox()
        Me.f3_pbar_1 = New System.Windows.Forms.ProgressBar()
        Me.f3_progress_label_0 = New System.Windows.Forms.Label()
        Me.f3_progress_label_100 = New System.Windows.Forms.Label()
        Me.f3_info_label = New System.Windows.Forms.Label()
        Me.f3_button_1 = New System.Windows.Forms.Button()
        Me.f3_button_2 = New System.Windows.Forms.Button()
        Me.f3_groupbox_1.SuspendLayout()
        Me.f3_groupbox_2.SuspendLayout()
        Me.f3_groupbox_3.SuspendLayout()
        Me.f3_groupbox_4.SuspendLayout()
        Me.SuspendLayout()
        '
        'f3_groupbox_1
        '
        Me.f3_groupbox_1.Controls.Add(Me.s3_cbox_no_sort)
        Me.f3_groupbox_1.Controls.Add(Me.s3_cbox_sort_DESC)
        Me.f3_groupbox_1.Controls.Add(Me.s3_cbox_sort_ASC)
        Me.f3_groupbox_1.Location = New System.Drawing.Point(11, 12)
        Me.f3_groupbox_1.Name = "f3_groupbox_1"
        Me.f3_groupbox_1.Size = New System.Drawing.Size(127, 70)
        Me.f3_groupbox_1.TabIndex = 0
        Me.f3_groupbox_1.TabStop = False
        Me.f3_groupbox_1.Text = "Sort Order"
        '
        's3_cbox_no_sort
        '
        Me.s3_cbox_no_sort.AutoSize = True
        Me.s3_cbox_no_sort.Location = New System.Drawing.Point(9, 48)
        Me.s3_cbox_no_sort.Name = "s3_cbox_no_sort"
        Me.s3_cbox_no_sort.Size = New System.Drawing.Size(62, 17)
        Me.s3_cbox_no_sort.TabIndex = 2
        Me.s3_cbox_no_sort.Text = "No Sort"
        Me.s3_cbox_no_sort.UseVisualStyleBackColor = True
        '
        's3_cbox_sort_DESC
        '
        Me.s3_cbox_sort_DESC.AutoSize = True
        Me.s3_cbox_sort_DESC.Location = New System.Drawing.Point(9, 32)
        Me.s3_cbox_sort_DESC.Name = "s3_cbox_sort_DESC"
        Me.s3_cbox_sort_DESC.Size = New System.Drawing.Size(109, 17)
        Me.s3_cbox_sort_DESC.TabIndex = 1
        Me.s3_cbox_sort_DESC.Text = "DESCending Sort"
        Me.s3_cbox_sort_DESC.UseVisualStyleBackColor = True
        '
        's3_cbox_sort_ASC
        '
        Me.s3_cbox_sort_ASC.AutoSize = True
        Me.s3_cbox_sort_ASC.Location = New System.Drawing.Point(9, 16)
        Me.s3_cbox_sort_ASC.Name = "s3_cbox_sort_ASC"
        Me.s3_cbox_sort_ASC.Size = New System.Drawing.Size(101, 17)
        Me.s3_cbox_sort_ASC.TabIndex = 0
        Me.s3_cbox_sort_ASC.Text = "ASCending Sort"
        Me.s3_cbox_sort_ASC.UseVisualStyleBackColor = True
        '
        'f3_groupbox_2
        '
        Me.f3_groupbox_2.Controls.Add(Me.s3_cbox_deleted_toend)
        Me.f3_groupbox_2.Controls.Add(Me.s3_cbox_deleted_remove)
        Me.f3_groupbox_2.Location = New System.Drawing.Point(144, 12)
        Me.f3_groupbox_2.Name = "f3_groupbox_2"
        Me.f3_groupbox_2.Size = New System.Drawing.Size(145, 70)
        Me.f3_groupbox_2.TabIndex = 1
        Me.f3_groupbox_2.TabStop = False
        Me.f3_groupbox_2.Text = "Deleted Entries"
        '
        's3_cbox_deleted_toend
        '
        Me.s3_cbox_deleted_toend.AutoSize = True
        Me.s3_cbox_deleted_toend.Location = New System.Drawing.Point(9, 32)
        Me.s3_cbox_deleted_toend.Name = "s3_cbox_deleted_toend"
        Me.s3_cbox_deleted_toend.Size = New System.Drawing.Size(126, 17)
        Me.s3_cbox_deleted_toend.TabIndex = 1
        Me.s3_cbox_deleted_toend.Text = "Move Entries To End"
        Me.s3_cbox_deleted_toend.UseVisualStyleBackColor = True
        '
        's3_cbox_deleted_remove
        '
        Me.s3_cbox_deleted_remove.AutoSize = True
        Me.s3_cbox_deleted_remove.Location = New System.Drawing.Point(9, 16)
        Me.s3_cbox_deleted_remove.Name = "s3_cbox_deleted_remove"
        Me.s3_cbox_deleted_remove.Size = New System.Drawing.Size(101, 17)
        Me.s3_cbox_deleted_remove.TabIndex = 0
        Me.s3_cbox_deleted_remove.Text = "Remove Entries"
        Me.s3_cbox_deleted_remove.UseVisualStyleBackColor = True
        '
        'f3_groupbox_3
        '
        Me.f3_groupbox_3.Controls.Add(Me.s3_cbox_lfn_remove_long)
        Me.f3_groupbox_3.Controls.Add(Me.s3_cbox_lfn_remove_short)
        Me.f3_groupbox_3.Location = New System.Drawing.Point(295, 12)
        Me.f3_groupbox_3.Name = "f3_groupbox_3"
        Me.f3_groupbox_3.Size = New System.Drawing.Size(135, 70)
        Me.f3_groupbox_3.TabIndex = 2
        Me.f3_groupbox_3.TabStop = False
        Me.f3_groupbox_3.Text = "LFN Entries"
        '
        's3_cbox_lfn_remove_long
        '
        Me.s3_cbox_lfn_remove_long.AutoSize = True
        Me.s3_cbox_lfn_remove_long.Location = New System.Drawing.Point(9, 32)
        Me.s3_cbox_lfn_remove_long.Name = "s3_cbox_lfn_remove_long"
        Me.s3_cbox_lfn_remove_long.Size = New System.Drawing.Size(114, 17)
        Me.s3_cbox_lfn_remove_long.TabIndex = 1
        Me.s3_cbox_lfn_remove_long.Text = "Remove Real LFN"
        Me.s3_cbox_lfn_remove_long.UseVisualStyleBackColor = True
        '
        's3_cbox_lfn_remove_short
        '
        Me.s3_cbox_lfn_remove_short.AutoSize = True
        Me.s3_cbox_lfn_remove_short.Location = New System.Drawing.Point(9, 16)
        Me.s3_cbox_lfn_remove_short.Name = "s3_cbox_lfn_remove_short"
        Me.s3_cbox_lfn_remove_short.Size = New System.Drawing.Size(107, 17)
        Me.s3_cbox_lfn_remove_short.TabIndex = 0
        Me.s3_cbox_lfn_remove_short.Text = "Remove 8.3 LFN"
        Me.s3_cbox_lfn_remove_short.UseVisualStyleBackColor = True
        '
        'f3_groupbox_4
        '
        Me.f3_groupbox_4.Controls.Add(Me.f3_pbar_1)
        Me.f3_groupbox_4.Controls.Add(Me.f3_progress_label_0)
        Me.f3_groupbox_4.Controls.Add(Me.f3_progress_label_100)
        Me.f3_groupbox_4.Controls.Add(Me.f3_info_label)
        Me.f3_groupbox_4.Controls.Add(Me.f3_button_1)
        Me.f3_groupbox_4.Controls.Add(Me.f3_button_2)
        Me.f3_groupbox_4.Location = New System.Drawing.Point(11, 88)
        Me.f3_groupbox_4.Name = "f3_groupbox_4"
        Me.f3_groupbox_4.Size = New System.Drawing.Size(419, 129)
        Me.f3_groupbox_4.TabIndex = 3
        Me.f3_groupbox_4.TabStop = False
        Me.f3_groupbox_4.Text = "Progress Status"
        '
        'f3_pbar_1
        '
        Me.f3_pbar_1.ForeColor = System.Drawing.Color.Navy
        Me.f3_pbar_1.Location = New System.Drawing.Point(19, 25)
        Me.f3_pbar_1.Name = "f3_pbar_1"
        Me.f3_pbar_1.Size = New System.Drawing.Size(379, 18)
        Me.f3_pbar_1.Step = 1
        Me.f3_pbar_1.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        Me.f3_pbar_1.TabIndex = 0
        '
        'f3_progress_label_0
        '
        Me.f3_progress_label_0.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.f3_progress_label_0.AutoSize = True
        Me.f3_progress_label_0.Location = New System.Drawing.Point(16, 46)
        Me.f3_progress_label_0.Name = "f3_progress_label_0"
        Me.f3_progress_label_0.Size = New System.Drawing.Size(21, 13)
        Me.f3_progress_label_0.TabIndex = 1
        Me.f3_progress_label_0.Text = "0%"
        '
        'f3_progress_label_100
        '
        Me.f3_progress_label_100.Anchor = System.Windows.Forms.AnchorStyles.Top
        Me.f3_progress_label_100.AutoSize = True
        Me.f3_progress_label_100.Location = New System.Drawing.Point(365, 46)
        Me.f3_progress_label_100.Name = "f3_progress_label_100"
        Me.f3_progress_label_100.Size = New System.Drawing.Size(33, 13)
        Me.f3_progress_label_100.TabIndex = 2
        Me.f3_progress_label_100.Text = "100%"
        '
        'f3_info_label
        '
        Me.f3_info_label.AutoSize = True
        Me.f3_info_label.Location = New System.Drawing.Point(31, 71)
        Me.f3_info_label.Name = "f3_info_label"
        Me.f3_info_label.Size = New System.Drawing.Size(10, 13)
        Me.f3_info_label.TabIndex = 3
        Me.f3_info_label.Text = "-"
        '
        'f3_button_1
        '
        Me.f3_button_1.Location = New System.Drawing.Point(330, 93)
        Me.f3_button_1.Name = "f3_button_1"
        Me.f3_button_1.Size = New System.Drawing.Size(75, 23)
        Me.f3_button_1.TabIndex = 4
        Me.f3_button_1.Text = "Start"
        Me.f3_button_1.UseVisualStyleBackColor = True
        '
        'f3_button_2
        '
        Me.f3_button_2.Location = New System.Drawing.Point(249, 93)
        Me.f3_button_2.Name = "f3_button_2"
        Me.f3_button_2.Size = New System.Drawing.Size(75, 23)
        Me.f3_button_2.TabIndex = 5
        Me.f3_button_2.Text = "Cancel"
        Me.f3_button_2.UseVisualStyleBackColor = True
        '
        'form_progress
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(442, 229)
        Me.Controls.Add(Me.f3_groupbox_1)
        Me.Controls.Add(Me.f3_groupbox_2)
        Me.Controls.Add(Me.f3_groupbox_3)
        Me.Controls.Add(Me.f3_groupbox_4)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "form_progress"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Recurse Subdirectories"
        Me.f3_groupbox_1.ResumeLayout(False)
        Me.f3_groupbox_1.PerformLayout()
        Me.f3_groupbox_2.ResumeLayout(False)
        Me.f3_groupbox_2.PerformLayout()
        Me.f3_groupbox_3.ResumeLayout(False)
        Me.f3_groupbox_3.PerformLayout()
        Me.f3_groupbox_4.ResumeLayout(False)
        Me.f3_groupbox_4.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents f3_groupbox_1 As System.Windows.Forms.GroupBox
    Friend WithEvents f3_groupbox_2 As System.Windows.Forms.GroupBox
    Friend WithEvents f3_groupbox_3 As System.Windows.Forms.GroupBox
    Friend WithEvents f3_groupbox_4 As System.Windows.Forms.GroupBox
    Friend WithEvents f3_pbar_1 As System.Windows.Forms.ProgressBar
    Friend WithEvents f3_progress_label_0 As System.Windows.Forms.Label
    Friend WithEvents f3_progress_label_100 As System.Windows.Forms.Label
    Friend WithEvents f3_info_label As System.Windows.Forms.Label
    Friend WithEvents f3_button_1 As System.Windows.Forms.Button
    Friend WithEvents f3_button_2 As System.Windows.Forms.Button
    Friend WithEvents s3_cbox_sort_ASC As System.Windows.Forms.CheckBox
    Friend WithEvents s3_cbox_sort_DESC As System.Windows.Forms.CheckBox
    Friend WithEvents s3_cbox_no_sort As System.Windows.Forms.CheckBox
    Friend WithEvents s3_cbox_deleted_remove As System.Windows.Forms.CheckBox
    Friend WithEvents s3_cbox_deleted_toend As System.Windows.Forms.CheckBox
    Friend WithEvents s3_cbox_lfn_remove_short As System.Windows.Forms.CheckBox
    Friend WithEvents s3_cbox_lfn_remove_long As System.Windows.Forms.CheckBox
End Class
