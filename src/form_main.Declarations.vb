Imports System.IO
Imports System.Runtime.InteropServices

Partial Public Class form_main
    Inherits System.Windows.Forms.Form

#Region "Constructor / Dispose"

    ''' <summary>
    ''' InitializeComponent runs first so the designer controls exist before anything here touches
    ''' them. The three lists are created at once because CreateDirLists, RestoreDirData and
    ''' CreateDirListEntryForLoadedList clear or read them without checking for Nothing.
    ''' </summary>
    Public Sub New()
        InitializeComponent()

        todo_list = New List(Of DirList)
        entry_list = New List(Of DirEntry)
        entry_list_new = New List(Of DirEntry)
        ' -1 is the value List.FindIndex returns when nothing matches, so found starts in the same
        ' state as a folder that is not in the queue.
        found = -1
        oldItem = -1
        'show the Real LFN warning once, when the option is first activated
        lfn_remove_long_show_warning = True

        'soft colours: a highlight that blends in
        dot_entry_color = Color.Gainsboro
        ' Each kind of row has a plain colour and a separate colour for its hidden variant, so the
        ' two can be told apart in the grid.
        entry_color = Color.White
        entry_color_hidden = Color.MistyRose
        file_color = Color.Honeydew
        file_color_hidden = Color.LavenderBlush
        dir_color = Color.LightCyan
        dir_color_hidden = Color.Lavender
        vol_color = Color.LemonChiffon
    End Sub

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Finally makes the base Dispose run even when disposing the component container throws.
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

#End Region

#Region "Windows API"

    ''' <summary>
    ''' CreateFile returns this handle value on failure. devicehandle starts at it, and
    ''' SetQueueStatus compares against it to tell that no drive is open.
    ''' </summary>
    Public Shared ReadOnly INVALID_HANDLE_VALUE As IntPtr = New IntPtr(-1)
    ''' <summary>
    ''' As an Integer literal, &amp;H80000000 is negative, but it has the same 32-bit pattern as the
    ''' unsigned DWORD flag the API expects.
    ''' </summary>
    Public Const GENERIC_READ As Integer = &H80000000
    Public Const GENERIC_WRITE As Integer = &H40000000
    Public Const FILE_SHARE_READ As Integer = 1
    Public Const FILE_SHARE_WRITE As Integer = 2
    Public Const OPEN_EXISTING As Integer = 3
    Public Const FILE_BEGIN As Integer = 0

    ''' <summary>
    ''' These control codes for DeviceIoControl lock and unlock a volume and allow access beyond the
    ''' volume's reported size.
    ''' </summary>
    Public Const FSCTL_LOCK_VOLUME As Integer = &H90018
    Public Const FSCTL_UNLOCK_VOLUME As Integer = &H9001C
    Public Const FSCTL_ALLOW_EXTENDED_DASD_IO As Integer = &H90083

    ''' <summary>
    ''' These are Win32 error numbers. They can be compared with api_last_errorcode, which Debug
    ''' fills.
    ''' </summary>
    Public Const API_ERROR_WRITE_PROTECTED As Integer = 19
    Public Const API_ERROR_DEVICE_NOT_READY As Integer = 21
    Public Const API_ERROR_WRONG_DISK As Integer = 34
    Public Const API_ERROR_NO_LONGER_VALID As Integer = 1006
    Public Const API_ERROR_MEDIA_MAY_HAVE_CHANGED As Integer = 1110

    ''' <summary>
    ''' A FAT entry at or above these values ends a cluster chain. FAT32 entries use only 28 bits,
    ''' so its marker is 0x0FFFFFF8 rather than a full 32-bit value, and 0x0FFFFFF7 marks a bad
    ''' cluster.
    ''' </summary>
    Public Const FAT12_CL_LAST As UInt16 = &HFF8
    Public Const FAT16_CL_LAST As UInt16 = &HFFF8US
    Public Const FAT32_CL_LAST As UInt32 = &HFFFFFF8UI
    Public Const FAT32_CL_DEFECT As UInt32 = &HFFFFFF7UI

    'designer sizes
    Public Const row_height As Integer = 18
    Public Const grid_width_init As Integer = 299
    Public Const cell_width_type As Integer = 66

    ''' <summary>
    ''' With Declare Auto the runtime binds the wide-character or ANSI entry point to suit the
    ''' platform and marshals the path to match.
    ''' </summary>
    Public Declare Auto Function CreateFile Lib "kernel32" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, _
        ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As IntPtr, ByVal dwCreationDisposition As Integer, _
        ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As IntPtr) As IntPtr

    ''' <summary>
    ''' The byte array is filled in place. The count actually read comes back through the ByRef
    ''' argument, and the Boolean result reports success.
    ''' </summary>
    Public Declare Auto Function ReadFile Lib "kernel32" (ByVal hFile As IntPtr, ByVal lpBuffer As Byte(), _
        ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As IntPtr) As Boolean

    Public Declare Auto Function WriteFile Lib "kernel32" (ByVal hFile As IntPtr, ByVal lpBuffer As Byte(), _
        ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As IntPtr) As Boolean

    ''' <summary>
    ''' The 64-bit byte offset is split into a low 32-bit part passed by value and a high part
    ''' passed by reference. For example, sector 10,000,000 at 512 bytes is byte 5,120,000,000,
    ''' which gives high = 1 and low = 825,032,704.
    ''' </summary>
    Public Declare Auto Function SetFilePointer Lib "kernel32" (ByVal hFile As IntPtr, ByVal lDistanceToMove As UInt32, _
        ByRef lpDistanceToMoveHigh As Integer, ByVal dwMoveMethod As Integer) As UInt32

    ''' <summary>
    ''' The two overloads differ only in the output buffer. IntPtr suits control codes that return
    ''' no data, and a Byte array receives data. A nonzero result means success.
    ''' </summary>
    Public Declare Auto Function DeviceIoControl Lib "kernel32" (ByVal hDevice As IntPtr, ByVal dwIoControlCode As Integer, _
        ByVal lpInBuffer As IntPtr, ByVal nInBufferSize As Integer, ByVal lpOutBuffer As IntPtr, ByVal nOutBufferSize As Integer, _
        ByRef lpBytesReturned As UInt32, ByVal lpOverlapped As IntPtr) As Integer

    Public Declare Auto Function DeviceIoControl Lib "kernel32" (ByVal hDevice As IntPtr, ByVal dwIoControlCode As Integer, _
        ByVal lpInBuffer As IntPtr, ByVal nInBufferSize As Integer, ByVal lpOutBuffer As Byte(), ByVal nOutBufferSize As Integer, _
        ByRef lpBytesReturned As UInt32, ByVal lpOverlapped As IntPtr) As Integer

    Public Declare Auto Function CloseHandle Lib "kernel32" (ByVal hObject As IntPtr) As Boolean

    ''' <summary>
    ''' This pushes any buffered writes for the handle out to the device.
    ''' </summary>
    Public Declare Auto Function FlushFileBuffers Lib "kernel32" (ByVal hFile As IntPtr) As Boolean

