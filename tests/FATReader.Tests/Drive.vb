Imports System.Diagnostics
Imports System.IO

''' <summary>
''' FAT test images made with dosfstools and mtools, read back with mdir and fsck.fat, and opened
''' in the program through the kernel32 stand-in.
''' </summary>
Public Module Drive

    Private images_dir As String

    ''' <summary>
    ''' Runs a shell command and returns what it printed; fails the test when it fails.
    ''' </summary>
    Public Function Sh(ByVal command As String) As String
        Dim p As New Process()
        p.StartInfo = New ProcessStartInfo("/bin/sh", "-c '" & command.Replace("'", "'\''") & "'") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True}
        p.StartInfo.EnvironmentVariables("MTOOLS_SKIP_CHECK") = "1"
        p.Start()
        Dim out = p.StandardOutput.ReadToEnd() & p.StandardError.ReadToEnd()
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New Exception(command & " failed: " & out)
        Return out
    End Function

    ''' <summary>
    ''' A new image of the given FAT type with folders (8.3 LFN, real LFN), files, a hidden file, a
    ''' volume label and deleted entries mixed among live ones (root, Docs) or after them
    ''' (Long Folder Name, whose 20 files take more than one cluster).
    ''' </summary>
    Public Function MakeImage(ByVal fat As Integer) As String
        If images_dir Is Nothing Then ' the last run's images go
            images_dir = Path.Combine(Path.GetTempPath(), "fatreader-tests")
            Sh("rm -rf " & images_dir)
        End If
        Dim dir = Path.Combine(images_dir, Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Dim img = Path.Combine(dir, "fat" & fat & ".img")
        Dim size = If(fat = 12, "1440", If(fat = 16, "16384 -s 4", "40960 -s 1"))
        Sh("cd " & dir & " && mkfs.fat -C -F " & fat & " -n TESTVOL " & img & " " & size & " > /dev/null" &
           " && for n in alpha.txt beta.txt gamma.txt delme.txt 'A Long File Name.txt' readme.txt old.txt; do echo $n > ""$n""; done" &
           " && mmd -i " & img & " ::/Docs ::/Zeta '::/Long Folder Name' ::/Docs/Sub" &
           " && mcopy -i " & img & " alpha.txt beta.txt delme.txt gamma.txt 'A Long File Name.txt' ::/" &
           " && mcopy -i " & img & " old.txt readme.txt ::/Docs/" &
           " && for i in $(seq 10 29); do echo $i > f$i.txt; mcopy -i " & img & " f$i.txt '::/Long Folder Name/'; done" &
           " && mcopy -i " & img & " old.txt '::/Long Folder Name/'" &
           " && mdel -i " & img & " ::/delme.txt ::/Docs/old.txt '::/Long Folder Name/old.txt' && mattrib -i " & img & " +h ::/beta.txt")
        Return img
    End Function

    ''' <summary>
    ''' The entries of a folder in on-disk order, as mdir lists them (no dot entries, no volume
    ''' label); folders end in "/".
    ''' </summary>
    Public Function Mdir(ByVal img As String, ByVal folder As String) As String()
        Return Sh("mdir -a -b -i " & img & " '::" & folder & "'").Split({vbLf}, StringSplitOptions.RemoveEmptyEntries).
            Select(Function(l) l.Substring(("::" & folder).TrimEnd("/"c).Length + 1)).ToArray()
    End Function

    ''' <summary>
    ''' Opens image as drive letter E the way button_open_Click does once ValidateDrive has found
    ''' a FAT drive there (Mono lists no drive letters).
    ''' </summary>
    Public Sub OpenImage(ByVal f As FAT_Reader.form_main, ByVal img As String)
        Environment.SetEnvironmentVariable("FATREADER_DRIVE_E", img)
        Run(Sub()
                f.devicename = "E"
                Assert.True(CBool(CallPrivate(f, "OpenDevice", "E")))
                f.combobox.Enabled = False
                Assert.True(CBool(CallPrivate(f, "LockDevice")))
                CallPrivate(f, "Allow_Extended_DASD")
                Assert.True(CBool(CallPrivate(f, "ReadSector", f.pbr_data_buffer)))
                CallPrivate(f, "GetFatLayout")
                f.textbox_1.Text = "E:\"
                CallPrivate(f, "SetButtons", False, False, True, True)
                Assert.True(CBool(CallPrivate(f, "ProcessDirectoryRead", 0UI)))
                CallPrivate(f, "AddToGridViewHeaderText", 0)
                CallPrivate(f, "SetLabelInfoTextAndShowBasedOnMode")
            End Sub)
    End Sub

    ''' <summary>
    ''' The grid's rows as "name|type".
    ''' </summary>
    Public Function Rows(ByVal f As FAT_Reader.form_main) As String()
        Dim result As String() = Nothing
        Run(Sub() result = f.gridview_1.Rows.Cast(Of DataGridViewRow)().
                Select(Function(r) CStr(r.Cells(0).Value) & "|" & CStr(r.Cells(1).Value)).ToArray())
        Return result
    End Function

    ''' <summary>
    ''' The grid's names, top to bottom.
    ''' </summary>
    Public Function Names(ByVal f As FAT_Reader.form_main) As String()
        Return Rows(f).Select(Function(r) r.Split("|"c)(0)).ToArray()
    End Function

    ''' <summary>
    ''' The grid's names as mdir writes them: no dot entries or volume label, folders with "/".
    ''' </summary>
    Public Function Listed(ByVal f As FAT_Reader.form_main) As String()
        Return Rows(f).Where(Function(r) Not r.EndsWith("<Volume>") And Not r.StartsWith(".|") And Not r.StartsWith("..|")).
            Select(Function(r) r.Split("|"c)(0) & If(r.EndsWith("<Directory>"), "/", "")).ToArray()
    End Function

End Module

''' <summary>
''' The grid's mouse and key events, raised as a user's clicks and keys raise them.
''' </summary>
Public Module Grid

    Public Function RowOf(ByVal f As FAT_Reader.form_main, ByVal name As String) As Integer
        Return Array.FindIndex(Rows(f), Function(r) r.StartsWith(name & "|"))
    End Function

    Public Sub DoubleClick(ByVal f As FAT_Reader.form_main, ByVal row As Integer)
        Raise(f, "OnCellMouseDoubleClick", New DataGridViewCellMouseEventArgs(0, row, 1, 1, New MouseEventArgs(MouseButtons.Left, 2, 1, 1, 0)))
    End Sub

    ''' <summary>
    ''' Mono's grid raises no CellClick for a header click, so the handler gets the event that
    ''' Windows raises.
    ''' </summary>
    Public Sub HeaderClick(ByVal f As FAT_Reader.form_main)
        Run(Sub() CallPrivate(f, "GridView_1_CellClick", f.gridview_1, New DataGridViewCellEventArgs(0, -1)))
    End Sub

    Public Sub Drag(ByVal f As FAT_Reader.form_main, ByVal from_row As Integer, ByVal to_row As Integer)
        Raise(f, "OnMouseDown", Mouse(f, from_row))
        Raise(f, "OnMouseMove", Mouse(f, to_row))
        Raise(f, "OnMouseUp", Mouse(f, to_row))
    End Sub

    Private Function Mouse(ByVal f As FAT_Reader.form_main, ByVal row As Integer) As MouseEventArgs
        Dim r As System.Drawing.Rectangle
        Run(Sub() r = f.gridview_1.GetRowDisplayRectangle(row, False))
        Return New MouseEventArgs(MouseButtons.Left, 1, r.X + 5, r.Y + r.Height \ 2, 0)
    End Function

    ''' <summary>
    ''' Mono's grid moves on Enter and the arrows even when KeyDown suppresses the key, so the
    ''' handlers get the key events alone, as on Windows.
    ''' </summary>
    Public Sub Keys(ByVal f As FAT_Reader.form_main, ParamArray pressed() As System.Windows.Forms.Keys)
        For Each k In pressed
            Run(Sub() CallPrivate(f, "gridview_1_KeyDown", f.gridview_1, New KeyEventArgs(k)))
            Run(Sub() CallPrivate(f, "gridview_1_KeyUp", f.gridview_1, New KeyEventArgs(k)))
        Next
    End Sub

    Public Sub Click(ByVal box As CheckBox)
        Run(Sub() CallPrivate(box, "OnClick", EventArgs.Empty))
    End Sub

    Private Sub Raise(ByVal f As FAT_Reader.form_main, ByVal method As String, ByVal e As EventArgs)
        Run(Sub() CallPrivate(f.gridview_1, method, e))
    End Sub

End Module
