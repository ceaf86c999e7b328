Option Strict On
Option Explicit On
Option Compare Binary

Imports System.Runtime.InteropServices
Imports Microsoft.Win32.SafeHandles
Imports System.IO
Imports System.Security.Principal

Partial Public Class form_main
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Cuts each counter label back to the text up to and including its first colon. InStr is
    ''' 1-based, so for "Deleted: 5" it returns 8 and Substring(0, 8) keeps "Deleted:". A label
    ''' without a colon gets InStr = 0 and becomes empty.
    ''' </summary>
    Private Sub ResetLabelText()

        label_del_count.Text = label_del_count.Text.Substring(0, InStr(label_del_count.Text, ":"))
        label_short_lfn_count.Text = label_short_lfn_count.Text.Substring(0, InStr(label_short_lfn_count.Text, ":"))
        label_long_lfn_count.Text = label_long_lfn_count.Text.Substring(0, InStr(label_long_lfn_count.Text, ":"))

    End Sub

    ''' <summary>
    ''' b1 to b3 enable the Get Drives, Open and Close buttons, and b4 enables the menu items for
    ''' files and the queue. The calls here use (True, True, False, False) while no drive is open
    ''' and (False, False, True, True) once a drive has been read.
    ''' </summary>
    Private Sub SetButtons(ByVal b1 As Boolean, ByVal b2 As Boolean, ByVal b3 As Boolean, ByVal b4 As Boolean)

        button_getdrives.Enabled = b1
        button_open.Enabled = b2
        button_close.Enabled = b3

        mm_open.Enabled = b4
        mm_save.Enabled = b4
        mm_includeselections.Enabled = b4
        mm_addsubdirs.Enabled = b4
        mm_removesubdirs.Enabled = b4
        mm_emptyqueue.Enabled = b4

    End Sub

    Public Sub DIR_NTRes_Init()

        ' The label text comes from CryptToString and is shown as is; Tag is used as a counter and
        ' starts again at 0 each time.
        Dim var As String = CryptToString(skip_DIR_NTRes_crypt)

        label_ntres.Text = var
        label_ntres.Tag = 0 ' reset (count)
        label_ntres.Visible = True

    End Sub

    ''' <summary>
    ''' Checks whether the current Windows identity is in the built-in Administrators role. A failed
    ''' check only shows a warning; the caller decides what to do with the returned flag.
    ''' </summary>
    Private Function IsAdmin() As Boolean

        Dim id As WindowsIdentity = WindowsIdentity.GetCurrent
        Dim p As New WindowsPrincipal(id)
        Dim b As Boolean = p.IsInRole(WindowsBuiltInRole.Administrator)

        If Not b Then
            MessageBox.Show("This program needs Admin-Privileges" & vbNewLine & _
                            "to be able to lock / unlock drives for" & vbNewLine & _
                            "exclusive read / write access." & vbNewLine & _
                            vbNewLine & _
                            "You don't seem to have those rights.", "Warning", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
        End If

        Return b

    End Function

    Private Sub ProcessCommandLine()

        ' Element 0 of GetCommandLineArgs is the program itself, so the loop below starts at index
        ' 1.
        Dim arr() As String = Environment.GetCommandLineArgs
        Dim s1 As String = CryptToString(CMD_8_crypt)
        Dim s2 As String = CryptToString(CMD_9_crypt)

        ' Each argument is compared case-insensitively with a long and a short form of each
        ' switch. The first match wins, and arguments that match nothing are ignored. Switches
        ' only set defaults or menu check states, so giving one twice has no further effect.
        For i As Integer = 1 To arr.Length - 1

            If (String.Compare(arr(i), CMD_1, True) = 0) Or _
               (String.Compare(arr(i), CMD_1_Short, True) = 0) Then
                deleted_remove_default = True


            ElseIf (String.Compare(arr(i), CMD_2, True) = 0) Or _
                   (String.Compare(arr(i), CMD_2_Short, True) = 0) Then
                lfn_remove_short_default = True


            ElseIf (String.Compare(arr(i), CMD_3, True) = 0) Or _
                   (String.Compare(arr(i), CMD_3_Short, True) = 0) Then
                ' This switch also turns off the warning for removing long names, the same as the
                ' next switch does on its own.
                lfn_remove_long_default = True
                lfn_remove_long_show_warning = False


            ElseIf (String.Compare(arr(i), CMD_4, True) = 0) Or _
                   (String.Compare(arr(i), CMD_4_Short, True) = 0) Then
                lfn_remove_long_show_warning = False


            ElseIf (String.Compare(arr(i), CMD_5, True) = 0) Or _
                   (String.Compare(arr(i), CMD_5_Short, True) = 0) Then
                mm_simplemode.Checked = False
                mm_professionalmode.Checked = True


            ElseIf (String.Compare(arr(i), CMD_6, True) = 0) Or _
                   (String.Compare(arr(i), CMD_6_Short, True) = 0) Then
                mm_activatewrite.Checked = True


            ElseIf (String.Compare(arr(i), CMD_7, True) = 0) Or _
                   (String.Compare(arr(i), CMD_7_Short, True) = 0) Then
                ' This switch checks both the process-commands and include-selections menu items.
                mm_processcommands.Checked = True
                mm_includeselections.Checked = True


            ElseIf String.Compare(arr(i), s1, True) = 0 Then
                ' Does the same as DIR_NTRes_Init: sets the label text, resets its Tag counter to
                ' 0 and shows it.
                Dim var As String = CryptToString(skip_DIR_NTRes_crypt)

                label_ntres.Text = var
                label_ntres.Tag = 0 ' reset (count)
                label_ntres.Visible = True

            ElseIf String.Compare(arr(i), s2, True) = 0 Then
                ' This switch only makes the mm_swap menu item visible.
                mm_swap.Visible = True

            End If

        Next

    End Sub

    Private Sub button_getdrives_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles button_getdrives.Click

        Dim drive_arr() As DriveInfo
        Dim drive As DriveInfo
        Dim str2 As String
        ' Indexed directly by the DriveType enum value, which runs from 0 (Unknown) to 6 (Ram) in
        ' this order, so the index is always in range for the defined values.
        Dim s_arr() As String = New String() {"unknown", _
                                              "no root", _
                                              "removable", _
                                              "fixed", _
                                              "remote / network", _
                                              "CD-ROM", _
                                              "RAM disk"} 'DriveType as string
        ' have to redefine fields in a new structure instance, cause the read-only status
        ' of the fields of output arguments in subroutine calls

        combobox.Items.Clear()
        ' Builds a text report of every drive while collecting drive names into the combo box. The
        ' report is logged only when the drive-info menu item is checked.
        drive_arr = DriveInfo.GetDrives

        str2 = ""

        If drive_arr.Length = 0 Then
            str2 = str2 & "  No drives found (huh?)" & vbNewLine
        Else
            For i As Integer = 0 To drive_arr.Length - 1
                If (i > 0) Then str2 = str2 & vbNewLine
                drive = drive_arr(i)
                str2 = str2 & "Drive " & drive.Name & vbNewLine & _
                              "  Drive-Type: " & CStr(drive.DriveType) & " (" & s_arr(drive.DriveType) & ")" & vbNewLine
                ' Volume label, format and space are read only for ready drives, because these
                ' properties need the media to be present. A drive that is not ready appears in
                ' the report with only its name and type.
                If drive.IsReady Then
                    ' Only drives whose file system name starts with "FAT" go into the combo box;
                    ' other file systems are listed in the report but cannot be selected.
                    If drive.DriveFormat Like "FAT*" Then combobox.Items.Add(drive.Name)
                    str2 = str2 & "  Volume Label: " & drive.VolumeLabel & vbNewLine & _
                                  "  File System: " & drive.DriveFormat & vbNewLine & _
                                  "  Free space for current user: " & drive.AvailableFreeSpace.ToString("0,0", _
                                                                                                       System.Globalization.CultureInfo.CurrentCulture) & _
                                  " byte" & vbNewLine & _
                                  "  Total free space: " & drive.TotalFreeSpace.ToString("0,0", _
                                                                                         System.Globalization.CultureInfo.CurrentCulture) & _
                                  " byte" & vbNewLine & _
                                  "  Total size of drive: " & drive.TotalSize.ToString("0,0", _
                                                                                       System.Globalization.CultureInfo.CurrentCulture) & _
                                  " byte" & vbNewLine
                End If
            Next
        End If

        If mm_logdriveinfo.Checked Then
            Dim tmp_data As New DebugData
            tmp_data.Text = str2
            Debug(D_Drive_Info_M, tmp_data)
        End If

        ' Choosing index 0 fires SelectedIndexChanged, which sets devicename, so Open can be used
        ' right away.
        If (combobox.Items.Count > 0) Then
            combobox.SelectedIndex = 0
            SetButtons(True, True, False, False)
            combobox.Focus()
        Else
            MessageBox.Show("No Drives of type FAT found", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    Private Sub button_open_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles button_open.Click

        Dim drive_exist As Boolean
        Dim drive_fat As Boolean

        ' Open needs three things in order: no handle open yet, a drive name chosen, and that
        ' drive still present and still FAT when checked again now. Any failure shows a message
        ' and leaves the state as it was.
        If devicehandle = INVALID_HANDLE_VALUE Then
            If devicename = "" Then
                MessageBox.Show("No drive selected", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
                Exit Sub
            Else
                ' ValidateDrive only ever sets these flags to True, so they must start as False
                ' here.
                drive_exist = False
                drive_fat = False
                ValidateDrive(drive_exist, drive_fat)
                If Not drive_exist Then
                    MessageBox.Show("Drive not found", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If Not drive_fat Then
                    MessageBox.Show("Drive is not of type FAT" & vbNewLine & "(did you change it?)", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
                If Not (OpenDevice(devicename)) Then
                    MessageBox.Show("Unable to open drive", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If
            End If
        Else
            MessageBox.Show("Drive already opened", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        combobox.Enabled = False

        ' Locking needs every file on the volume closed. On failure the handle is closed and the
        ' form is reset, so a second Open starts again from a clean state.
        If Not LockDevice() Then
            MessageBox.Show("Could not lock device." & vbNewLine & vbNewLine & _
                            "Please make sure that all files on" & vbNewLine & _
                            "the device are closed and that you" & vbNewLine & _
                            "have appropriate access rights.", "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            CloseAndInvalidate()
            SetDefaults()
            Exit Sub
        End If

        Allow_Extended_DASD()
        Debug(D_Reading_PBR_M)
        ' bytes_per_sector equals the boot-record buffer's length during ReadSector. It is then
        ' set to 512 before GetFatLayout, and the value checked after GetFatLayout is the one
        ' described as listed in the boot record.
        bytes_per_sector = CType(pbr_data_buffer.Length, UShort)

        If Not ReadSector(pbr_data_buffer) Then
            PBR_ErrorCloseAndCleanup() : Exit Sub
        End If

        bytes_per_sector = 512
        If mm_logsectorsread.Checked Then Debug("Data read:" & vbNewLine & GetSectorDataOutputMain(pbr_data_buffer, ""))
        GetFatLayout()

        ' Only 512-byte sectors are accepted; any other value closes the device and resets the
        ' form before any directory is read.
        If bytes_per_sector <> 512 Then
            MessageBox.Show(String.Format("Partition Boot Record lists the Sector Size of" & vbNewLine & _
                                          "this drive with {0} byte." & vbNewLine & _
                                          vbNewLine & _
                                          "Currently, this program can only handle sectors" & vbNewLine & _
                                          "with a size of " & 512 & " byte.  If you can tell me" & vbNewLine & _
                                          "anything about the layout of drives with different" & vbNewLine & _
                                          "sector sizes, please let me know and I'll try to" & vbNewLine & _
                                          "add support for it.", bytes_per_sector), "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            CloseAndInvalidate()
            SetDefaults()
            Exit Sub
        End If

        SetButtons(False, False, True, False)
        ' devicename holds only the drive letter (e.g. "E"), so the root path shown is "E:\".
        textbox_1.Text = devicename & ":\"
        SetButtons(False, False, True, True)

        ' Reads the root directory into the grid; on failure the device is closed and the form
        ' reset, as in the other error paths.
        If Not ProcessDirectoryRead() Then
            MessageBox.Show("Error while trying to read" & vbNewLine & _
                            "root directory" & vbNewLine & _
                            vbNewLine & GetAPIErrorText(), "Read Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            CloseAndInvalidate()
            SetDefaults()
            Exit Sub
        End If

        AddToGridViewHeaderText() ' add "no sort" as default
        SetLabelInfoTextAndShowBasedOnMode()

        gridview_1.Focus()
        gridview_1.TabStop = True

    End Sub

    Private Sub button_close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles button_close.Click

        ' When no device is open, CloseAndInvalidate shows "Device not opened yet" and returns,
        ' but the reset that follows still runs.
        CloseAndInvalidate()
        SetDefaults()
        SetLabelInfoTextAndShowBasedOnMode()
        combobox.Focus()
        gridview_1.TabStop = False

    End Sub

    Private Sub ComboBox_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles combobox.SelectedIndexChanged

        ' Combo items are drive names such as "E:\", and removing ":\" leaves "E". That is the
        ' form ValidateDrive and the path text expect.
        devicename = CType(combobox.SelectedItem, String).Replace(":\", "")

    End Sub

    ''' <summary>
    ''' Sets exists when a current drive's name equals devicename plus ":\", and sets isfat when
    ''' that drive's format starts with "FAT". Neither flag is ever cleared here, so the caller
    ''' provides the starting False values.
    ''' </summary>
    Private Sub ValidateDrive(ByRef exists As Boolean, ByRef isfat As Boolean)

        Dim drive_arr() As DriveInfo
        Dim drive As DriveInfo

        drive_arr = DriveInfo.GetDrives
        For i As Integer = 0 To drive_arr.Length - 1
            drive = drive_arr(i)
            If drive.Name = devicename & ":\" Then
                exists = True
                If (drive.DriveFormat Like "FAT*") Then isfat = True
            End If
        Next

    End Sub

    ''' <summary>
    ''' Shared error exit for a failed boot-record read: shows the API error text, then closes the
    ''' device and resets the form.
    ''' </summary>
    Private Sub PBR_ErrorCloseAndCleanup()

        MessageBox.Show("Error while trying to read" & vbNewLine & _
                        "Partition Boot Record" & vbNewLine & _
                        vbNewLine & GetAPIErrorText(), "Read Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        CloseAndInvalidate()
        SetDefaults()

    End Sub

    Private Sub CloseAndInvalidate()

        ' Guards against unlocking or closing a handle that was never opened. After a real close,
        ' the handle goes back to INVALID_HANDLE_VALUE so Open accepts a new drive.
        If devicehandle = INVALID_HANDLE_VALUE Then
            MessageBox.Show("Device not opened yet", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If
        UnLockDevice()
        CloseDevice()
        devicehandle = INVALID_HANDLE_VALUE

    End Sub

    ''' <summary>
    ''' Returns the form to its no-drive state: grid unbound, entry, deleted and queue lists
    ''' emptied, found = -1, queue status 0, sort mode None, and position fields at zero. Get Drives
    ''' and Open are enabled again, and the combo box is unlocked.
    ''' </summary>
    Private Sub SetDefaults()

        bs.DataSource = Nothing
        gridview_1.DataSource = Nothing
        ' Called after bs.DataSource is cleared, so the grid takes the full free height and does
        ' not snap to whole rows.
        Adjust_Grid_Height()
        entry_list.Clear()
        del_list.Clear()
        sort_schema = SortIndicator.None
        todo_list.Clear()
        found = -1
        SetQueueStatus(0)
        ResetLabelText()
        SetCheckBoxDefaults()
        current_cluster = 0
        current_sector_in_cluster = 0
        textbox_1.Text = ""
        SetButtons(True, True, False, False)
        combobox.Enabled = True

    End Sub

    Private Sub button_addtoqueue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles button_addtoqueue.Click

        If Not (found = -1) Then todo_list.RemoveAt(found)
        Dim i As New DirList
        CreateDirListEntry(i)
        todo_list.Add(i)
        todo_list.Sort()
        found = todo_list.FindIndex(AddressOf DirPredicate)
        SetQueueStatus(2)
        gridview_1.Focus()

    End Sub

    Private Sub button_removefromqueue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles button_removefromqueue.Click

        ' found is -1 when the current directory has no queued entry, and then nothing is removed.
        ' Otherwise the grid is re-sorted with the current sort mode and the counts and check
        ' boxes are refreshed.
        If Not (found = -1) Then 'sollte nicht passieren, aber man kann ja nie wissen ...
            todo_list.RemoveAt(found)
            AddToGridViewHeaderText() ' add "no sort" as default
            EntryListSortWithDotDirCheck(sort_schema)
            SetQueueStatusAndCheckBoxesAndCounts()
            SetGridViewColumnWidth()
            gridview_1.Invalidate()
            gridview_1.Update()
        End If
        gridview_1.Focus()

    End Sub

    Private Sub button_writetodrive_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) _
   Handles button_writetodrive.Click

        Dim dir_count As Integer
        Dim rc As Integer
        Dim tmp_List As New DirList
        Dim tmp_deltype As Integer
        Dim tmp_message As String

        ' An empty queue writes nothing.
        If todo_list.Count = 0 Then
            MessageBox.Show("Nothing to do", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
            Exit Sub
        End If

        ' Save current data
        CreateDirListEntry(tmp_List)
        tmp_deltype = del_mixed

        LogActions(D_Write)
        Me.Enabled = False
        dir_count = 0
        rc = ProcessDirectoryWrite(dir_count)
        FlushFileBuffers(devicehandle)
        Me.Enabled = True

        ' rc 0 means every queued directory was written, and the queue is emptied. On any error
        ' the queue stays as it is.
        If rc = 0 Then
            todo_list.Clear()
        Else
            tmp_message = "Error while trying to write directories stored" & vbNewLine & _
                          "in queue" & vbNewLine & vbNewLine
            Dim tmp_string As String = GetAPIErrorText()
            ' Codes 4 and 5 mean the API returned success but wrote too few bytes, so the API
            ' error text is replaced with that explanation.
            If rc = 4 Or rc = 5 Then tmp_string = "[ API reported success, but not all bytes were written ]"
            If rc = 1 Then
                MessageBox.Show(tmp_message & tmp_string, "Write Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf rc = 2 Or rc = 4 Then
                MessageBox.Show(tmp_message & tmp_string & vbNewLine & vbNewLine & _
                                "As it seems, no data corruption occurred ...", "Write Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            ElseIf rc = 3 Or rc = 5 Then
                textbox_1.Text = todo_list(dir_count).DirPath
                MessageBox.Show(tmp_message & tmp_string & vbNewLine & vbNewLine & _
                                "Directory " & todo_list(dir_count).DirPath & vbNewLine & _
                                "probably got corrupted (sorry) ...", "Write Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End If
        End If

        ' This summary is shown after errors too, with dir_count as counted by
        ' ProcessDirectoryWrite. It says "(simulated)" when writing is not enabled in the menu.
        tmp_message = CStr(dir_count) & " directories successfully" & vbNewLine & "written to drive"
        If Not mm_activatewrite.Checked Then tmp_message = tmp_message & vbNewLine & vbNewLine & "(simulated)"
        MessageBox.Show(tmp_message, "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)

        ' Restore data
        If Not ProcessDirectoryRead(tmp_List.DirCluster) Then
            RestoreDirData(tmp_List, tmp_deltype)
            RestoreDirSettings()
        End If

        gridview_1.Focus()

    End Sub

    Private Sub RegisterEventHandler_SizeChanged()

        ' Attached by code, not with Handles, so the resize logic only runs from the point where
        ' this method is called.
        AddHandler Me.SizeChanged, AddressOf form_main_SizeChanged

    End Sub

    Private Sub form_main_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' has to be done, otherwise some false calls to
        ' gridview_1_ColumnWidthChanged will be created

        If gridview_1.Width = 0 Then Exit Sub 'Problem Quickaccess Iconbar MDI ???
        ' The height is updated on every resize; column widths are only recomputed while the grid
        ' has data.
        Adjust_Grid_Height()

        If Not (bs.DataSource Is Nothing) Then
            Dim g_use_w As Integer = Get_Grid_Width_To_Use()
            Dim g_w_mod As Integer

            ' Column widths are kept as percentages of the usable grid width. Example: usable
            ' width 500 gives one percent = 5; a minimum type width of 60 is then 12%. With type
            ' at 10% and name at 85%, the missing 2% moves from name to type, giving 83% and 12%,
            ' which is 415 and 60 pixels.
            grid_one_percent = g_use_w / 100D
            g_w_mod = CInt(Math.Ceiling(cell_width_type * grid_scaling))

            Dim type_width_percent As Decimal = g_w_mod / grid_one_percent
            If cell_width_type_percent < type_width_percent Then
                cell_width_name_percent = cell_width_name_percent - (type_width_percent - cell_width_type_percent)
                cell_width_type_percent = cell_width_type_percent + (type_width_percent - cell_width_type_percent)
            End If

            ' The suspend flag stops gridview_1_ColumnWidthChanged from recomputing the stored
            ' percentages from these widths, which are set by code.
            ColumnWidthChanged_Suspend = True
            gridview_1.Columns(0).Width = CInt(cell_width_name_percent * grid_one_percent)
            gridview_1.Columns(1).Width = CInt(cell_width_type_percent * grid_one_percent)
            ColumnWidthChanged_Suspend = False
        End If

    End Sub

    Private Sub Adjust_Grid_Height()

        ' logic for height change
        Const Delta1 As Integer = 2
        ' Delta1 and Delta2 are fixed pixel margins: new_h leaves 7 pixels below the grid, and
        ' Delta1 is added back as a border on top of the whole rows.
        Const Delta2 As Integer = 2 + 3
        Dim g_s As Integer 'Grid Start position
        Dim c_i_h As Integer 'Client Height
        Dim new_h As Integer 'Grid New Height
        Dim c_h_h As Integer 'Grid Column Header Height
        Dim r_h As Integer 'Grid Row Height

        c_i_h = ClientSize.Height
        g_s = gridview_1.Location.Y
        new_h = c_i_h - g_s - Delta1 - Delta2

        If Not (bs.DataSource Is Nothing) Then
            ' to be sure that there is enough space to show all rows, we have to watch for the not
            ' often-updated ColumnHeaderHeight property
            c_h_h = gridview_1.ColumnHeadersHeight
            r_h = gridview_1.RowTemplate.Height
            ' Snaps the height to whole rows plus the header. Example: client height 600 and grid
            ' top 100 give new_h 493; with header 23 and row height 22, floor(470 / 22) = 21 rows,
            ' so the height is 462 + 23 + 2 = 487.
            gridview_1.Height = r_h * CInt(Math.Floor((new_h - c_h_h) / r_h)) + c_h_h + Delta1
        Else
            gridview_1.Height = new_h
        End If

    End Sub

    Private Sub gridview_1_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) _
    Handles gridview_1.ColumnWidthChanged

        ' Ignored while SizeChanged sets widths itself; otherwise this would write back
        ' percentages from widths set by code.
        If ColumnWidthChanged_Suspend Then Exit Sub

        ' because one may avoid/prevent scrollbar in that way by reducing width of columns
        Dim g_use_w As Integer = Get_Grid_Width_To_Use()

        grid_one_percent = g_use_w / 100D

        ' A name column widened by the user is clamped so both columns fit the usable width, which
        ' keeps the horizontal scrollbar away. A type column is never allowed below
        ' cell_width_type scaled by grid_scaling. The new width is saved as a percentage for later
        ' resizes.
        If e.Column.Index = 0 Then 'name
            If gridview_1.Columns(0).Width + gridview_1.Columns(1).Width > g_use_w Then
                gridview_1.Columns(0).Width = g_use_w - gridview_1.Columns(1).Width
            End If
            cell_width_name_percent = gridview_1.Columns(0).Width / grid_one_percent

        ElseIf e.Column.Index = 1 Then 'type
            Dim tmp_w As Integer = CInt(Math.Ceiling(cell_width_type * grid_scaling))
            If gridview_1.Columns(1).Width < tmp_w Then gridview_1.Columns(1).Width = tmp_w
            cell_width_type_percent = gridview_1.Columns(1).Width / grid_one_percent

        End If

    End Sub

    Private Function Get_Grid_Width_To_Use() As Integer

        Dim g_use_w As Integer
        Dim vs As VScrollBar

        ' because one may avoid/prevent scrollbar in that way by reducing width of columns
        vs = gridview_1.Controls.OfType(Of VScrollBar).SingleOrDefault()
        g_use_w = gridview_1.Width
        If vs.Visible Then g_use_w = g_use_w - (vs.Width + 3)

        Return g_use_w

    End Function

    Private Sub gridview_1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles gridview_1.MouseDown

        ' go on only if left mouse-key was used
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

        ' HitTest returns RowIndex -1 for the header or for empty space below the last row.
        Dim mr As Integer = gridview_1.HitTest(e.X, e.Y).RowIndex

        ' check if mouse-key was pressed on a row (and not on empty space below the last row)
        If mr > -1 Then
            ' Rows for dot directories (such as "." and "..") cannot be dragged. For them, oldItem
            ' is left as it was and no drag starts.
            MouseDown_isDotDir = CheckIfDotDir(mr)
            MouseMove_isDotDir = False
            If Not (MouseDown_isDotDir) Then
                oldItem = mr
                ChangeGridSelection(oldItem)

                ' DisplayedRowCount(True) also counts a partly shown row, so l is the last row
                ' that can be seen at all. Pressing on the first or last visible row starts the
                ' timer that scrolls the drag along.
                Dim f As Integer = gridview_1.DisplayedRowCount(True)
                Dim i As Integer = gridview_1.FirstDisplayedScrollingRowIndex
                Dim l As Integer = i + f - 1

                If (oldItem = i) Or (oldItem = l) Then
                    grid_timer.Enabled = True
                Else
                    grid_timer.Enabled = False
                End If

                ' Reset enter-key statuses
                enter_key_status = 0
            End If
        End If

    End Sub

    Private Sub gridview_1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles gridview_1.MouseUp

        ' go on only if left mouse-key was used
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

        ' Releasing the left button ends any drag by clearing the flags, oldItem and the
        ' selection. The queue status is then set to 1 or 2 depending on whether the reordered
        ' directory still matches its queued entry.
        MouseDown_isDotDir = False
        MouseMove_isDotDir = False
        oldItem = -1
        gridview_1.ClearSelection()

        If found <> -1 Then
            If Not (DirListEntryMatch()) Then SetQueueStatus(1) Else SetQueueStatus(2)
        End If

        grid_timer.Enabled = False
        enter_key_status = 0

    End Sub

    Private Sub gridview_1_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) _
    Handles gridview_1.MouseMove

        ' go on only if left mouse-key was used
        If e.Button <> System.Windows.Forms.MouseButtons.Left Then Exit Sub

        ' Dragging moves the bound item itself inside bs. Example: dragging from row 5 to row 7
        ' removes the item at 5 and inserts it at 7, so the old rows 6 and 7 move up by one.
        Dim mr As Integer = gridview_1.HitTest(e.X, e.Y).RowIndex
        If mr > -1 Then
            MouseMove_isDotDir = CheckIfDotDir(mr)
            ' Nothing moves if the drag started on a dot directory or if the pointer is over one,
            ' so items cannot be placed onto those rows.
            If Not (MouseDown_isDotDir) Then
                If Not (MouseMove_isDotDir) Then
                    Dim newItem As Integer = mr

                    Dim f As Integer = gridview_1.DisplayedRowCount(True)
                    Dim i As Integer = gridview_1.FirstDisplayedScrollingRowIndex
                    Dim l As Integer = i + f - 1

                    If (newItem = i) Or (newItem = l) Then
                        grid_timer.Enabled = True
                    Else
                        grid_timer.Enabled = False
                    End If

                    If newItem <> oldItem Then
                        If oldItem > -1 Then
                            Dim tmp_obj As Object = bs(oldItem)
                            bs.RemoveAt(oldItem)
                            bs.Insert(newItem, tmp_obj)

                            ' Removing and inserting in bs can scroll the grid, so the first shown
                            ' row is put back to where it was before the move.
                            gridview_1.FirstDisplayedScrollingRowIndex = i
                            oldItem = newItem
                            'added to adapt grid-title-text after reverse-order change
                            'just refresh grid-title-display-text (even though it is not refreshed
                            'by changing item-order via drag-movements)
                            AddToGridViewHeaderText()
                            'added after eliminating flicker in showing selection
                            ChangeGridSelection(newItem)
                        End If
                    End If

                    ' Reset enter-key statuses
                    enter_key_status = 0
                End If
            End If
        End If

    End Sub

    Private Sub grid_timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) _
    Handles grid_timer.Tick

        ' Runs while a dragged row sits on the first or last visible row. Each tick moves it one
        ' row further and scrolls one row, and the timer turns itself off when no case applies.
        Dim f As Integer = gridview_1.DisplayedRowCount(True)
        Dim i As Integer = gridview_1.FirstDisplayedScrollingRowIndex
        Dim l As Integer = i + f - 1

        ' "firstiteminkolumnheadersize" might change when sorting mode changes ...
        ' -> better do a recalc ?!?
        If (oldItem = l) AndAlso (oldItem < gridview_1.RowCount - 1) Then
            Dim tmp_obj As Object = bs(oldItem)
            ' the next line triggers firing CellClick event, but only once, I don't know why ...
            bs.RemoveAt(oldItem)
            bs.Insert(l + 1, tmp_obj)

            oldItem = l + 1
            gridview_1.FirstDisplayedScrollingRowIndex = i + 1
            ChangeGridSelection(l + 1)

        ElseIf (oldItem = 2) AndAlso (i > 0) AndAlso (CheckIfDotDir(i - 1)) Then
            gridview_1.FirstDisplayedScrollingRowIndex = i - 1

        ElseIf (oldItem = i) AndAlso (i > 0) Then
            Dim tmp_obj As Object = bs(oldItem)
            bs.RemoveAt(oldItem)
            bs.Insert(i - 1, tmp_obj)

            oldItem = i - 1
            gridview_1.FirstDisplayedScrollingRowIndex = i - 1
            ChangeGridSelection(i - 1)

        Else
            grid_timer.Enabled = False

        End If

    End Sub

    Private Sub GridView_1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) _
    Handles gridview_1.CellClick

        ' headercolumn move (sort)
        If e.RowIndex = -1 Then
            AddToGridViewHeaderText((sort_schema + 1) Mod 3)
            DoSortingWithExtraOptions(sort_schema)
            gridview_1.Invalidate()
            gridview_1.Update()
            If found <> -1 Then
                If Not (DirListEntryMatch()) Then SetQueueStatus(1) Else SetQueueStatus(2)
            End If
        End If

    End Sub

    Private Sub GridView_1_CellMouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellMouseEventArgs) _
    Handles gridview_1.CellMouseDoubleClick

        ' double-check only necessary if multiselect option is enabled
        If (e.RowIndex = -1) Or (e.ColumnIndex = -1) Or (e.Button <> System.Windows.Forms.MouseButtons.Left) Then Exit Sub
        ' Entries whose FirstCluster equals INVALID_SET_FILE_POINTER cannot be opened.
        If entry_list(e.RowIndex).FirstCluster = INVALID_SET_FILE_POINTER Then Exit Sub

        Dim name, save_path As String

        LogActions("Directory Change - " & entry_list(e.RowIndex).ShortName)
        name = entry_list(e.RowIndex).EntryName
        save_path = textbox_1.Text
        ' ".." takes the last part off the shown path, "." leaves it unchanged, and any other name
        ' is added to it. The path is set before the read and put back from save_path if the read
        ' fails.
        If name = ".." Then
            textbox_1.Text = RemoveFromPathString(textbox_1.Text)
        ElseIf name <> "." Then
            textbox_1.Text = AddToPathString(textbox_1.Text, name)
        End If
        If Not ProcessDirectoryRead(entry_list(e.RowIndex).FirstCluster) Then
            textbox_1.Text = save_path
            MessageBox.Show("Error while trying to change directory" & vbNewLine & _
                            vbNewLine & GetAPIErrorText(), "Read Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        Else
            AddToGridViewHeaderText() ' add "no sort" as default
        End If

    End Sub

    Private Sub gridview_1_KeyControlDown()

        ' Keyboard version of MouseDown: it records the start row in oldItem_Key and sets
        ' enter_key_status to 2, unless the row is a dot directory.
        Dim newItem As Integer = gridview_1.CurrentRow.Index

        If newItem > -1 Then
            KeyDown_isDotDir = CheckIfDotDir(newItem)
            KeyMove_isDotDir = False
            If Not (KeyDown_isDotDir) Then
                oldItem_Key = newItem
                enter_key_status = 2
            End If
        End If

    End Sub

    Private Sub gridview_1_KeyControlUp()

        ' Ends a keyboard move by clearing its flags and start row, then sets the queue status
        ' again as after a mouse drag.
        KeyDown_isDotDir = False
        KeyMove_isDotDir = False
        oldItem_Key = -1
        If found <> -1 Then
            If Not (DirListEntryMatch()) Then SetQueueStatus(1) Else SetQueueStatus(2)
        End If

    End Sub

    Private Sub gridview_1_KeyControlMove()

        ' Keyboard version of MouseMove: the item at oldItem_Key is moved in bs to the current
        ' row, and the scroll position is put back afterwards. Moves from or onto dot-directory
        ' rows are ignored.
        Dim newItem As Integer = gridview_1.CurrentRow.Index
        If newItem <= -1 Then Exit Sub
        KeyMove_isDotDir = CheckIfDotDir(newItem)

        If KeyDown_isDotDir Then Exit Sub
        If KeyMove_isDotDir Then Exit Sub
        Dim oldItem_Key_tmp As Integer = newItem
        Dim i As Integer = gridview_1.FirstDisplayedScrollingRowIndex

        If oldItem_Key_tmp <> oldItem_Key Then
            If oldItem_Key > -1 Then
                Dim tmp_obj As Object = bs(oldItem_Key)
                bs.RemoveAt(oldItem_Key)
                bs.Insert(oldItem_Key_tmp, tmp_obj)

                gridview_1.FirstDisplayedScrollingRowIndex = i
                oldItem_Key = oldItem_Key_tmp
                AddToGridViewHeaderText()
            End If
        End If

        ' Selects the row and sets it as the current cell so the moved item stays highlighted and
        ' keeps the keyboard focus.
        gridview_1.Rows(oldItem_Key_tmp).Selected = True
        gridview_1.CurrentCell = gridview_1.Rows(oldItem_Key_tmp).Cells(0)

    End Sub

    Private Sub gridview_1_Leave(ByVal sender As Object, ByVal e As System.EventArgs) _
    Handles gridview_1.Leave

        ' Leaving the grid clears the selection and resets both Enter-key fields, so a drag or key
        ' move does not carry over when focus comes back.
        gridview_1.ClearSelection()
        enter_key_hold = False
        enter_key_status = 0

    End Sub

End Class
