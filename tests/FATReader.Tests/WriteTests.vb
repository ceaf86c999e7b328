Imports System.IO

''' <summary>
''' Writes queued folders back into a disk image and checks the result two ways: from outside the
''' program, through directory listings and a file system check, and from the program, by reopening
''' the image.
''' </summary>
Public Class WriteTests

    <Fact>
    Public Sub WithoutActivateDiskWriteTheImageStaysAsItWas()
        Dim img = MakeImage(12)
        Dim before = File.ReadAllBytes(img)
        Dim f = NewMain()
        OpenImage(f, img)
        HeaderClick(f)
        Run(Sub() f.button_addtoqueue.PerformClick())
        Dim shown = Messages(Sub() f.button_writetodrive.PerformClick())
        ' Without mm_activatewrite the write is only reported, with "(simulated)" added, and the
        ' image bytes must still match those read before opening.
        Assert.Equal({"1 directories successfully" & vbNewLine & "written to drive" & vbNewLine & vbNewLine & "(simulated)"}, shown)
        Run(Sub() f.button_close.PerformClick())
        Assert.Equal(before, File.ReadAllBytes(img))
    End Sub

    <Theory>
    <InlineData(12)>
    <InlineData(16)>
    <InlineData(32)>
    Public Sub WriteStoresTheQueuedOrderAndOptions(ByVal fat As Integer)
        Dim img = MakeImage(fat)
        Dim f = NewMain()
        OpenImage(f, img)
        Run(Sub() f.mm_professionalmode.PerformClick())
        ' root: ascending, deleted removed, 8.3 LFN removed
        HeaderClick(f)
        Click(f.cbox_deleted_remove)
        Click(f.cbox_lfn_remove_short)
        Run(Sub() f.button_addtoqueue.PerformClick())
        ' Docs: README.TXT first, its deleted entry moved to the end
        DoubleClick(f, RowOf(f, "Docs"))
        Drag(f, 3, 2)
        Click(f.cbox_deleted_toend) ' the root's Remove carried over as the default
        Run(Sub() f.button_addtoqueue.PerformClick())
        ' a folder of two clusters or more: descending
        DoubleClick(f, RowOf(f, ".."))
        DoubleClick(f, RowOf(f, "Long Folder Name"))
        HeaderClick(f)
        HeaderClick(f)
        ' The order shown after the two header clicks, captured before queuing so the written
        ' folder can be compared with it.
        Dim descending = Listed(f)
        Run(Sub() f.button_addtoqueue.PerformClick())
        Run(Sub() f.mm_activatewrite.PerformClick())
        Dim shown = Messages(Sub() f.button_writetodrive.PerformClick())
        Assert.Equal({"3 directories successfully" & vbNewLine & "written to drive"}, shown)
        Run(Sub() f.button_close.PerformClick())

        ' Names compare case-insensitively. The root keeps the ascending order, with its deleted
        ' and 8.3 LFN entries gone.
        Assert.Equal({"A Long File Name.txt", "ALPHA.TXT", "BETA.TXT", "DOCS/", "GAMMA.TXT", "Long Folder Name/", "ZETA/"},
                     Mdir(img, "/"), StringComparer.OrdinalIgnoreCase)
        Assert.Equal({"README.TXT", "SUB/"}, Mdir(img, "/Docs/"), StringComparer.OrdinalIgnoreCase)
        Assert.Equal(descending, Mdir(img, "/Long Folder Name/"), StringComparer.OrdinalIgnoreCase)
        Assert.Equal("F29.TXT", descending(0))
        ' fsck.fat -n checks the written image's file system without changing it.
        Sh("fsck.fat -n " & img)

        OpenImage(f, img)
        Run(Sub()
                Assert.Equal("Found: 0", f.label_del_count.Text)
                Assert.Equal("8.3 LFN Found: 0", f.label_short_lfn_count.Text)
                Assert.Equal("Real LFN Found: 2", f.label_long_lfn_count.Text)
            End Sub)
        DoubleClick(f, RowOf(f, "DOCS"))
        ' Docs keeps its one deleted entry, which was moved to the end rather than removed.
        Run(Sub() Assert.Equal("Found: 1 / not mixed", f.label_del_count.Text))
    End Sub

    <Fact>
    Public Sub AQueuedFolderWhoseChainEndsEarlyLetsTheNextOnesBeWritten()
        Dim img = MakeImage(32)
        Dim f = NewMain()
        OpenImage(f, img)
        DoubleClick(f, RowOf(f, "Long Folder Name"))
        Run(Sub() f.button_addtoqueue.PerformClick())
        DoubleClick(f, RowOf(f, ".."))
        DoubleClick(f, RowOf(f, "Zeta"))
        Run(Sub() f.button_addtoqueue.PerformClick())
        ' the first folder's chain is cut to one cluster on the drive after it was queued
        Dim fat_entry = f.reserved_sectors * f.bytes_per_sector + f.todo_list(0).DirCluster * 4
        Using s = File.Open(img, FileMode.Open, FileAccess.Write, FileShare.ReadWrite)
            s.Position = fat_entry
            ' 0x0FFFFFFF marks the end of a FAT32 cluster chain, so the folder now ends after its
            ' first cluster.
            s.Write(BitConverter.GetBytes(&HFFFFFFF), 0, 4)
        End Using
        Run(Sub() f.mm_activatewrite.PerformClick())
        Dim shown = Messages(Sub() f.button_writetodrive.PerformClick())
        ' Both folders still count as written, so the cut chain of the first does not keep the
        ' second from being written.
        Assert.Equal({"2 directories successfully" & vbNewLine & "written to drive"}, shown)
    End Sub

    <Fact>
    Public Sub NTResLabelClearsOrSetsTheCaseBits()
        Dim img = MakeImage(16)
        Dim f = NewMain()
        OpenImage(f, img)
        Run(Sub()
                f.DIR_NTRes_Init() ' as the hidden key shows it
                f.mm_activatewrite.PerformClick()
                CallPrivate(f, "label_ntres_Click", f.label_ntres, EventArgs.Empty) ' 0 -> 1
                f.button_addtoqueue.PerformClick()
            End Sub)
        ' Write mode is switched on only in the first session. The lowercase check below relies on
        ' it staying on for the same form after reopening.
        Messages(Sub() f.button_writetodrive.PerformClick())
        Run(Sub() f.button_close.PerformClick())
        ' After one click on the NTRes label, the name reads in upper case.
        Assert.Contains("ALPHA.TXT", Mdir(img, "/"))

        OpenImage(f, img)
        Run(Sub()
                CallPrivate(f, "label_ntres_Click", f.label_ntres, EventArgs.Empty) ' 1 -> 2
                f.button_addtoqueue.PerformClick()
            End Sub)
        Messages(Sub() f.button_writetodrive.PerformClick())
        Run(Sub() f.button_close.PerformClick())
        ' A second click leaves the name in lower case.
        Assert.Contains("alpha.txt", Mdir(img, "/"))
    End Sub

    <Fact>
    Public Sub OpenAndWriteErrorsAreReported()
        Dim f = NewMain()
        Environment.SetEnvironmentVariable("FATREADER_DRIVE_E", "/nonexistent/fat.img")
        Run(Sub()
                ' With FATREADER_DRIVE_E set to a path that does not exist, OpenDevice fails. The
                ' error text is then the system message for Win32 error 2, in brackets.
                Assert.False(CBool(CallPrivate(f, "OpenDevice", "E")))
                Assert.Equal("[ " & New ComponentModel.Win32Exception(2).Message & " ]", CStr(CallPrivate(f, "GetAPIErrorText")))
            End Sub)

        Dim img = MakeImage(12)
        ' A read-only image makes the write fail. The first message names the cause, the second
        ' reports 0 folders written, and the bytes stay as they were read.
        File.SetAttributes(img, FileAttributes.ReadOnly)
        Dim before = File.ReadAllBytes(img)
        OpenImage(f, img)
        Run(Sub() f.mm_activatewrite.PerformClick())
        Run(Sub() f.button_addtoqueue.PerformClick())
        Dim shown = Messages(Sub() f.button_writetodrive.PerformClick())
        Assert.Contains("[ Write Protected Media ]", shown(0))
        Assert.Contains("no data corruption", shown(0))
        Assert.StartsWith("0 directories successfully", shown(1))
        Run(Sub() f.button_close.PerformClick())
        Assert.Equal(before, File.ReadAllBytes(img))
    End Sub

End Class
