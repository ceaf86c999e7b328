Imports System.IO

Public Class QueueFileTests

    ''' <summary>
    ''' A new queue list file with lines, or only its name when there are none.
    ''' </summary>
    Private Shared Function QueueFile(ByVal ParamArray lines() As String) As String
        ' The folder exists only once MakeImage has made it, so every test calls MakeImage before
        ' this. With no lines nothing is written, and the path stays free for the save dialog to
        ' create.
        Dim file = Path.Combine(Path.GetTempPath(), "fatreader-tests", Guid.NewGuid().ToString("N") & ".txt")
        If lines.Length > 0 Then IO.File.WriteAllLines(file, lines)
        Return file
    End Function

    ''' <summary>
    ''' The queue as "path:entry,entry,..." and the options set for each folder.
    ''' </summary>
    Public Shared Function Queued(ByVal f As FAT_Reader.form_main) As String()
        Dim result As String() = Nothing
        ' Each queued folder becomes one comparable string, in queue order: its path, its entry
        ' names, and -del, -8.3 and -lfn for each option set on it.
        Run(Sub() result = f.todo_list.Select(Function(d) d.DirPath & ":" & String.Join(",", d.DirData.Select(Function(x) x.EntryName)) &
                                                  If(d.DelRemove, " -del", "") & If(d.LFNShortRemove, " -8.3", "") & If(d.LFNLongRemove, " -lfn", "")).ToArray())
        Return result
    End Function

    <Fact>
    Public Sub SaveWritesEachFolderAndItsEntries()
        Dim img = MakeImage(16)
        Dim f = NewMain()
        OpenImage(f, img)
        ' Saving an empty queue only shows a message.
        Assert.Equal({"Nothing to save"}, Messages(Sub() f.mm_save_utf8.PerformClick()))
        Run(Sub() f.mm_professionalmode.PerformClick())
        Click(f.cbox_deleted_remove)
        ' The root is queued with deleted removal on, and Docs with deleted entries moved to the
        ' end. Neither saved list contains the deleted delme.txt or old.txt.
        Run(Sub() f.button_addtoqueue.PerformClick())
        DoubleClick(f, RowOf(f, "Docs"))
        Click(f.cbox_deleted_toend)
        Run(Sub() f.button_addtoqueue.PerformClick())
        Run(Sub() f.mm_includeselections.PerformClick())

        Dim utf8 = QueueFile()
        WithFile(Sub() f.mm_save_utf8.PerformClick(), f.sfd_main, utf8)
        ' With selections included, the root's remove-deleted option is written as a command line
        ' under its path. Each entry follows, indented by three spaces, and a blank line ends each
        ' folder. Docs's to-end option writes no command line.
        Assert.Equal({"E:\", " * Rem Deleted", "   TESTVOL", "   Docs", "   Zeta", "   Long Folder Name", "   ALPHA.TXT", "   BETA.TXT",
                      "   GAMMA.TXT", "   A Long File Name.txt", "", "E:\Docs", "   Sub", "   README.TXT", ""}, File.ReadAllLines(utf8))

        ' A second click turns include-selections off, so the ANSI file below holds no command
        ' lines.
        Run(Sub() f.mm_includeselections.PerformClick())
        Dim ansi = QueueFile()
        WithFile(Sub() f.mm_save_ansi.PerformClick(), f.sfd_main, ansi)
        ' The ANSI save writes 8.3 names such as LONGFO~1 and ALONGF~1.TXT where the UTF-8 save
        ' wrote long names. The path lines are the same in both.
        Assert.Equal({"E:\", "   TESTVOL", "   DOCS", "   ZETA", "   LONGFO~1", "   ALPHA.TXT", "   BETA.TXT", "   GAMMA.TXT", "   ALONGF~1.TXT", "",
                      "E:\Docs", "   SUB", "   README.TXT", ""}, File.ReadAllLines(ansi))

        ' a folder where no file may be made
        Assert.StartsWith("Error saving Queue List file", WithFile(Sub() f.mm_save_ansi.PerformClick(), f.sfd_main, "/proc/Queue.txt").Last())
    End Sub

    <Fact>
    Public Sub LoadQueuesEachListedFolderInTheFilesOrder()
        Dim img = MakeImage(32)
        Dim f = NewMain()
        OpenImage(f, img)
        ' The file has twelve lines. E:\Docs and E:\Long Folder Name exist. E:\Nowhere does not
        ' exist, and F:\Docs is on another drive, which together give the count of two folders not
        ' found.
        Dim file = QueueFile("E:\Docs", "   README.TXT", "", "E:\Long Folder Name", "   f29.txt", "   F28.TXT", "",
                             "E:\Nowhere", "   x.txt", "", "F:\Docs", "   README.TXT")
        Dim shown = WithFile(Sub() f.mm_open_utf8.PerformClick(), f.ofd_main, file)
        Run(Sub() Assert.Equal("Processing line: 12 of 12", FAT_Reader.My.MyProject.Forms.form_fixed.f4_label_1.Text))
        Run(Sub() Assert.True(f.Enabled))
        Assert.Equal("2 new directory entries added to queue" & vbNewLine & vbNewLine & "2 directories not found" & vbNewLine &
                     "(wrong drive or wrong path specified)", shown.Last())
        Dim q = Queued(f)
        Assert.Equal("E:\Docs:.,..,README.TXT,Sub", q(0))
        ' Listed entries come first, in file order and in the grid's case; f29.txt matches F29.TXT
        ' without regard to case. The rest of the folder follows in on-disk order.
        Assert.StartsWith("E:\Long Folder Name:.,..,F29.TXT,F28.TXT,F10.TXT,F11.TXT", q(1))

        ' loaded again: both folders are already queued
        shown = WithFile(Sub() f.mm_open_utf8.PerformClick(), f.ofd_main, file)
        ' Loading the same file again adds nothing: both folders are already queued, so they are
        ' counted as ignored rather than added a second time.
        Assert.StartsWith("0 new directory entries added to queue" & vbNewLine & vbNewLine & "2 directories ignored", shown.Last())
        Assert.Equal(q, Queued(f))

        ' a file that another program holds open
        Using held = IO.File.Open(file, FileMode.Open, FileAccess.Read, FileShare.None)
            ' The file is open without sharing, so reading it fails with an error message and
            ' leaves the queue unchanged.
            Assert.Contains(WithFile(Sub() f.mm_open_utf8.PerformClick(), f.ofd_main, file), Function(m) m.StartsWith("Error reading Queue List file"))
        End Using
        Assert.Equal(q, Queued(f))
    End Sub

    <Fact>
    Public Sub CommandsApplyOnlyInProfessionalModeWithProcessCommands()
        Dim img = MakeImage(16)
        Dim f = NewMain()
        OpenImage(f, img)
        ' There are three counted command lines: Rem Deleted and the oddly spaced Rem Real LFN for
        ' the root, and Rem 8.3 LFN for Docs. The Rem Sorted line is not among the three counted
        ' in the message below.
        Dim file = QueueFile("E:\", " * Rem Deleted", " *  Rem   Real LFN", "   Zeta", "", "E:\Docs", " * Rem 8.3 LFN", " * Rem Sorted")
        Dim shown = WithFile(Sub() f.mm_open_utf8.PerformClick(), f.ofd_main, file)
        Assert.StartsWith("The loaded Queue List contains 3 checkbox commands that" & vbNewLine & "have been ignored because Simple Mode is active.", shown.Last())
        ' In simple mode the folders are still queued but carry no flags. The root lists Zeta
        ' first because the file names it, followed by the rest in on-disk order.
        Assert.Equal({"E:\:Zeta,TESTVOL,Docs,Long Folder Name,ALPHA.TXT,BETA.TXT,GAMMA.TXT,A Long File Name.txt", "E:\Docs:.,..,Sub,README.TXT"}, Queued(f))

        ' The queue is emptied so the second load adds both folders again instead of ignoring
        ' them.
        Messages(Sub() f.mm_emptyqueue.PerformClick())
        Run(Sub() f.mm_professionalmode.PerformClick())
        Run(Sub() f.mm_processcommands.PerformClick())
        shown = WithFile(Sub() f.mm_open_utf8.PerformClick(), f.ofd_main, file)
        ' With professional mode and process-commands on, the real LFN command raises the DANGER
        ' warning for one directory, and all three commands become flags.
        Assert.StartsWith("DANGER", shown.Last())
        Assert.Contains("deletes Real LFN in 1 directories", shown.Last())
        Assert.Equal({"E:\:Zeta,TESTVOL,Docs,Long Folder Name,ALPHA.TXT,BETA.TXT,GAMMA.TXT,A Long File Name.txt -del -lfn", "E:\Docs:.,..,Sub,README.TXT -8.3"}, Queued(f))
    End Sub

    <Fact>
    Public Sub BomAndDirListingAreRecognisedAndAskedAbout()
        Dim img = MakeImage(12)
        Dim f = NewMain()
        OpenImage(f, img)
        Dim file = QueueFile("E:\Docs\README.TXT", "E:\Docs\Sub")
        IO.File.WriteAllBytes(file, New Byte() {&HEF, &HBB, &HBF}.Concat(IO.File.ReadAllBytes(file)).ToArray())
        ' The two Yes answers go to the questions in the order they are asked: the first accepts
        ' the BOM, and the second takes the file as a directory listing.
        Dim shown = WithFile(Sub() f.mm_open_ansi.PerformClick(), f.ofd_main, file, DialogResult.Yes, DialogResult.Yes)
        Assert.Contains(shown, Function(m) m.StartsWith("This Queue List file has a BOM"))
        Assert.Contains(shown, Function(m) m.StartsWith("This might be a commandline-created directory list"))
        ' Read as a listing, the two full paths become a single folder, E:\Docs, whose listed
        ' entries are README.TXT and Sub in that order.
        Assert.Equal({"E:\Docs:.,..,README.TXT,Sub"}, Queued(f))

        ' not taken as a listing, each line is a folder of its own: E:\Docs is queued already
        shown = WithFile(Sub() f.mm_open_ansi.PerformClick(), f.ofd_main, file, DialogResult.Yes, DialogResult.No)
        ' Of the two lines only E:\Docs\Sub is a folder, so it is added and E:\Docs\README.TXT is
        ' counted as not found. Sub holds only its dot entries.
        Assert.StartsWith("1 new directory entries added to queue" & vbNewLine & vbNewLine & "1 directories not found", shown.Last())
        Assert.Equal("E:\Docs\Sub:.,..", Queued(f)(1))
    End Sub

    <Fact>
    Public Sub StopEndsTheRun()
        Dim img = MakeImage(12)
        Dim f = NewMain()
        OpenImage(f, img)
        Dim file = QueueFile("E:\Docs", "   README.TXT", "", "E:\Zeta")
        ' Stop pressed as the progress window opens
        Dim stop_at_once As EventHandler = Sub(s, e) FAT_Reader.My.MyProject.Forms.form_fixed.f4_button_1.PerformClick()
        ' Stop is clicked from form_fixed's Load, before any line is processed. The handler is
        ' removed in Finally so the shared default form instance does not keep stopping later
        ' tests.
        Run(Sub() AddHandler FAT_Reader.My.MyProject.Forms.form_fixed.Load, stop_at_once)
        Try
            Dim shown = WithFile(Sub() f.mm_open_utf8.PerformClick(), f.ofd_main, file)
            ' Because the run stopped at once, neither folder was added.
            Assert.Equal("0 new directory entries added to queue", shown.Last())
        Finally
            Run(Sub() RemoveHandler FAT_Reader.My.MyProject.Forms.form_fixed.Load, stop_at_once)
        End Try
    End Sub

    <Fact>
    Public Sub SavedQueueLoadsBackTheSame()
        Dim img = MakeImage(16)
        Dim f = NewMain()
        OpenImage(f, img)
        Run(Sub() f.mm_professionalmode.PerformClick())
        Run(Sub() f.mm_processcommands.PerformClick())
        Run(Sub() f.mm_includeselections.PerformClick())
        ' The root is queued sorted ascending with 8.3 LFN removal. Long Folder Name is queued
        ' after two header clicks, so it is sorted descending.
        HeaderClick(f)
        Click(f.cbox_lfn_remove_short)
        Run(Sub() f.button_addtoqueue.PerformClick())
        DoubleClick(f, RowOf(f, "Long Folder Name"))
        HeaderClick(f)
        HeaderClick(f)
        Run(Sub() f.button_addtoqueue.PerformClick())
        Dim saved = Queued(f)

        Dim file = QueueFile()
        ' With include-selections and process-commands both on, the saved file carries the options
        ' as well as each folder's entry order.
        WithFile(Sub() f.mm_save_utf8.PerformClick(), f.sfd_main, file)
        ' Emptying reports two folders removed and then nothing left to remove, so the load below
        ' starts from an empty queue.
        Assert.Equal({"2 directory entries removed"}, Messages(Sub() f.mm_emptyqueue.PerformClick()))
        Assert.Equal({"Nothing to remove"}, Messages(Sub() f.mm_emptyqueue.PerformClick()))
        WithFile(Sub() f.mm_open_utf8.PerformClick(), f.ofd_main, file)
        ' Loading the file back must give the same folders, entry orders and flags.
        Assert.Equal(saved, Queued(f))
    End Sub

    <Fact>
    Public Sub LoggingHoldsQueueFileStepsAndSectorDumps()
        Dim img = MakeImage(12)
        Dim f = NewMain()
        Dim log = CStr(GetPrivate(f, "log_file"))
        File.Delete(log)
        Run(Sub()
                f.mm_loglistloading.PerformClick()
                f.mm_logsectorsread.PerformClick()
                f.mm_logsectorswrite.PerformClick()
                ' All three logging items are on before logging begins, so queue loading and
                ' sector reads and writes all reach the log.
                f.mm_begindebug.PerformClick()
            End Sub)
        OpenImage(f, img)
        WithFile(Sub() f.mm_open_utf8.PerformClick(), f.ofd_main, QueueFile("E:\Docs", "   README.TXT"))
        ' Clicking write puts a data-to-write dump in the log. The messages it shows are collected
        ' but not checked.
        Messages(Sub() f.button_writetodrive.PerformClick())
        Run(Sub() f.mm_enddebug.PerformClick())

        Dim text = File.ReadAllText(log)
        Assert.Contains("Reading Queue File - UTF-8", text)
        Assert.Contains("New pathline: E:\Docs", text)
        Assert.Contains("Match: README.TXT with README.TXT | ", text)
        ' The read dump and the write dump share one hex layout, an offset followed by bytes, and
        ' both start with the same bytes.
        Assert.Contains("Data read:" & vbNewLine & "0000: 2E 20 20 20", text)
        Assert.Contains("Data to write:" & vbNewLine & "0000: 2E 20 20 20", text)
        File.Delete(log)
    End Sub

End Class
