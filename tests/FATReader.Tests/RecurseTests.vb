''' <summary>
''' Drives Add Subdirectories and Remove Subdirectories from the main window in professional mode.
''' The Recurse helper opens the progress dialog through Dialogs, lets each test tick boxes and
''' press buttons there, and returns the dialog's last info text. Each test then reads the queue
''' back with QueueFileTests.Queued, one text line per folder.
''' </summary>
Public Class RecurseTests

    ''' <summary>
    ''' Add Subdirectories: answer sets the Recurse dialog's boxes and presses its buttons; returns
    ''' the dialog's last status text.
    ''' </summary>
    Private Shared Function Recurse(ByVal f As FAT_Reader.form_main, ByVal answer As Action(Of FAT_Reader.form_progress)) As String
        Dim info As String = Nothing
        Dialogs(Sub() f.mm_addsubdirs.PerformClick(),
                Function(d, text)
                    ' MessageBoxes get OK. The progress dialog gets DialogResult.None, since
                    ' answer is what closes it.
                    If text IsNot Nothing Then Return DialogResult.OK
                    Dim p = DirectCast(d, FAT_Reader.form_progress)
                    answer(p)
                    ' This is read after answer has run, so it holds the summary left by the
                    ' finished, stopped or cancelled run.
                    info = p.f3_info_label.Text
                    Return DialogResult.None
                End Function)
        Return info
    End Function

    ''' <summary>
    ''' The first press starts the run, and the check expects it to be done by the time that click
    ''' returns, with the button reading Close. The second press closes the dialog.
    ''' </summary>
    Private Shared Sub StartAndClose(ByVal p As FAT_Reader.form_progress)
        p.f3_button_1.PerformClick()
        Assert.Equal("Close", p.f3_button_1.Text)
        p.f3_button_1.PerformClick()
    End Sub

    <Fact>
    Public Sub AddSubdirectoriesQueuesEveryFolderWithTheChosenOptions()
        Dim img = MakeImage(16)
        Dim f = NewMain()
        OpenImage(f, img)
        Run(Sub() f.mm_professionalmode.PerformClick())
        Dim info = Recurse(f, Sub(p)
                                  Click(p.s3_cbox_sort_ASC)
                                  Click(p.s3_cbox_deleted_remove)
                                  StartAndClose(p)
                              End Sub)
        Assert.Equal("Subdirectories added: 4" & vbCrLf & "Subdirectories updated: 0", info)
        Dim q = QueueFileTests.Queued(f)
        Assert.Equal(4, q.Length)
        Assert.Equal("E:\Docs:.,..,README.TXT,Sub -del", q(0))
        Assert.Equal("E:\Docs\Sub:.,..", q(1))
        Assert.StartsWith("E:\Long Folder Name:.,..,F10.TXT,F11.TXT", q(2))
        Assert.EndsWith("F29.TXT -del", q(2))
        Assert.Equal("E:\Zeta:.,..", q(3))
        ' After the dialog closes, the main window is back in the root and enabled again.
        Run(Sub() Assert.True(f.textbox_1.Text = "E:\" And f.Enabled))

        ' Run again with the default boxes, the same four folders count as updated and none as
        ' added.
        info = Recurse(f, AddressOf StartAndClose)
        Assert.Equal("Subdirectories added: 0" & vbCrLf & "Subdirectories updated: 4", info)
    End Sub

    <Fact>
    Public Sub StopAndCancelQueueNothing()
        Dim img = MakeImage(12)
        Dim f = NewMain()
        OpenImage(f, img)
        Run(Sub() f.mm_professionalmode.PerformClick())
        Recurse(f, Sub(p) p.f3_button_2.PerformClick())
        Assert.Empty(QueueFileTests.Queued(f))

        ' Stop pressed while the subfolders are counted
        Dim info = Recurse(f, Sub(p)
                                  ' Presses Stop as soon as the info label starts with Checking,
                                  ' so the stop lands while the subfolders are counted.
                                  AddHandler p.f3_info_label.TextChanged, Sub(s, e)
                                                                              If p.f3_info_label.Text.StartsWith("Checking") Then p.f3_button_1.PerformClick()
                                                                          End Sub
                                  StartAndClose(p)
                              End Sub)
        Assert.Equal("Subdirectories added: 0" & vbCrLf & "Subdirectories updated: 0", info)
        Assert.Empty(QueueFileTests.Queued(f))
    End Sub

    <Fact>
    Public Sub RemoveSubdirectoriesTakesTheFolderAndItsSubfolders()
        Dim img = MakeImage(32)
        Dim f = NewMain()
        OpenImage(f, img)
        Run(Sub() f.mm_professionalmode.PerformClick())
        Recurse(f, AddressOf StartAndClose)
        DoubleClick(f, RowOf(f, "Docs"))
        Assert.Equal({"Subdirectories removed:  2"}, Messages(Sub() f.mm_removesubdirs.PerformClick()))
        Assert.Equal({"No matching subdirectories found"}, Messages(Sub() f.mm_removesubdirs.PerformClick()))
        ' Searching for the colon from index 2 skips the drive's colon. For "E:\Zeta:.,.." the
        ' colon is found at 7, which leaves "E:\Zeta".
        Assert.Equal({"E:\Long Folder Name", "E:\Zeta"}, QueueFileTests.Queued(f).Select(Function(q) q.Substring(0, q.IndexOf(":", 2))))
    End Sub

End Class
