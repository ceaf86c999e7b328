<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class form_swap
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(form_swap))
        Me.f5_button_getphysical = New System.Windows.Forms.Button()
        Me.f5_combobox = New FAT_Reader.form_main.ComboBoxReadOnly()
        Me.f5_label_info = New System.Windows.Forms.Label()
        Me.f5_groupbox_1 = New System.Windows.Forms.GroupBox()
        Me.f5_button_loadtable = New System.Windows.Forms.Button()
        Me.f5_button_close = New System.Windows.Forms.Button()
        Me.f5_button_savetable = New System.Windows.Forms.Button()
        Me.f5_gridview_1 = New FAT_Reader.form_main.GridViewDB()
        Me.f5_groupbox_1.SuspendLayout()
        CType(Me.f5_gridview_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'f5_button_getphysical
        '
        Me.f5_button_getphysical.Location = New System.Drawing.Point(13, 13)
        Me.f5_button_getphysical.Name = "f5_button_getphysical"
        Me.f5_button_getphysical.Size = New System.Drawing.Size(126, 23)
        Me.f5_button_getphysical.TabIndex = 0
        Me.f5_button_getphysical.UseVisualStyleBackColor = True
        '
        'f5_combobox
        '
        Me.f5_combobox.FormattingEnabled = True
        Me.f5_combobox.Location = New System.Drawing.Point(13, 42)
        Me.f5_combobox.Name = "f5_combobox"
        Me.f5_combobox.Size = New System.Drawing.Size(254, 21)
        Me.f5_combobox.TabIndex = 2
        '
        'f5_label_info
        '
        Me.f5_label_info.AutoSize = True
        Me.f5_label_info.Location = New System.Drawing.Point(291, 13)
        Me.f5_label_info.Name = "f5_label_info"
        Me.f5_label_info.Size = New System.Drawing.Size(10, 13)
        Me.f5_label_info.TabIndex = 1
        Me.f5_label_info.Text = "-"
        '
        'f5_groupbox_1
        '
        Me.f5_groupbox_1.Controls.Add(Me.f5_button_loadtable)
        Me.f5_groupbox_1.Controls.Add(Me.f5_button_close)
        Me.f5_groupbox_1.Controls.Add(Me.f5_button_savetable)
        Me.f5_groupbox_1.Controls.Add(Me.f5_gridview_1)
        Me.f5_groupbox_1.Location = New System.Drawing.Point(13, 69)
        Me.f5_groupbox_1.Name = "f5_groupbox_1"
        Me.f5_groupbox_1.Size = New System.Drawing.Size(451, 164)
        Me.f5_groupbox_1.TabIndex = 3
        Me.f5_groupbox_1.TabStop = False
        '
        'f5_button_loadtable
        '
        Me.f5_button_loadtable.Location = New System.Drawing.Point(191, 125)
        Me.f5_button_loadtable.Name = "f5_button_loadtable"
        Me.f5_button_loadtable.Size = New System.Drawing.Size(119, 23)
        Me.f5_button_loadtable.TabIndex = 0
        Me.f5_button_loadtable.UseVisualStyleBackColor = True
        '
        'f5_button_close
        '
        Me.f5_button_close.Location = New System.Drawing.Point(17, 125)
        Me.f5_button_close.Name = "f5_button_close"
        Me.f5_button_close.Size = New System.Drawing.Size(75, 23)
        Me.f5_button_close.TabIndex = 3
        Me.f5_button_close.Text = "Close"
        Me.f5_button_close.UseVisualStyleBackColor = True
        '
        'f5_button_savetable
        '
        Me.f5_button_savetable.Location = New System.Drawing.Point(316, 125)
        Me.f5_button_savetable.Name = "f5_button_savetable"
        Me.f5_button_savetable.Size = New System.Drawing.Size(119, 23)
        Me.f5_button_savetable.TabIndex = 2
        Me.f5_button_savetable.UseVisualStyleBackColor = True
        '
        'f5_gridview_1
        '
        Me.f5_gridview_1.AllowUserToAddRows = False
        Me.f5_gridview_1.AllowUserToDeleteRows = False
        Me.f5_gridview_1.AllowUserToResizeRows = False
        Me.f5_gridview_1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.f5_gridview_1.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.f5_gridview_1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.f5_gridview_1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.f5_gridview_1.Location = New System.Drawing.Point(17, 19)
        Me.f5_gridview_1.MultiSelect = False
        Me.f5_gridview_1.Name = "f5_gridview_1"
        Me.f5_gridview_1.ReadOnly = True
        Me.f5_gridview_1.RowHeadersVisible = False
        Me.f5_gridview_1.RowTemplate.Height = 17
        Me.f5_gridview_1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.f5_gridview_1.ShowCellToolTips = False
        Me.f5_gridview_1.Size = New System.Drawing.Size(418, 88)
        Me.f5_gridview_1.TabIndex = 1
        '
        'form_swap
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(476, 245)
        Me.Controls.Add(Me.f5_label_info)
        Me.Controls.Add(Me.f5_combobox)
        Me.Controls.Add(Me.f5_button_getphysical)
        Me.Controls.Add(Me.f5_groupbox_1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "form_swap"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.f5_groupbox_1.ResumeLayout(False)
        CType(Me.f5_gridview_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents f5_button_getphysical As System.Windows.Forms.Button
    Friend WithEvents f5_combobox As FAT_Reader.form_main.ComboBoxReadOnly
    Friend WithEvents f5_label_info As System.Windows.Forms.Label
    Friend WithEvents f5_groupbox_1 As System.Windows.Forms.GroupBox
    Friend WithEvents f5_gridview_1 As FAT_Reader.form_main.GridViewDB
    Friend WithEvents f5_button_close As System.Windows.Forms.Button
    Friend WithEvents f5_button_loadtable As System.Windows.Forms.Button
    Friend WithEvents f5_button_savetable As System.Windows.Forms.Button
End Class
