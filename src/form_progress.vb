' Drives and reports a subdirectory scan whose state lives in form_main.recurse_status, which this
' dialog both reads and writes. The main button starts the scan through
' form_main.mm_addsubdirs_continue, flags a cancel while checking, or hides the dialog once
' stopped. The checkbox handlers make the three sort options and the two deleted-item options act
' like radio groups, so after any click exactly one option in each group is checked.
Imports System.ComponentModel

Public Class form_progress

    Private Sub form_progress_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

    End Sub

    Private Sub form_progress_Shown(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Shown
    End Sub

    Private Sub Form_progress_Closing(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        ' Hides the window only when no scan is in progress; during Checking or CancelPressed this
        ' handler does nothing.
        If form_main.recurse_status = form_main.RecurseStatus.NotStarted Or form_main.recurse_status = form_main.RecurseStatus.Stopped Then Me.Hide()
    End Sub

    Private Sub f3_button_1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles f3_button_1.Click
        ' The same button starts, cancels, ignores repeat presses or dismisses, depending on the
        ' scan state.
        Select Case form_main.recurse_status
            Case form_main.RecurseStatus.NotStarted
                form_main.mm_addsubdirs_continue()
                Exit Sub
            Case form_main.RecurseStatus.Checking
                ' Only sets the shared flag; nothing here stops the scan directly.
                form_main.recurse_status = form_main.RecurseStatus.CancelPressed
                Exit Sub
            Case form_main.RecurseStatus.CancelPressed
                ' A second press while a cancel is pending is ignored.
                Exit Sub
            Case form_main.RecurseStatus.Stopped
                Me.Hide()
                Exit Sub
        End Select
    End Sub

    Private Sub f3_button_2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles f3_button_2.Click
        Me.Hide()
    End Sub

    Private Sub s3_cbox_sort_ASC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles s3_cbox_sort_ASC.Click
        If s3_cbox_sort_ASC.Checked Then
            s3_cbox_sort_DESC.Checked = False
            s3_cbox_no_sort.Checked = False
        Else
            ' Re-checks the box when the user clicks it off, so the sort choice is never left
            ' empty.
            s3_cbox_sort_ASC.Checked = True
        End If
    End Sub
    Private Sub s3_cbox_sort_DESC_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles s3_cbox_sort_DESC.Click
        If s3_cbox_sort_DESC.Checked Then
            s3_cbox_sort_ASC.Checked = False
            s3_cbox_no_sort.Checked = False
        Else
            s3_cbox_sort_DESC.Checked = True
        End If
    End Sub

    Private Sub s3_cbox_no_sort_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles s3_cbox_no_sort.Click
        If s3_cbox_no_sort.Checked Then
            s3_cbox_sort_ASC.Checked = False
            s3_cbox_sort_DESC.Checked = False
        Else
            s3_cbox_no_sort.Checked = True
        End If
    End Sub

    Private Sub s3_cbox_deleted_remove_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles s3_cbox_deleted_remove.Click
        If s3_cbox_deleted_remove.Checked Then
            s3_cbox_deleted_toend.Checked = False
        Else
            ' Unchecking remove falls back to the toend option so one of the pair stays selected.
            s3_cbox_deleted_toend.Checked = True
        End If
    End Sub

    Private Sub s3_cbox_deleted_toend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles s3_cbox_deleted_toend.Click
        If s3_cbox_deleted_toend.Checked Then
            s3_cbox_deleted_remove.Checked = False
        Else
            ' Re-checks toend only when remove is also unchecked, keeping one of the pair
            ' selected.
            If Not s3_cbox_deleted_remove.Checked Then
                s3_cbox_deleted_toend.Checked = True
            End If
        End If
    End Sub

    Private Sub s3_cbox_lfn_remove_long_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles s3_cbox_lfn_remove_long.Click
        ' Passes the checkbox itself to form_main rather than its checked value.
        form_main.RemoveLongConfirmed(Me.s3_cbox_lfn_remove_long)
    End Sub


End Class
