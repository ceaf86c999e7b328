Imports System.IO

Public Class MenuTests

    <Fact>
    Public Sub ModesShowAndHideOptionGroupsAndMenuItems()
        Dim f = NewMain()
        Run(Sub()
                f.mm_professionalmode.PerformClick()
                ' Both mode items are asserted after each click, so a handler that checks one item
                ' without clearing the other fails here.
                Assert.True(f.mm_professionalmode.Checked And Not f.mm_simplemode.Checked)
                Assert.True(f.groupbox_2.Visible And f.groupbox_3.Visible And Not f.groupbox_4.Visible)
                Assert.True(f.mm_recurse.Visible And f.mm_processcommands.Visible And f.mm_includeselections.Visible)

                f.mm_simplemode.PerformClick()
                Assert.True(f.mm_simplemode.Checked And Not f.mm_professionalmode.Checked)
                Assert.True(f.groupbox_4.Visible And Not f.groupbox_2.Visible And Not f.groupbox_3.Visible)
                ' Simple mode hides the three menu items that professional mode showed, as well as
                ' option groups 2 and 3.
                Assert.False(f.mm_recurse.Visible Or f.mm_processcommands.Visible Or f.mm_includeselections.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub SortingOptionsActAsOneRadioGroup()
        Dim f = NewMain()
        Run(Sub()
                f.mm_files_first.PerformClick()
                Assert.True(f.mm_files_first.Checked And Not f.mm_folders_first.Checked And Not f.mm_folders_files_mixed.Checked)
                ' Choosing a grouped order such as files first enables both no-sort items.
                Assert.True(f.mm_no_sort_folders.Enabled And f.mm_no_sort_files.Enabled)
                f.mm_no_sort_files.PerformClick()
                Assert.True(f.mm_no_sort_files.Checked)

                ' clicking the checked option keeps it checked
                f.mm_files_first.PerformClick()
                ' Clicking the option that is already checked must not clear it, unlike the toggle
                ' items in the next test.
                Assert.True(f.mm_files_first.Checked)

                f.mm_folders_first.PerformClick()
                Assert.True(f.mm_folders_first.Checked And Not f.mm_files_first.Checked)

                f.mm_folders_files_mixed.PerformClick()
                Assert.True(f.mm_folders_files_mixed.Checked And Not f.mm_folders_first.Checked)
                ' Mixed order has no groups, so both no-sort items are disabled, and the
                ' no-sort-files tick set earlier is cleared.
                Assert.False(f.mm_no_sort_files.Checked Or f.mm_no_sort_files.Enabled Or f.mm_no_sort_folders.Enabled)
            End Sub)
    End Sub

    <Fact>
    Public Sub ToggleItemsSwitchOnAndOff()
        Dim f = NewMain()
        Run(Sub()
                ' Each of these five items starts unchecked on a new form, and two clicks must
                ' bring it back there. item.Text names the item that failed in the assert message.
                For Each item In {f.mm_activatewrite, f.mm_logdriveinfo, f.mm_logsectorsread, f.mm_logsectorswrite, f.mm_loglistloading}
                    Assert.False(item.Checked)
                    item.PerformClick()
                    Assert.True(item.Checked, item.Text)
                    item.PerformClick()
                    Assert.False(item.Checked, item.Text)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub BeginAndEndLoggingWriteTheLog()
        Dim f = NewMain()
        ' The log path is read from the form's private field. This lets the test delete any
        ' earlier log and then read only what this run writes.
        Dim log = CStr(GetPrivate(f, "log_file"))
        File.Delete(log)
        Run(Sub()
                f.mm_begindebug.PerformClick()
                ' Beginning the log starts log_timer and swaps which of the begin and end items is
                ' enabled.
                Assert.True(f.log_timer.Enabled And f.mm_enddebug.Enabled And Not f.mm_begindebug.Enabled)
                f.mm_enddebug.PerformClick()
                Assert.False(f.log_timer.Enabled Or f.log_label.Visible)
            End Sub)
        Dim lines = File.ReadAllLines(log)
        Assert.Contains(lines, Function(l) l.StartsWith("Log Start: "))
        Assert.Contains(lines, Function(l) l.StartsWith("FAT Reader Version: "))
        ' The end marker must be the last line, so nothing is written to the log after End is
        ' clicked.
        Assert.StartsWith("Log End: ", lines.Last())
        File.Delete(log)
    End Sub

    <Fact>
    Public Sub AboutOpensCopyrightAndCloseHidesIt()
        Dim f = NewMain()
        Dim about As FAT_Reader.form_copyright = Nothing
        Dim shown = Dialogs(Sub() f.mm_info.PerformClick(),
                            Function(d, text)
                                about = DirectCast(d, FAT_Reader.form_copyright)
                                about.f2_button_close.PerformClick()
                                Return DialogResult.None
                            End Function)
        Assert.Equal({"form_copyright"}, shown)
        ' After closing, the about form is no longer visible and the main form is enabled again.
        Run(Sub() Assert.True(Not about.Visible And f.Enabled))
    End Sub

    <Fact>
    Public Sub PartitionSwapOpensBehindItsHiddenKeyAndCloseHidesIt()
        Dim f = NewMain()
        Run(Sub() Assert.False(f.mm_swap.Visible))
        Dim swap As FAT_Reader.form_swap = Nothing
        ' mm_swap starts hidden. Making it visible here does what the hidden key would, so the
        ' click below can reach it.
        Run(Sub() f.mm_swap.Visible = True) ' as the hidden key would
        Dialogs(Sub() f.mm_swap.PerformClick(),
                Function(d, text)
                    swap = DirectCast(d, FAT_Reader.form_swap)
                    swap.f5_button_close.PerformClick()
                    Return DialogResult.None
                End Function)
        ' No list of names is checked in this test, so NotNull is what proves the callback was
        ' handed form_swap.
        Assert.NotNull(swap)
        Run(Sub() Assert.True(Not swap.Visible And f.Enabled))
    End Sub

    <Fact>
    Public Sub QuitClosesTheMainWindow()
        Dim f = NewMain()
        Run(Sub() f.mm_quit.PerformClick())
        ' IsDisposed shows that quitting closed the main window. It is read in a separate Run
        ' after the click has returned.
        Run(Sub() Assert.True(f.IsDisposed))
    End Sub

End Class
