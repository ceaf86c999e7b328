<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class form_fixed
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
        Me.f4_groupbox_1 = New System.Windows.Forms.GroupBox()
        Me.f4_button_1 = New System.Windows.Forms.Button()
        Me.f4_label_1 = New System.Windows.Forms.Label()
        Me.f4_groupbox_1.SuspendLayout()
        Me.SuspendLayout()
        '
        'f4_groupbox_1
        '
        Me.f4_groupbox_1.Controls.Add(Me.f4_button_1)
        Me.f4_groupbox_1.Controls.Add(Me.f4_label_1)
        Me.f4_groupbox_1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte), True)
        Me.f4_groupbox_1.Location = New System.Drawing.Point(5, 0)
        Me.f4_groupbox_1.Name = "f4_groupbox_1"
        Me.f4_groupbox_1.Padding = New System.Windows.Forms.Padding(0)
        Me.f4_groupbox_1.Size = New System.Drawing.Size(230, 95)
        Me.f4_groupbox_1.TabIndex = 0
        Me.f4_groupbox_1.TabStop = False
        Me.f4_groupbox_1.Text = "Reading Queue List"
        '
        'f4_button_1
        '
        Me.f4_button_1.Location = New System.Drawing.Point(137, 56)
        Me.f4_button_1.Name = "f4_button_1"
        Me.f4_button_1.Size = New System.Drawing.Size(75, 23)
        Me.f4_button_1.TabIndex = 1
        Me.f4_button_1.Text = "Stop"
        Me.f4_button_1.UseVisualStyleBackColor = True
        '
        'f4_label_1
        '
        Me.f4_label_1.AutoSize = True
        Me.f4_label_1.Location = New System.Drawing.Point(18, 26)
        Me.f4_label_1.Name = "f4_label_1"
        Me.f4_label_1.Size = New System.Drawing.Size(0, 13)
        Me.f4_label_1.TabIndex = 0
        '
        'form_fixed
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(240, 100)
        Me.ControlBox = False
        Me.Controls.Add(Me.f4_groupbox_1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "form_fixed"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.f4_groupbox_1.ResumeLayout(False)
        Me.f4_groupbox_1.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents f4_groupbox_1 As System.Windows.Forms.GroupBox
    Friend WithEvents f4_button_1 As System.Windows.Forms.Button
    Friend WithEvents f4_label_1 As System.Windows.Forms.Label
End Class
