''' <summary>
''' Keeps a form from being moved by swallowing system move commands, clears form_main.stop_request
''' when loading, and after the form is shown, repaints it and calls form_main.mm_open_continue; its
''' button sets stop_request, a flag shared with form_main.
''' </summary>
Public Class form_fixed
    Inherits Form

#Region "Overrides"
    'this portion of code disables the movement of the form.  To revoke it, just comment this function
    Private Const WM_SYSCOMMAND As Integer = &H112
    Private Const SC_MOVE As Integer = &HF010

    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        If m.Msg = WM_SYSCOMMAND Then
            ' Masking allows extra low bits, e.g. &HF012 And &HF010 = &HF010, so a title-bar drag
            ' still matches.
            If (m.WParam.ToInt32() And SC_MOVE) = SC_MOVE Then
                ' Zeroing the message passes the base a null message in place of the move.
                m.Msg = 0
                m.LParam = System.IntPtr.Zero
                m.WParam = System.IntPtr.Zero
                m.Result = System.IntPtr.Zero
            End If
        End If
        MyBase.WndProc(m)
    End Sub

#End Region

    Private Sub form_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        form_main.stop_request = False
    End Sub

    Private Sub form_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        Me.Refresh()
        form_main.mm_open_continue()
    End Sub

    Private Sub f4_button_1_Click(sender As System.Object, e As System.EventArgs) Handles f4_button_1.Click
        form_main.stop_request = True
    End Sub
End Class
