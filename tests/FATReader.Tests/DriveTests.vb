''' <summary>
''' Drives the main form against freshly built FAT images. Each test makes an image with MakeImage
''' and opens it as drive E through OpenImage. It then raises grid events and compares the grid
''' either with mdir's listing or with a fixed order of names. Navigation runs once for each FAT
''' type through the theory data, while the close, sorting and drag tests use one type each.
''' OpenImage must come before any grid helper, because the grid stays empty until the root has been
''' read. RowOf gives -1 for a name that is not shown, and DoubleClick passes that value on as the
''' row.
''' </summary>
Public Class DriveTests

    ''' <summary>
    ''' The same walk runs on FAT12, FAT16 and FAT32 images, and MakeImage picks each image's size
    ''' from this number.
    ''' </summary>
    <Theory>
    <InlineData(12)>
    <InlineData(16)>
    <InlineData(32)>
    Public Sub NavigateIntoAFolderAndBack(ByVal fat As Integer)
        Dim img = MakeImage(fat)
        Dim f = NewMain()
        OpenImage(f, img)

        DoubleClick(f, RowOf(f, "Docs"))
        Run(Sub() Assert.Equal("E:\Docs", f.textbox_1.Text))
        ' Dot rows lead a subfolder's grid. Listed drops them and the volume label, so the
        ' remaining names can be compared with mdir's on-disk order, ignoring case.
        Assert.Equal({".|<Directory>", "..|<Directory>"}, Rows(f).Take(2))
        Assert.Equal(Mdir(img, "/Docs/"), Listed(f), StringComparer.OrdinalIgnoreCase)

        ' a file is not entered
        DoubleClick(f, RowOf(f, "README.TXT"))
        Run(Sub() Assert.Equal("E:\Docs", f.textbox_1.Text))

        ' Enter twice quickly on a folder enters it too
        Run(Sub() f.gridview_1.CurrentCell = f.gridview_1.Rows(RowOf(f, "Sub")).Cells(0))
        ' Keys calls the KeyDown and KeyUp handlers directly for each key, so the grid's own cell
        ' movement cannot shift the current row between the two presses.
        Keys(f, System.Windows.Forms.Keys.Return, System.Windows.Forms.Keys.Return)
        Run(Sub() Assert.Equal("E:\Docs\Sub", f.textbox_1.Text))

        ' Two steps up from E:\Docs\Sub, passing through E:\Docs, land on the root.
        DoubleClick(f, RowOf(f, ".."))
        DoubleClick(f, RowOf(f, ".."))
        Run(Sub() Assert.Equal("E:\", f.textbox_1.Text))
        Assert.Equal(Mdir(img, "/"), Listed(f), StringComparer.OrdinalIgnoreCase)

        ' Long Folder Name holds 20 files spread over more than one cluster, with a deleted entry
        ' after them, and its listing must still match mdir's.
        DoubleClick(f, RowOf(f, "Long Folder Name"))
        Assert.Equal(Mdir(img, "/Long Folder Name/"), Listed(f), StringComparer.OrdinalIgnoreCase)
    End Sub

    <Fact>
    Public Sub CloseReleasesTheDriveAndResets()
        Dim img = MakeImage(12)
        Dim f = NewMain()
        OpenImage(f, img)
        Run(Sub()
                ' Close must reset the handle to INVALID_HANDLE_VALUE and release the lock that
                ' LockDevice took in OpenImage. The second OpenImage below asserts LockDevice
                ' again and would fail if the old lock were still held.
                f.button_close.PerformClick()
                Assert.Equal(FAT_Reader.form_main.INVALID_HANDLE_VALUE, f.devicehandle)
                Assert.Equal("", f.textbox_1.Text)
                Assert.Equal(0, f.gridview_1.Rows.Count)
                Assert.True(f.button_open.Enabled And f.button_getdrives.Enabled And Not f.button_close.Enabled)
                Assert.False(f.mm_save.Enabled)
            End Sub)
        ' the lock is gone: the drive opens again
        OpenImage(f, img)
    End Sub

    <Fact>
    Public Sub HeaderClicksCycleAscendingDescendingOriginal()
        Dim img = MakeImage(16)
        Dim f = NewMain()
        OpenImage(f, img)
        DoubleClick(f, RowOf(f, "Docs"))
        Dim original = Rows(f)

        HeaderClick(f)
        Run(Sub() Assert.EndsWith("△", f.gridview_1.Columns(0).HeaderText))
        ' In ascending order the two dot rows stay on top, and README.TXT sorts before Sub.
        Assert.Equal({".", "..", "README.TXT", "Sub"}, Names(f))
        HeaderClick(f)
        Run(Sub() Assert.EndsWith("▽", f.gridview_1.Columns(0).HeaderText))
        ' Descending order reverses only the entries below the dot rows.
        Assert.Equal({".", "..", "Sub", "README.TXT"}, Names(f))
        HeaderClick(f)
        Run(Sub() Assert.Equal("Name", f.gridview_1.Columns(0).HeaderText))
        ' The third click restores the on-disk order captured before the first click, with each
        ' row's type as well as its name.
        Assert.Equal(original, Rows(f))
    End Sub

    <Fact>
    Public Sub GroupedSortKeepsVolumeOnTopAndHonoursDontSort()
        Dim img = MakeImage(32)
        Dim f = NewMain()
        OpenImage(f, img)
        Run(Sub() f.mm_folders_first.PerformClick())
        HeaderClick(f)
        ' Folders come first and files second, each group ascending, and the volume label TESTVOL
        ' sits above both groups.
        Assert.Equal({"TESTVOL", "Docs", "Long Folder Name", "Zeta", "A Long File Name.txt", "ALPHA.TXT", "BETA.TXT", "GAMMA.TXT"},
                     Names(f))
        Run(Sub() f.mm_files_first.PerformClick())
        Run(Sub() f.mm_no_sort_folders.PerformClick())
        HeaderClick(f)
        ' This header click follows the ascending one, so the files are now descending. The
        ' folders keep the on-disk order in which mmd made them: Docs, Zeta, Long Folder Name.
        Assert.Equal({"TESTVOL", "GAMMA.TXT", "BETA.TXT", "ALPHA.TXT", "A Long File Name.txt", "Docs", "Zeta", "Long Folder Name"},
                     Names(f))
    End Sub

    <Fact>
    Public Sub DragAndKeyboardMoveEntriesButNotDotRows()
        Dim img = MakeImage(16)
        Dim f = NewMain()
        OpenImage(f, img)
        DoubleClick(f, RowOf(f, "Docs"))
        Dim original = Rows(f)

        Drag(f, 0, 3) ' a dot row stays
        Assert.Equal(original, Rows(f))

        ' Docs lists Sub before README.TXT on disk because mmd made Sub before mcopy added the
        ' files.
        Assert.Equal({".", "..", "Sub", "README.TXT"}, original.Select(Function(r) r.Split("|"c)(0)))
        Drag(f, 3, 2) ' README.TXT above Sub
        Assert.Equal({".", "..", "README.TXT", "Sub"}, Names(f))

        ' Enter, Enter on a file picks up the current row; Down carries it
        Run(Sub() f.gridview_1.CurrentCell = f.gridview_1.Rows(RowOf(f, "README.TXT")).Cells(0))
        Keys(f, System.Windows.Forms.Keys.Return, System.Windows.Forms.Keys.Return, System.Windows.Forms.Keys.Down)
        ' Carried down one row, from index 2 to 3, README.TXT is back below Sub, so the grid
        ' equals the original again.
        Assert.Equal(original, Rows(f))
    End Sub

End Class