#End Region

#Region "Fields"

    ''' <summary>
    ''' The invalid value doubles as the "no drive open" flag.
    ''' </summary>
    Public devicehandle As IntPtr = INVALID_HANDLE_VALUE
    ''' <summary>
    ''' Directory loops step through a sector in 32-byte entries up to this size, so 512 gives 16
    ''' entries per sector.
    ''' </summary>
    Public bytes_per_sector As UShort = 512
    ''' <summary>
    ''' current_cluster and current_sector_in_cluster form the shared disk cursor. CreateDirLists,
    ''' CreateNodeLists and ProcessDirectoryWrite each reset it before reading or writing, so one
    ''' routine's position never carries into another.
    ''' </summary>
    Public reserved_sectors, sectors_per_fat, root_directory_first_cluster, root_directory_start As UInt32
    Public sectors_in_volume, data_area_start, cluster_count, current_cluster, current_sector_in_cluster As UInt32
    Public sectors_per_cluster, number_of_fats As Byte
    Public root_directory_entries As UShort
    ''' <summary>
    ''' api_last_errorcode changes only when Debug receives a nonzero ErrorCode. It keeps the last
    ''' reported failure and is not cleared by later successes.
    ''' </summary>
    Public Fat_Version, fat_width, api_last_errorcode, short_lfn_count, long_lfn_count As Integer
    Public recurse_status, sort_schema_recurse, subs_added, subs_updated As Integer
    Private oldItem_Key As Integer = -1
    ''' <summary>
    ''' currentpath supplies DirPath for queue entries built by CreateDirListEntryForLoadedList
    ''' instead of the textbox text.
    ''' </summary>
    Public volume_serial, currentpath As String
    ''' <summary>
    ''' One 512-byte sector each.
    ''' </summary>
    Public data_buffer(511), fat_data_buffer(511), pbr_data_buffer(511) As Byte
    ''' <summary>
    ''' del_list holds the raw 32-byte deleted entries of the folder on display. CreateDirLists
    ''' replaces it only after a complete read.
    ''' </summary>
    Public del_list As New List(Of Byte())
    ''' <summary>
    ''' node_list holds the subdirectories of one folder, excluding "." and "..", and
    ''' CreateNodeLists refills it on each call.
    ''' </summary>
    Public node_list As New List(Of DirNode)
    ''' <summary>
    ''' The grid binds to entry_list through this source. CreateDirLists detaches it, and
    ''' RestoreDirSettings reattaches it and resets its bindings.
    ''' </summary>
    Private bs As New BindingSource
    Public grid_scaling As Single = 1.0!
    ''' <summary>
    ''' SetGridViewColumnWidth recomputes this as one hundredth of the usable grid width before it
    ''' sizes the columns.
    ''' </summary>
    Private grid_one_percent As Decimal
    ''' <summary>
    ''' The type column keeps its design-time share of the grid: 100 * 66 / 299 is about 22.07
    ''' percent, which leaves about 77.93 percent for the name column.
    ''' </summary>
    Private cell_width_type_percent As Decimal = 100D * cell_width_type / grid_width_init
    Private cell_width_name_percent As Decimal = 100D - cell_width_type_percent
    ''' <summary>
    ''' ColumnWidthChanged_Suspend is True only while SetGridViewColumnWidth assigns widths, so the
    ''' width-change handling can ignore those programmatic changes.
    ''' </summary>
    Private ColumnWidthChanged_Suspend, MouseDown_isDotDir, MouseMove_isDotDir, KeyDown_isDotDir, KeyMove_isDotDir As Boolean
    ''' <summary>
    ''' CreateDirListEntryForRecurse uses these options only for folders that contain something each
    ''' one applies to. Otherwise it stores False.
    ''' </summary>
    Public deleted_remove_recurse, lfn_remove_short_recurse, lfn_remove_long_recurse As Boolean

    ''' <summary>
    ''' The recurse dialog that this form owns.
    ''' </summary>
    Friend progress As New form_progress

    'short help shown in simple mode, before and after a drive is opened
    Private ReadOnly info_label_text_1 As String = "1. Click 'Get Drives'" & vbNewLine & _
        "2. Choose a FAT drive" & vbNewLine & "3. Click 'Open'"
    Private ReadOnly info_label_text_2 As String = "1. Sort by header click," & vbNewLine & _
        "   drag or keyboard" & vbNewLine & "2. Add To Queue" & vbNewLine & _
        "3. Repeat for other folders" & vbNewLine & "4. Write Data To Drive"

    ''' <summary>
    ''' EntryListSort treats None as the original on-disk order, restored through
    ''' DirEntry.IndexComparison. Descending is the ascending sort reversed.
    ''' </summary>
    Public Enum SortIndicator
        None = 0
        Ascending = 1
        Descending = 2
    End Enum

    ''' <summary>
    ''' CreateDirLists sets this value. For example, the order live, deleted, live gives Mixed;
    ''' live, live, deleted gives NotMixed; and a folder with no deleted entries gives None.
    ''' </summary>
    Public Enum DelIndicator
        None = 0
        NotMixed = 1
        Mixed = 2
    End Enum

    Public Enum RecurseStatus
        NotStarted = 0
        Checking = 1
        CancelPressed = 2
        Stopped = 3
    End Enum

    Public Enum ViewType
        Disabled = 0
    End Enum

