Imports System.Windows.Forms.Form
Imports FAT_Reader.form_main
Imports System.ComponentModel

'variable name: f2
Public Class form_copyright
    ''' <summary>
    ''' Rolling buffer of recently typed letters, capped at ten characters so the codeword checks
    ''' only see recent input.
    ''' </summary>
    Dim lastkeys As String

    Private Sub form_copyright_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.KeyPreview = True 'so the form below can grap the keypresses
        lastkeys = ""

        f2_label_1.Text = form_main.CryptToString(form_main.f2_label_1_crypt)
        f2_label_2.Text = form_main.CryptToString(form_main.f2_label_2_crypt)
    End Sub

    Private Sub form_copyright_Closing(ByVal sender As Object, ByVal e As CancelEventArgs) Handles Me.Closing
        Me.Hide()
    End Sub

    Private Sub f2_button_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles f2_button_close.Click
        Me.Hide()
    End Sub

    Private Sub form_copyright_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyUp
        e.Handled = False

        ' For letter keys the KeyCode equals the uppercase ASCII code, so pressing A gives 'A'
        ' with or without Shift; other keys give characters that fail the pattern below.
        Dim k As Char = Convert.ToChar(CInt(e.KeyCode))
        Dim hc_1, hc_2, hc_3_ As String

        If k Like "[A-Z]" Then
            lastkeys = lastkeys & k
            ' Dropping the first character keeps at most ten; for example, eleven letters
            ' ABCDEFGHIJK leave BCDEFGHIJK.
            If lastkeys.Length > 10 Then lastkeys = lastkeys.Substring(1)
        End If

        hc_1 = form_main.CryptToString(form_main.codeword_1_crypt)
        hc_2 = form_main.CryptToString(form_main.codeword_2_crypt)

        ' Contains lets a codeword match anywhere in the buffer, and the first codeword wins if
        ' both match; clearing the buffer afterwards stops the next keypress from toggling again.
        If lastkeys.Contains(hc_1) Then
            If form_main.label_ntres.Visible = False Then
                hc_3_ = form_main.CryptToString(form_main.skip_DIR_NTRes_crypt)
                form_main.label_ntres.Text = hc_3_
                form_main.label_ntres.Tag = 0
                form_main.label_ntres.Visible = True
            Else
                form_main.label_ntres.Visible = False
            End If
            lastkeys = ""
            Me.Hide()
        ElseIf lastkeys.Contains(hc_2) Then
            If form_main.mm_swap.Visible = False Then
                form_main.mm_swap.Visible = True
            Else
                form_main.mm_swap.Visible = False
            End If
            lastkeys = ""
            Me.Hide()
        End If

    End Sub

    Private Sub f2_button_donate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles f2_button_donate.Click
        'the currently anonyme paypal-shop link:
        Dim paypalURL As String
        'a test page:
        Dim testURL As String = form_main.CryptToString(form_main.testURL_crypt)

        'http request test performed to find out if the paypal site is
        'at least reachable
        Dim req As Net.HttpWebRequest
        Dim res As Net.WebResponse
        'a quick test to see if www.paypal.com is 'living'
        Try
            req = CType(Net.WebRequest.Create(testURL), Net.HttpWebRequest)
            With req
                ' Timeout is in milliseconds, so the check gives up after six seconds and ends in
                ' the Catch message.
                .Timeout = 6000
                .Proxy = Net.WebRequest.DefaultWebProxy
            End With
            ' An error status also throws here, so the link is opened only after a successful
            ' response; closing the response releases the connection.
            res = req.GetResponse()
            res.Close()
        Catch ex As Exception
            MessageBox.Show("Paypal does not seem to be reachable" & vbCrLf & "or response took too long" & vbCrLf & vbCrLf & "... but PLEASE don't let that stop you, ok?  ;)", "Donate", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
            Exit Sub
        End Try

        'open link
        paypalURL = form_main.CryptToString(form_main.donateURL_crypt)
        Try
            ' Passing a URL to Process.Start hands it to the system's default handler.
            Process.Start(paypalURL)
        Catch ex As Exception
            MessageBox.Show("Unable to connect to PayPal", "Donate", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End Try

    End Sub

    Private Sub f2_button_donate_MouseHover(ByVal sender As Object, ByVal e As System.EventArgs) Handles f2_button_donate.MouseMove
        ' This handler runs on MouseMove, not MouseHover, so the button shows the dark image while
        ' the pointer moves over it, and MouseLeave restores the normal image.
        f2_button_donate.BackgroundImage = My.Resources.btn_donate_small_dark
    End Sub

    Private Sub f2_button_donate_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles f2_button_donate.MouseLeave
        f2_button_donate.BackgroundImage = My.Resources.btn_donate_small
    End Sub

End Class
