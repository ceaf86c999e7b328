'variable name: f2
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class form_copyright
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(form_copyright))
        Me.f2_button_donate = New System.Windows.Forms.Button()
        Me.f2_button_close = New System.Windows.Forms.Button()
        Me.f2_groupbox_1 = New System.Windows.Forms.GroupBox()
        Me.f2_picturebox_1 = New System.Windows.Forms.PictureBox()
        Me.f2_label_1 = New System.Windows.Forms.Label()
        Me.f2_label_2 = New System.Windows.Forms.Label()
        Me.f2_label_3 = New System.Windows.Forms.Label()
        Me.f2_groupbox_1.SuspendLayout()
        CType(Me.f2_picturebox_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'f2_button_donate
        '
        Me.f2_button_donate.BackColor = System.Drawing.SystemColors.Control
        Me.f2_button_donate.BackgroundImage = My.Resources.btn_donate_small
        Me.f2_button_donate.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Zoom
        Me.f2_button_donate.FlatAppearance.BorderSize = 0
        Me.f2_button_donate.FlatAppearance.MouseDownBackColor = System.Drawing.Color.Transparent
        Me.f2_button_donate.FlatAppearance.MouseOverBackColor = System.Drawing.Color.Transparent
        Me.f2_button_donate.FlatStyle = System.Windows.Forms.FlatStyle.Flat
        Me.f2_button_donate.ForeColor = System.Drawing.Color.Transparent
        Me.f2_button_donate.Location = New System.Drawing.Point(124, 138)
        Me.f2_button_donate.Name = "f2_button_donate"
        Me.f2_button_donate.Size = New System.Drawing.Size(65, 22)
        Me.f2_button_donate.TabIndex = 1
        Me.f2_button_donate.UseVisualStyleBackColor = False
        '
        'f2_button_close
        '
        Me.f2_button_close.Location = New System.Drawing.Point(206, 138)
        Me.f2_button_close.Name = "f2_button_close"
        Me.f2_button_close.Size = New System.Drawing.Size(70, 23)
        Me.f2_button_close.TabIndex = 0
        Me.f2_button_close.Text = "Close"
        Me.f2_button_close.UseVisualStyleBackColor = True
        '
        'f2_groupbox_1
        '
        Me.f2_groupbox_1.Controls.Add(Me.f2_button_donate)
        Me.f2_groupbox_1.Controls.Add(Me.f2_picturebox_1)
        Me.f2_groupbox_1.Controls.Add(Me.f2_label_1)
        Me.f2_groupbox_1.Controls.Add(Me.f2_label_2)
        Me.f2_groupbox_1.Controls.Add(Me.f2_label_3)
        Me.f2_groupbox_1.Controls.Add(Me.f2_button_close)
        Me.f2_groupbox_1.Location = New System.Drawing.Point(12, 12)
        Me.f2_groupbox_1.Name = "f2_groupbox_1"
        Me.f2_groupbox_1.Size = New System.Drawing.Size(293, 177)
        Me.f2_groupbox_1.TabIndex = 2
        Me.f2_groupbox_1.TabStop = False
        Me.f2_groupbox_1.Text = "FAT Reader v0.8 rev.1"
        '
        'f2_picturebox_1
        '
        Me.f2_picturebox_1.BackColor = System.Drawing.SystemColors.Control
        Me.f2_picturebox_1.BackgroundImageLayout = System.Windows.Forms.ImageLayout.Center
        Me.f2_picturebox_1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.f2_picturebox_1.Image = CType(resources.GetObject("f2_picturebox_1.Image"), System.Drawing.Image)
        Me.f2_picturebox_1.Location = New System.Drawing.Point(18, 25)
        Me.f2_picturebox_1.Name = "f2_picturebox_1"
        Me.f2_picturebox_1.Size = New System.Drawing.Size(89, 115)
        Me.f2_picturebox_1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.f2_picturebox_1.TabIndex = 3
        Me.f2_picturebox_1.TabStop = False
        '
        'f2_label_1
        '
        Me.f2_label_1.AutoSize = True
        Me.f2_label_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.f2_label_1.Location = New System.Drawing.Point(124, 20)
        Me.f2_label_1.Name = "f2_label_1"
        Me.f2_label_1.Size = New System.Drawing.Size(148, 13)
        Me.f2_label_1.TabIndex = 4
        Me.f2_label_1.Text = "Written by: Robin Mayfield"
        '
        'f2_label_2
        '
        Me.f2_label_2.AutoSize = True
        Me.f2_label_2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.28!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.f2_label_2.ForeColor = System.Drawing.Color.Blue
        Me.f2_label_2.Location = New System.Drawing.Point(124, 32)
        Me.f2_label_2.Name = "f2_label_2"
        Me.f2_label_2.Size = New System.Drawing.Size(120, 15)
        Me.f2_label_2.TabIndex = 5
        Me.f2_label_2.Text = "r.mayfield@mail.example"
        '
        'f2_label_3
        '
        Me.f2_label_3.AutoSize = True
        Me.f2_label_3.Location = New System.Drawing.Point(122, 60)
        Me.f2_label_3.Name = "f2_label_3"
        Me.f2_label_3.Size = New System.Drawing.Size(154, 65)
        Me.f2_label_3.TabIndex = 6
        Me.f2_label_3.Text = "Even though this program has" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "been tested thorough" & _
            "ly, it might" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "still contain bugs." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & _
            "Use at your own risk."
        '
        'form_copyright
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(317, 201)
        Me.Controls.Add(Me.f2_groupbox_1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "form_copyright"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "Copyright Info"
        Me.f2_groupbox_1.ResumeLayout(False)
        Me.f2_groupbox_1.PerformLayout()
        CType(Me.f2_picturebox_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents f2_button_donate As System.Windows.Forms.Button
    Friend WithEvents f2_button_close As System.Windows.Forms.Button
    Friend WithEvents f2_groupbox_1 As System.Windows.Forms.GroupBox
    Friend WithEvents f2_picturebox_1 As System.Windows.Forms.PictureBox
    Friend WithEvents f2_label_1 As System.Windows.Forms.Label
    Friend WithEvents f2_label_2 As System.Windows.Forms.Label
    Friend WithEvents f2_label_3 As System.Windows.Forms.Label
End Class