#End Region

#Region "Command line switches"

    Private Const CMD_1 As String = "/RemoveDeleted"
    Private Const CMD_1_Short As String = "/rd"
    Private Const CMD_2 As String = "/Remove83LFN"
    Private Const CMD_2_Short As String = "/rs"
    Private Const CMD_3 As String = "/RemoveRealLFN"
    Private Const CMD_3_Short As String = "/rl"
    Private Const CMD_4 As String = "/NoLFNWarning"
    Private Const CMD_4_Short As String = "/nw"
    Private Const CMD_5 As String = "/ProfessionalMode"
    Private Const CMD_5_Short As String = "/pm"
    Private Const CMD_6 As String = "/ActivateDiskWrite"
    Private Const CMD_6_Short As String = "/aw"
    Private Const CMD_7 As String = "/ProcessCommands"
    Private Const CMD_7_Short As String = "/pc"

    Private Const CMD_Rem_Deleted As String = "* Rem Deleted"
    Private Const CMD_Rem_8_3_LFN As String = "* Rem 8.3 LFN"
    Private Const CMD_Rem_Real_LFN As String = "* Rem Real LFN"

#End Region

#Region "Hidden strings"

    ' STAND-IN: the program hides some of its own strings (codewords, about-box texts, URLs, two
    ' switches, the Partition Swap texts). Their content is not part of this source and is not
    ' decoded: every member below is empty, and CryptToString returns one fixed marker that no
    ' letter key can type, so the hidden keys and switches never match by accident.
    Public Shared ReadOnly codeword_1_crypt, codeword_2_crypt, skip_DIR_NTRes_crypt, CMD_8_crypt, CMD_9_crypt As Byte()
    Public Shared ReadOnly f2_label_1_crypt, f2_label_2_crypt, testURL_crypt, donateURL_crypt As Byte()
    Public Shared ReadOnly form_swap_crypt, f5_label_info_crypt, f5_combobox_crypt, f5_button_getphysical_crypt As Byte()
    Public Shared ReadOnly f5_button_loadtable_crypt, f5_button_savetable_crypt, f5_groupbox_1_crypt As Byte()
    Public Shared ReadOnly drive_info_strings_crypt, partition_info_strings_crypt, physicaldrive_crypt As Byte()
    Public Shared ReadOnly no_physical_drives_crypt, drive_not_ready_crypt, no_MBR_crypt, could_not_open_crypt As Byte()
    Public Shared ReadOnly setpointer_error_crypt, reading_of_MBR_failed_crypt, read_sector_might_be_PBR_crypt As Byte()
    Public Shared ReadOnly MBR_data_read_crypt, MBR_data_to_write_crypt, write_error_crypt, write_successful_crypt As Byte()

    Public Shared Function CryptToString(ByVal crypt As Byte()) As String
        Return "?"
    End Function

#End Region

#Region "Log texts"

    ''' <summary>
    ''' Placeholders follow the argument order of Debug's String.Format: {0} Text, {1} ErrorCode,
    ''' {2} Sector, {3} Value, {4} Cluster. For example, D_WriteSector_S reports the count held in
    ''' Value.
    ''' </summary>
    Private Const D_OpenDevice_S As String = "Open Device {0}: success"
    Private Const D_OpenDevice_E As String = "Open Device {0}: failed, error {1}"
    Private Const D_CloseDevice_S As String = "Close Device: success"
    Private Const D_CloseDevice_E As String = "Close Device: failed, error {1}"
    Private Const D_SetPointer_S As String = "Set Pointer to sector {2}{0}"
    Private Const D_SetPointer_E As String = "Set Pointer to sector {2}: failed, error {1}"
    Private Const D_SetPointerToCurrentSector_M As String = "Current cluster {4}, sector in cluster {3}"
    Private Const D_ReadSector_S As String = "Read Sector: success"
    Private Const D_ReadSector_E As String = "Read Sector: failed, error {1}"
    Private Const D_WriteSector_S As String = "Write Sector: {3} bytes written"
    Private Const D_WriteSector_B As String = "Write Sector: only {3} of {0} bytes written"
    Private Const D_WriteSector_E As String = "Write Sector: failed, error {1}"
    Private Const D_WriteSkipped_M As String = "Write Sector: skipped (disk write not activated)"
    Private Const D_LockDevice_S As String = "Lock Device: success"
    Private Const D_LockDevice_E As String = "Lock Device: failed, error {1}"
    Private Const D_UnLockDevice_S As String = "Unlock Device: success"
    Private Const D_UnLockDevice_E As String = "Unlock Device: failed, error {1}"
    Private Const D_Ext_DASD_S As String = "Allow Extended DASD IO: success"
    Private Const D_Ext_DASD_E As String = "Allow Extended DASD IO: failed"
    Private Const D_MediaCheck_S As String = "Media Check: media present"
    Private Const D_MediaCheck_E As String = "Media Check: no media, error {1}"
    Private Const D_Reading_PBR_M As String = "Reading Partition Boot Record"
    Private Const D_FAT_Entry_Split_M As String = "FAT12 entry split across two sectors"
    Private Const D_SetNextSectorOrCluster_M As String = "End of fixed root directory"
    Private Const D_SetNextSectorOrCluster_S As String = "FAT{3} end of cluster chain: {0}"
    Private Const D_SetNextSectorOrCluster_E As String = "FAT{3} bad cluster in chain: {0}"
    Private Const D_Drive_Info_M As String = "Drive Info:" & vbNewLine & "{0}"
    Private Const D_CountFolders_S As String = "Counting subdirectories: done"
    Private Const D_CountFolders_C As String = "Counting subdirectories: cancelled"
    Private Const D_Write As String = "Write Data To Drive"
    Private Const D_Recurse_Count As String = "Recurse - Counting Subdirectories"
    Private Const D_Recurse_Add As String = "Recurse - Adding Subdirectories"

    Private Const Command As String = " Command: {0}"
    Private Const Command_Accepted As String = "  Command accepted"
    Private Const Command_Warning As String = "  Warning: Real LFN will be removed"
    Private Const No_Deleted As String = "  No deleted entries - command ignored"
    Private Const No_8_3_LFN As String = "  No 8.3 LFN - command ignored"
    Private Const No_Real_LFN As String = "  No Real LFN - command ignored"
    Private Const No_Processing As String = "  Command processing not active - command ignored"
    Private Const Unknown_Command As String = " Unknown command - ignored: {0}"
    Private Const Drive_Mismatch As String = " Drive mismatch - drive {0} is open"
    Private Const Node As String = " Node: {0} | {1}"
    Private Const Adding_Nodes As String = " Adding subdirectory nodes"
    Private Const Path_Compare As String = " Path Compare: {0} with {1} | {2}"
    Private Const Subdir_Exist As String = " Subdirectory found"
    Private Const Subdir_No_Exist As String = " Subdirectory not found"
    Private Const Path_Valid As String = " Valid path: {0} - {1} (cluster {2})"
    Private Const Already_In_Queue As String = "Directory already in Queue"
    Private Const Not_In_Queue As String = "Directory not in Queue"
    Private Const Move_Remaining As String = " Moving {0} remaining entries to sorted list"
    Private Const Options As String = " Options:"
    Private Const Remove_Deleted As String = "  Remove Deleted: {0}"
    Private Const Remove_8_3_LFN As String = "  Remove 8.3 LFN: {0}"
    Private Const Remove_Real_LFN As String = "  Remove Real LFN: {0}"
    Private Const Adding As String = " Adding to Queue:{0}"

#End Region

#Region "Logging"

    ''' <summary>
    ''' The log sits next to the executable, and File.AppendAllText creates it on the first write.
    ''' </summary>
    Private ReadOnly log_file As String = Path.Combine(Application.StartupPath, "FATReader.log")

    ''' <summary>
    ''' msg is formatted with data's fields when data is given. A nonzero data.ErrorCode is kept for
    ''' GetAPIErrorText. The log is written only while logging runs.
    ''' </summary>
    Public Sub Debug(ByVal msg As String, Optional ByVal data As DebugData = Nothing)
        ' A message without data is written exactly as given. With data, msg goes through
        ' String.Format, so stray braces in it would throw.
        If data IsNot Nothing Then
            If data.ErrorCode <> 0 Then api_last_errorcode = data.ErrorCode
            msg = String.Format(msg, data.Text, data.ErrorCode, data.Sector, data.Value, data.Cluster)
        End If
        ' log_timer both blinks log_label and gates writing, so enabling the timer is what
        ' switches logging on.
        If log_timer.Enabled Then WriteToLog(msg)
    End Sub

    Private Sub LogActions(ByVal action As String)
        Debug(GetTimeString() & " Action: " & action)
    End Sub

    Private Function WriteToLog(ByVal msg As String) As Boolean
        Try
            ' Each call opens, appends one line and closes the file, so no handle stays open
            ' between messages.
            File.AppendAllText(log_file, msg & vbCrLf)
            Return True
        Catch ex As Exception
            ' A failed write shows a message box on every attempt. Debug ignores the False result
            ' and goes on.
            MessageBox.Show("Unable to write to log file" & vbNewLine & log_file & vbNewLine & vbNewLine & ex.Message, _
                            "Log Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return False
        End Try
    End Function

    Private Function GetTimeString() As String
        ' Year-first, 24-hour timestamps sort correctly as plain text.
        Return Now.ToString("yyyy-MM-dd HH:mm:ss")
    End Function

    Private Function Is_64bit_OS() As Boolean
        Return Environment.Is64BitOperatingSystem
    End Function

    Private Function GetDriveInfoString() As String
        Return "FAT Version: " & Fat_Version & " (FAT entries " & fat_width & " bit)" & vbNewLine & _
               "Bytes per sector: " & bytes_per_sector & vbNewLine & _
               "Sectors per cluster: " & sectors_per_cluster & vbNewLine & _
               "Reserved sectors: " & reserved_sectors & vbNewLine & _
               "Number of FATs: " & number_of_fats & vbNewLine & _
               "Sectors per FAT: " & sectors_per_fat & vbNewLine & _
               "Root directory entries: " & root_directory_entries & vbNewLine & _
               "Root directory first cluster: " & root_directory_first_cluster & vbNewLine & _
               "Sectors in volume: " & sectors_in_volume & vbNewLine & _
               "Data area start: " & data_area_start & vbNewLine & _
               "Cluster count: " & cluster_count & vbNewLine & _
               "Volume serial: " & volume_serial
    End Function

    ''' <summary>
    ''' Hex and ASCII dump of one sector, 16 bytes a line, each line starting with prefix.
    ''' </summary>
    Public Function GetSectorDataOutputMain(ByVal buffer As Byte(), ByVal prefix As String) As String
        Dim sb As New System.Text.StringBuilder
        ' Each row covers 16 bytes, so a 512-byte sector gives 32 rows labelled 0000 through 01F0.
        ' The buffer must hold at least bytes_per_sector bytes.
        For i As Integer = 0 To bytes_per_sector - 1 Step 16
            Dim ascii As String = ""
            sb.Append(prefix & i.ToString("X4") & ": ")
            For j As Integer = i To i + 15
                sb.Append(buffer(j).ToString("X2") & " ")
                ' Only printable ASCII from 32 to 126 appears as a character, and every other byte
                ' shows as a dot so control codes cannot break the layout.
                If buffer(j) >= 32 And buffer(j) < 127 Then ascii &= ChrW(buffer(j)) Else ascii &= "."
            Next
            sb.Append(" " & ascii & vbNewLine)
        Next
        Return sb.ToString()
    End Function

    Private Function GetSectorDataOutput(ByVal buffer As Byte()) As String
        Return GetSectorDataOutputMain(buffer, "")
    End Function

#End Region

#Region "Queue look-up"

    ''' <summary>
    ''' True for the queue entry of the folder shown now.
    ''' </summary>
    Private Function DirPredicate(ByVal p As DirList) As Boolean
        ' The queue is matched on first cluster, not on path, so a folder reached by a different
        ' path string still finds its queue entry.
        Return p.DirCluster = dir_first_cluster
    End Function

#End Region

#Region "Menu and control handlers"

    Private Sub mm_quit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_quit.Click
        Me.Close()
    End Sub

    Private Sub mm_info_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_info.Click
        ' form_copyright is the project's default instance of that form, so it is reused rather
        ' than created on each click.
        ShowDialogOverMain(form_copyright)
    End Sub

    Private Sub mm_swap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_swap.Click
        ShowDialogOverMain(form_swap)
    End Sub

    Private Sub ShowDialogOverMain(ByVal dialog As Form)
        ' This centres the dialog over the main form. For example, a form at X 100 with a width of
        ' 800 and a dialog 400 wide put the dialog at 100 + 400 - 200 = 300.
        dialog.Location = New Point(Me.Location.X + CInt(Me.Width / 2 - dialog.Width / 2), _
                                    Me.Location.Y + CInt(Me.Height / 2 - dialog.Height / 2))
        dialog.ShowDialog()
        'Windows enables the owner again itself; Mono leaves it disabled after a dialog's Hide()
        Me.Enabled = True
    End Sub

    Private Sub mm_activatewrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_activatewrite.Click
        ' Each of these menu handlers flips its own check mark. The write, sector-logging and
        ' list-logging code reads the Checked state when it runs.
        If mm_activatewrite.Checked Then mm_activatewrite.Checked = False Else mm_activatewrite.Checked = True
    End Sub

    Private Sub mm_logsectorsread_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_logsectorsread.Click
        If mm_logsectorsread.Checked Then mm_logsectorsread.Checked = False Else mm_logsectorsread.Checked = True
    End Sub

    Private Sub mm_logsectorswrite_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_logsectorswrite.Click
        If mm_logsectorswrite.Checked Then mm_logsectorswrite.Checked = False Else mm_logsectorswrite.Checked = True
    End Sub

    Private Sub mm_loglistloading_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_loglistloading.Click
        If mm_loglistloading.Checked Then mm_loglistloading.Checked = False Else mm_loglistloading.Checked = True
    End Sub

    Private Sub log_timer_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles log_timer.Tick
        'blink while logging runs
        log_label.Visible = Not log_label.Visible
    End Sub

    ''' <summary>
    ''' Steps Tag 0 (keep) -> 1 (clear) -> 2 (set) -> 0, read by ProcessDirectoryWrite for byte 12.
    ''' </summary>
    Private Sub label_ntres_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles label_ntres.Click
        ' CInt(Nothing) is 0, so an unset Tag becomes 1 on the first click. Mod 3 wraps 2 back to
        ' 0.
        label_ntres.Tag = (CInt(label_ntres.Tag) + 1) Mod 3
    End Sub

#End Region

#Region "Nested controls"

    ''' <summary>
    ''' A ComboBox the user can't type into.
    ''' </summary>
    Public Class ComboBoxReadOnly
        Inherits ComboBox

        ''' <summary>
        ''' Marking every key press as handled drops typed characters. Arrow keys raise KeyDown
        ''' rather than KeyPress, so keyboard selection still works.
        ''' </summary>
        Protected Overrides Sub OnKeyPress(ByVal e As KeyPressEventArgs)
            e.Handled = True
            MyBase.OnKeyPress(e)
        End Sub
    End Class

    ''' <summary>
    ''' A double-buffered DataGridView, so dragging rows doesn't flicker.
    ''' </summary>
    Public Class GridViewDB
        Inherits DataGridView

        Public Sub New()
            MyBase.New()
            ' DoubleBuffered is a protected Control property, which is why a subclass is needed to
            ' switch it on.
            Me.DoubleBuffered = True
        End Sub
    End Class

#End Region

End Class
