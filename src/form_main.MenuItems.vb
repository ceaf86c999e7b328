Imports System.IO
Imports System.Text
Imports System.Globalization

Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices

Imports Microsoft.Win32.SafeHandles

Partial Public Class form_main
    Inherits System.Windows.Forms.Form


#Region "CLASSES and TYPES ----------------------------------------------------"

#End Region


#Region "SYMBOLS and CONSTANTS -----------------------------------------------"


#End Region


#Region "EVENT HANDLERS ------------------------------------------------------"

#Region "Open and Save queue list"

#Region "Toolbar"

''' <summary>
''' Serves both save items, and sender picks the variant. Each queued directory is written as its
''' path line, then optional " * Rem ..." flag lines, then its entries indented by three spaces,
''' then a blank line. The UTF-8 item writes long names where present; the ANSI item writes the OEM
''' code page and only short names.
''' </summary>
Private Sub mm_save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_save_utf8.Click, mm_save_ansi.Click
    Dim writer As FileStream
    Dim Output_File As String
    Dim Encoding_OEM As Encoding
    Dim Encoding_UTF8 As UTF8Encoding
    Dim Encoding_Temp As Encoding
    Dim i, j As Integer
    Dim current_path As String
    Dim sl As String
    Dim dl As DirList

    ' An empty queue only produces a message; no file dialog opens and no file is touched.
    If todo_list.Count = 0 Then
        MessageBox.Show("Nothing to save", "Info", MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        Exit Sub
    End If

    sfd_main.CreatePrompt = False
    ' OverwritePrompt makes the dialog ask before an existing file is replaced, because
    ' FileMode.Create below truncates it without asking.
    sfd_main.OverwritePrompt = True
    sfd_main.Title = "Save Queue List"
    sfd_main.FileName = "Queue.txt"
    sfd_main.DefaultExt = "txt"
    sfd_main.Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"

    If sfd_main.ShowDialog() <> Windows.Forms.DialogResult.OK Then
        Exit Sub
    End If

    Output_File = sfd_main.FileName
    Encoding_OEM = Encoding.GetEncoding(CultureInfo.CurrentCulture.TextInfo.OEMCodePage)
    ' Passing False means no byte order mark is written, so the first bytes of the file are the
    ' first path.
    Encoding_UTF8 = New UTF8Encoding(False)
    ' The check is on sender, so only mm_save_utf8 gets UTF-8 and the other handled item,
    ' mm_save_ansi, gets the OEM code page.
    If sender Is mm_save_utf8 Then
        Encoding_Temp = Encoding_UTF8
    Else
        Encoding_Temp = Encoding_OEM
    End If

    Try
        ' Create a file to write to.
        writer = File.Open(Output_File, FileMode.Create)

        ' Disposing the StreamWriter at End Using also closes the FileStream it wraps. If
        ' File.Open throws, the Catch reports the error and nothing is written.
        Using sw = New StreamWriter(writer, Encoding_Temp)
            If File.Exists(Output_File) Then

                For i = 0 To todo_list.Count - 1
                    dl = todo_list(i)
                    current_path = dl.DirPath
                    sw.WriteLine(current_path)

                    ' Flag lines are written only when the option is checked, and only for flags
                    ' that are set on that directory.
                    If mm_includeselections.Checked Then
                        If dl.DelRemove Then sw.WriteLine(" * Rem Deleted")
                        If dl.LFNShortRemove Then sw.WriteLine(" * Rem 8.3 LFN")
                        If dl.LFNLongRemove Then sw.WriteLine(" * Rem Real LFN")
                    End If

                    ' Dot directories are left out, so a saved block lists only real entries.
                    For j = 0 To dl.DirData.Count - 1
                        With dl.DirData(j)
                            'dot directories not needed, so skip!
                            If Not .IsDotDirectory Then
                                sl = .LongName
                                ' Long name wins unless it is empty or the ANSI item was used. For
                                ' example, an entry with LongName "My Documents" and ShortName
                                ' "MYDOCU~1" is written as "   My Documents" in UTF-8 and "
                                ' MYDOCU~1" in ANSI.
                                If sl = "" Or sender Is mm_save_ansi Then sl = .ShortName
                                sw.WriteLine("   " & sl)
                            End If
                        End With
                    Next
                    sw.WriteLine()

                Next

                sw.Close()
            End If


        End Using

    Catch ex As Exception
        ' ex.ToString includes the exception type and stack trace, not just the message.
        MessageBox.Show("Error saving Queue List file" & vbCrLf & vbCrLf & ex.ToString, "Write Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Try

    gridview_1.Focus()

End Sub


'set menu items
Private Sub mm_open_save_Popup(ByVal sender As Object, ByVal e As System.EventArgs) Handles mm_open.Popup, mm_save.Popup
    Dim cp As Integer
    Dim t As String

    cp = CultureInfo.CurrentCulture.TextInfo.OEMCodePage
    t = "&ANSI Encoding (Codepage " & cp & ") /  8.3 Shortnames"
    mm_open_ansi.Text = t
    mm_save_ansi.Text = t
End Sub

#End Region


#Region "Menu Options Toggle"


''' <summary>
''' Flips the check mark. mm_save_Click reads it to decide whether per-directory flag lines are
''' written.
''' </summary>
Private Sub mm_includeselections_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_includeselections.Click
    If mm_includeselections.Checked Then mm_includeselections.Checked = False Else mm_includeselections.Checked = True
End Sub

''' <summary>
''' Flips the check mark. CheckAndProcessCommand reads it: when unchecked, commands from a loaded
''' file are counted but not applied.
''' </summary>
Private Sub mm_processcommands_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_processcommands.Click
    If mm_processcommands.Checked Then mm_processcommands.Checked = False Else mm_processcommands.Checked = True
End Sub


#End Region


#End Region


#Region "Subs - File Read - regular sub"


''' <summary>
''' Logs only while a log session is running (log_timer enabled) and list-load logging is checked.
''' msg is a composite format string with up to three arguments, and omitted ones become "".
''' Non-string values passed in are converted to String by the parameter types. Example: ("Match:
''' {0} with {1} | {2}", "DOCS", "DOCS", "") logs "Match: DOCS with DOCS | ".
''' </summary>
Private Sub Debug_ReadQueue(ByVal msg As String, Optional ByVal string1 As String = "", Optional ByVal string2 As String = "", Optional ByVal string3 As String = "")
    'DO NOT put during add sub dirs

    If Not log_timer.Enabled Then Exit Sub
    msg = String.Format(msg, string1, string2, string3)

    If mm_loglistloading.Checked Then Me.WriteToLog(msg)
End Sub


''' <summary>
''' Returns True for any line starting with "*", recognized or not, so the caller can treat it as a
''' command rather than a path; it returns False otherwise. A saved flag line begins with a space,
''' so it only matches after trimming, as PrepareString does. Comparison with the CMD_ constants
''' ignores case. ByRef counters accumulate across calls for the caller.
''' </summary>
Private Function CheckAndProcessCommand(ByVal line As String, ByRef lfn_remove_long_danger_count As Integer, ByRef checkbox_command_count As Integer) As Boolean

    If line.StartsWith("*") Then

        'remove multiple spaces
        Do Until Not line.Contains("  ")
            ' Each pass halves runs of spaces until none are doubled. Example: five spaces become
            ' three, then two, then one.
            line = line.Replace("  ", " ")
        Loop

        If String.Compare(line, CMD_Rem_Deleted, True) = 0 Then
            Debug_ReadQueue(Command, CMD_Rem_Deleted)
            ' A command is applied only when processing is on and simple mode is off. Even then, a
            ' flag is set only if the current directory has something of that kind to remove
            ' (del_mixed, short_lfn_count, long_lfn_count).
            If mm_processcommands.Checked AndAlso Not mm_simplemode.Checked Then
                If del_mixed <> DelIndicator.None Then
                    Debug_ReadQueue(Command_Accepted)
                    deleted_remove_loaded = True
                Else
                    Debug_ReadQueue(No_Deleted)
                End If
            Else
                Debug_ReadQueue(No_Processing)
                ' Counted only when processing is switched off or simple mode is on, not when
                ' processing is on but nothing matches.
                checkbox_command_count += 1
            End If
        ElseIf String.Compare(line, CMD_Rem_8_3_LFN, True) = 0 Then
            Debug_ReadQueue(Command, CMD_Rem_8_3_LFN)
            If mm_processcommands.Checked AndAlso Not mm_simplemode.Checked Then
                If short_lfn_count <> 0 Then
                    Debug_ReadQueue(Command_Accepted)
                    lfn_remove_short_loaded = True
                Else
                    Debug_ReadQueue(No_8_3_LFN)
                End If
            Else
                Debug_ReadQueue(No_Processing)
                checkbox_command_count += 1
            End If
        ElseIf String.Compare(line, CMD_Rem_Real_LFN, True) = 0 Then
            Debug_ReadQueue(Command, CMD_Rem_Real_LFN)
            If mm_processcommands.Checked AndAlso Not mm_simplemode.Checked Then
                If long_lfn_count <> 0 Then
                    ' Counts only the change from not loaded to loaded, so repeating the command
                    ' while the flag is already set adds nothing.
                    If Not lfn_remove_long_loaded Then lfn_remove_long_danger_count += 1
                    Debug_ReadQueue(Command_Accepted)
                    lfn_remove_long_loaded = True
                    Debug_ReadQueue(Command_Warning)
                    lfn_remove_long_show_warning = False
                Else
                    Debug_ReadQueue(No_Real_LFN)
                End If
            Else
                Debug_ReadQueue(No_Processing)
                checkbox_command_count += 1
            End If
        Else
            ' Unknown "*" lines are logged but still return True, so they are never taken as
            ' paths.
            Debug_ReadQueue(Unknown_Command, line)
        End If

        Return True
    End If

    Return False
End Function


''' <summary>
''' ByRef, so the caller's string is changed. Every double quote anywhere is removed, then
''' surrounding whitespace is trimmed. Example: `  "C:\GAMES"  ` becomes `C:\GAMES`.
''' </summary>
Private Sub PrepareString(ByRef inputstring As String)
    'remove unwanted things

    inputstring = inputstring.Replace("""", "")
    inputstring = inputstring.Trim

End Sub


''' <summary>
''' True only for a drive letter, a colon and a backslash at the start. "c:\dos" passes; "C:dos",
''' "\\server\share" and anything shorter than three characters fail. The length check keeps the
''' indexing below in range.
''' </summary>
Private Function CheckIfPath(ByRef line As String) As Boolean

    If line.Length >= 3 Then
        If (line(0) Like "[A-Za-z]") AndAlso line(1) = ":" AndAlso line(2) = "\" Then
            Return True
        End If
    End If

    Return False

End Function


''' <summary>
''' Walks down from the root node one path component at a time and loads children on demand. Return
''' codes: 0 means found, with currentnode on the directory and currentpath built; 1 means wrong
''' drive or a missing component; 2 means a read failure. Example: "C:\GAMES\DOOM" splits to {"C:",
''' "GAMES", "DOOM"}. GAMES is matched among the root's children, then DOOM among GAMES's children.
''' line must contain at least one non-empty part, as a line passing CheckIfPath does.
''' </summary>
Private Function FindSubDirInNodes(ByVal line As String, ByRef nodes As DirNode, ByRef currentnode As DirNode) As Integer
    Dim path_parts() As String
    Dim found As Boolean
    Dim i, e As Integer

    path_parts = line.Split(New String() {"\"}, StringSplitOptions.RemoveEmptyEntries)


    currentnode = nodes
    currentpath = devicename & ":\"

    ' Compares the first character of the drive part with devicename, ignoring case.
    If String.Compare(path_parts(0)(0), devicename, True) <> 0 Then
        Debug_ReadQueue(Drive_Mismatch, devicename)
        Return 1
    End If

    'root directory
    If path_parts.Length = 1 AndAlso path_parts(0) = currentpath Then
        GoTo path_valid
    End If

    'check subdirectories
    For i = 1 To path_parts.Length - 1

        ' Each pass handles one component below the drive. A one-part path such as "C:\" skips
        ' this loop and reaches path_valid with currentnode still on the root node.
        Debug_ReadQueue(Node, currentnode.ShortName, currentnode.LongName)

        ' Children are loaded once per node. SubNodesAdded stops node_list, the shared buffer
        ' CreateNodeLists fills, from being appended to NodeData again.
        If Not currentnode.SubNodesAdded Then
            Debug_ReadQueue(Adding_Nodes)
            If Not CreateNodeLists(currentnode) Then Return 2
            currentnode.NodeData.AddRange(node_list)
            currentnode.SubNodesAdded = True
        End If

        found = False

        For e = 0 To currentnode.NodeData.Count - 1

            Debug_ReadQueue(Path_Compare, path_parts(i), currentnode.NodeData(e).ShortName, currentnode.NodeData(e).LongName)

            ' A component matches a child's short name, or its long name when that is non-empty,
            ' ignoring case. The first match wins because of Exit For.
            If (String.Compare(path_parts(i), currentnode.NodeData(e).ShortName, True) = 0) Or _
                (currentnode.NodeData(e).LongName <> "" And String.Compare(path_parts(i), currentnode.NodeData(e).LongName, True) = 0) Then

                Debug_ReadQueue("Match: {0} with {1} | {2}", path_parts(i), currentnode.NodeData(e).ShortName, currentnode.NodeData(e).LongName)
                ' The path is extended with the node's own NodeName, not with the text typed in
                ' the line.
                currentpath = AddToPathString(currentpath, currentnode.NodeData(e).NodeName)
                currentnode = currentnode.NodeData(e)
                found = True
                Exit For

            End If

        Next

        If found Then
            Debug_ReadQueue(Subdir_Exist)
        Else
            Debug_ReadQueue(Subdir_No_Exist)
            ' Stops at the first missing component, leaving currentnode on the last parent that
            ' did match.
            Return 1
        End If

    Next


path_valid:

    Debug_ReadQueue(Path_Valid, currentpath, currentnode.NodeName, currentnode.FirstCluster)

    Return 0

End Function


Private Function CreateListForSorting(ByVal currentnode As DirNode) As Integer

    'found directory
    If Not CreateDirLists(currentnode.FirstCluster) Then
        Return 2
    End If

    found = todo_list.FindIndex(AddressOf DirPredicate)

    If found <> -1 Then

        Debug_ReadQueue(Already_In_Queue)
        Return 1

    End If

    Debug_ReadQueue(Not_In_Queue)
    Return 0

End Function


Private Sub AddDirInProgressToQueue()
    Dim e As Integer
    Dim s1, s2 As String
    Dim entry_count_length As Integer
    Dim d As DirList


    'log these before it is filled with stuff to add
    'otherwise, we alter e.g. display sort schema performed.
    'log BEFORE first actions on entry_list
    If entry_list.Count > 0 Then
        Debug_ReadQueue(Move_Remaining, entry_list.Count)
        entry_list_new.AddRange(entry_list)
    End If

    Debug_ReadQueue(Options)

    If deleted_remove_loaded Then s2 = "Yes" Else s2 = "No"
    Debug_ReadQueue(Remove_Deleted, s2)

    If lfn_remove_short_loaded Then s2 = "Yes" Else s2 = "No"
    Debug_ReadQueue(Remove_8_3_LFN, s2)

    If lfn_remove_long_loaded Then s2 = "Yes" Else s2 = "No"
    Debug_ReadQueue(Remove_Real_LFN, s2)


    '--------------------------------------------------------------------------


    'to log or not to log, that is the question-----------------
    'when reading a file, the whole thing is logged with every entry
    'to avoid duplicate lines, we do not log sorting here for normal reading ... on purpose

    s1 = ""
    ' The number width comes from the count's digit count. Example: 12 entries give width 2, so
    ' format "D2" turns entry 1 into "01".
    entry_count_length = entry_list_new.Count.ToString("D").Length

    For e = 0 To entry_list_new.Count - 1
        s1 = s1 & vbCrLf & " " & (e + 1).ToString("D" & entry_count_length.ToString) & ": " & entry_list_new(e).ShortName & " | " & entry_list_new(e).LongName
    Next
    Debug_ReadQueue(Adding, s1)

    d = New DirList
    CreateDirListEntryForLoadedList(d)
    todo_list.Add(d)

End Sub


#End Region


#Region "Menu Items"


#Region "Display Mode"


''' <summary>
''' Works like a radio pair with mm_professionalmode. Both handlers then refresh the label, queue
''' status and counts, and Invalidate plus Update repaint the grid at once rather than on the next
''' paint cycle.
''' </summary>
Private Sub mm_simplemode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_simplemode.Click
    mm_simplemode.Checked = True
    mm_professionalmode.Checked = False
    Me.SetLabelInfoTextAndShowBasedOnMode()
    Me.SetQueueStatusAndCheckBoxesAndCounts()
    gridview_1.Invalidate()
    gridview_1.Update()
End Sub


Private Sub mm_professionalmode_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_professionalmode.Click
    mm_simplemode.Checked = False
    mm_professionalmode.Checked = True
    Me.SetLabelInfoTextAndShowBasedOnMode()
    Me.SetQueueStatusAndCheckBoxesAndCounts()
    gridview_1.Invalidate()
    gridview_1.Update()
End Sub


''' <summary>
''' The label depends on whether a device handle is open. Simple mode hides the command, selection
''' and recurse menu items and groupboxes 2 and 3 and shows groupbox 4; professional mode does the
''' reverse. CheckAndProcessCommand also ignores commands in simple mode.
''' </summary>
Private Sub SetLabelInfoTextAndShowBasedOnMode()
    'set label and groupbox visibility
    If devicehandle = INVALID_HANDLE_VALUE Then
        label_info.Text = info_label_text_1
    Else
        label_info.Text = info_label_text_2
    End If

    If mm_simplemode.Checked Then
        mm_separator_2.Visible = False
        mm_processcommands.Visible = False
        mm_separator_3.Visible = False
        mm_includeselections.Visible = False
        mm_recurse.Visible = False
        groupbox_2.Hide()
        groupbox_2.SendToBack()
        groupbox_3.Hide()
        groupbox_3.SendToBack()
        groupbox_4.Show()
        groupbox_4.BringToFront()
    Else
        mm_separator_2.Visible = True
        mm_processcommands.Visible = True
        mm_separator_3.Visible = True
        mm_includeselections.Visible = True
        mm_recurse.Visible = True
        groupbox_2.Show()
        groupbox_2.BringToFront()
        groupbox_3.Show()
        groupbox_3.BringToFront()
        groupbox_4.Hide()
        groupbox_4.SendToBack()
    End If
End Sub


#End Region

#Region "Sorting"


''' <summary>
''' The three placement items are mutually exclusive, and clicking the already checked one does
''' nothing. Folders-first and files-first re-enable the no-sort options.
''' </summary>
Private Sub mm_folders_first_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_folders_first.Click

    If mm_folders_first.Checked Then Exit Sub
    mm_folders_first.Checked = True
    mm_files_first.Checked = False
    mm_folders_files_mixed.Checked = False
    mm_no_sort_folders.Enabled = True
    mm_no_sort_files.Enabled = True

End Sub


Private Sub mm_files_first_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_files_first.Click

    If mm_files_first.Checked Then Exit Sub
    mm_folders_first.Checked = False
    mm_files_first.Checked = True
    mm_folders_files_mixed.Checked = False
    mm_no_sort_folders.Enabled = True
    mm_no_sort_files.Enabled = True

End Sub


''' <summary>
''' Mixed clears and disables both no-sort options, since DoSortingWithExtraOptions does not read
''' them in mixed mode.
''' </summary>
Private Sub mm_folders_files_mixed_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_folders_files_mixed.Click

    If mm_folders_files_mixed.Checked Then Exit Sub
    mm_folders_first.Checked = False
    mm_files_first.Checked = False
    mm_folders_files_mixed.Checked = True

    mm_no_sort_folders.Checked = False
    mm_no_sort_files.Checked = False
    mm_no_sort_folders.Enabled = False
    mm_no_sort_files.Enabled = False

End Sub

''' <summary>
''' Flips the check mark. DoSortingWithExtraOptions reads it to leave the folder group in
''' SortIndicator.None order.
''' </summary>
Private Sub mm_no_sort_folders_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_no_sort_folders.Click
    If mm_no_sort_folders.Checked Then
        mm_no_sort_folders.Checked = False
    Else
        mm_no_sort_folders.Checked = True
    End If
End Sub

''' <summary>
''' Flips the check mark. DoSortingWithExtraOptions reads it to leave the file group in
''' SortIndicator.None order.
''' </summary>
Private Sub mm_no_sort_files_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_no_sort_files.Click
    If mm_no_sort_files.Checked Then
        mm_no_sort_files.Checked = False
    Else
        mm_no_sort_files.Checked = True
    End If
End Sub


''' <summary>
''' In mixed mode, or with SortIndicator.None, the whole entry_list is sorted in one pass. Otherwise
''' the entries are split into three groups that keep their original order: volume and dot entries,
''' normal directories, and everything else. The last two are sorted separately, then rejoined with
''' the fixed group first. Example: [., .., B.TXT, SUB, A.TXT] with folders first becomes [., ..,
''' SUB, then both files in EntryListSort order].
''' </summary>
Public Sub DoSortingWithExtraOptions(ByVal sort_schema_to_use As Integer)
    Dim temp_de_list, temp_fe_list, temp_ue_list As List(Of DirEntry)
    Dim diren As DirEntry

    If mm_folders_files_mixed.Checked Or sort_schema_to_use = SortIndicator.None Then
        EntryListSortWithDotDirCheck(sort_schema_to_use)
    Else

        temp_de_list = New List(Of DirEntry)
        temp_fe_list = New List(Of DirEntry)
        temp_ue_list = New List(Of DirEntry)

        'sort in groups
        'cannot use entry_list.FindAll, as dirs need to stay in original place
        For Each diren In entry_list
            With diren
                If .IsVolume Or .IsDotDirectory Then
                    'do not touch: add as is
                    temp_de_list.Add(diren)
                ElseIf .IsNormalDirectory Then
                    temp_fe_list.Add(diren)
                Else
                    temp_ue_list.Add(diren)
                End If
            End With

        Next

        'do the sorting
        If Not mm_no_sort_folders.Checked Then
            EntryListSort(temp_fe_list, sort_schema_to_use)
        Else
            EntryListSort(temp_fe_list, SortIndicator.None)
        End If

        If Not mm_no_sort_files.Checked Then
            EntryListSort(temp_ue_list, sort_schema_to_use)
        Else
            EntryListSort(temp_ue_list, SortIndicator.None)
        End If

        'add back in list
        If mm_folders_first.Checked Then
            entry_list.Clear()
            entry_list.AddRange(temp_de_list)
            entry_list.AddRange(temp_fe_list)
            entry_list.AddRange(temp_ue_list)
        Else
            entry_list.Clear()
            entry_list.AddRange(temp_de_list)
            entry_list.AddRange(temp_ue_list)
            entry_list.AddRange(temp_fe_list)
        End If

    End If
End Sub

#End Region


#Region "Add Subdirs"

''' <summary>
''' Locks the progress dialog's size and places it horizontally centred on the form, just below
''' textbox_1 in screen coordinates. Example: form X 100, width 800, dialog width 300 gives X = 100
''' + 400 − 150 = 350. It then preloads the dialog's options from the current defaults and shows it
''' modally.
''' </summary>
Private Sub mm_addsubdirs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_addsubdirs.Click

    progress.MaximumSize = progress.Size
    progress.MinimumSize = progress.Size

    Dim progress_pos As Point
    Dim progress_x, progress_y As Integer

    progress_pos = Location
    progress_x = progress_pos.X + CInt(Width / 2 - progress.Width / 2)
    progress_y = textbox_1.PointToScreen(New Point(0, 0)).Y + textbox_1.Height
    progress.Location = New Point(progress_x, progress_y)
    ' Manual is needed so the Location set above is used when the dialog is shown.
    progress.StartPosition = FormStartPosition.Manual

    progress.s3_cbox_sort_ASC.Enabled = True
    progress.s3_cbox_sort_DESC.Enabled = True
    progress.s3_cbox_no_sort.Enabled = True
    progress.s3_cbox_deleted_remove.Enabled = True
    progress.s3_cbox_deleted_toend.Enabled = True
    progress.s3_cbox_lfn_remove_short.Enabled = True
    progress.s3_cbox_lfn_remove_long.Enabled = True

    Select Case sort_schema
        Case SortIndicator.Ascending
            progress.s3_cbox_sort_ASC.Checked = True
            progress.s3_cbox_sort_DESC.Checked = False
            progress.s3_cbox_no_sort.Checked = False
        Case SortIndicator.Descending
            progress.s3_cbox_sort_ASC.Checked = False
            progress.s3_cbox_sort_DESC.Checked = True
            progress.s3_cbox_no_sort.Checked = False
        Case Else
            progress.s3_cbox_sort_ASC.Checked = False
            progress.s3_cbox_sort_DESC.Checked = False
            progress.s3_cbox_no_sort.Checked = True
    End Select

    ' Exactly one of the two deleted-entry options is checked, chosen by deleted_remove_default.
    If deleted_remove_default Then
        progress.s3_cbox_deleted_remove.Checked = True
        progress.s3_cbox_deleted_toend.Checked = False
    Else
        progress.s3_cbox_deleted_remove.Checked = False
        progress.s3_cbox_deleted_toend.Checked = True
    End If

    progress.s3_cbox_lfn_remove_short.Checked = lfn_remove_short_default
    progress.s3_cbox_lfn_remove_long.Checked = lfn_remove_long_default


    progress.f3_pbar_1.ForeColor = Color.Navy
    progress.f3_pbar_1.Style = ProgressBarStyle.Continuous
    progress.f3_pbar_1.Step = 1
    progress.f3_pbar_1.Value = 0
    progress.f3_info_label.Text = ""
    progress.f3_button_1.Text = "Start"
    progress.f3_button_2.Enabled = True

    recurse_status = RecurseStatus.NotStarted
    gridview_1.Focus()
    progress.ShowDialog()
    'Windows enables the owner again itself; Mono leaves it disabled after a dialog's Hide()
    Me.Enabled = True

End Sub


''' <summary>
''' Copies the dialog choices into the *_recurse fields and locks the checkboxes. It keeps a copy of
''' the current directory data and del_mixed so RestoreDirData can put them back, and appends a
''' temporary DirList as the recursion root. It counts folders first to size the progress bar, then
''' adds them. Every path ends at stop_recurse, which removes the root, sorts the queue and restores
''' the view.
''' </summary>
Public Sub mm_addsubdirs_continue()
    Dim temp As DirNode
    Dim highest_node_index As Integer

    Dim folder_count As Integer


    'get stuff from form
    recurse_status = RecurseStatus.Checking
    If progress.s3_cbox_sort_ASC.Checked Then
        sort_schema_recurse = SortIndicator.Ascending
    ElseIf progress.s3_cbox_sort_DESC.Checked Then
        sort_schema_recurse = SortIndicator.Descending
    Else
        sort_schema_recurse = SortIndicator.None
    End If
    deleted_remove_recurse = progress.s3_cbox_deleted_remove.Checked
    lfn_remove_short_recurse = progress.s3_cbox_lfn_remove_short.Checked
    lfn_remove_long_recurse = progress.s3_cbox_lfn_remove_long.Checked

    'disable checkboxes
    progress.s3_cbox_sort_ASC.Enabled = False
    progress.s3_cbox_sort_DESC.Enabled = False
    progress.s3_cbox_no_sort.Enabled = False
    progress.s3_cbox_deleted_remove.Enabled = False
    progress.s3_cbox_deleted_toend.Enabled = False
    progress.s3_cbox_lfn_remove_short.Enabled = False
    progress.s3_cbox_lfn_remove_long.Enabled = False

    Dim base_dl_new As New DirList
    Dim del_mixed_backup As Integer

    CreateDirListEntry(base_dl_new)
    del_mixed_backup = del_mixed

    Dim new_dl As New DirList

    CreateDirListEntry(new_dl)

    todo_list.Add(new_dl)
    ' RecurseDirectoriesAdd only replaces items in place or appends after this index, so it still
    ' points at the temporary root when stop_recurse removes it.
    highest_node_index = todo_list.Count - 1
    subs_added = 0
    subs_updated = 0


    progress.f3_info_label.Text = "Checking ... please wait."
    progress.f3_button_1.Text = "Stop"
    progress.f3_button_2.Enabled = False
    progress.Refresh()
    LogActions(D_Recurse_Count)
    Me.Cursor = Cursors.AppStarting

    Dim res As Boolean
    temp = New DirNode
    temp.FirstCluster = dir_first_cluster
    folder_count = 0
    res = RecurseNodesCount(temp, folder_count)

    'restoring original index
    dir_first_cluster = todo_list(highest_node_index).DirCluster

    Me.Cursor = Cursors.Default
    If Not res Then
        MessageBox.Show("Error while trying to count" & vbCrLf & _
                        "subdirectories" & vbCrLf & vbCrLf & _
                        GetAPIErrorText(), "Read Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        ' A count failure or cancel jumps straight to cleanup, so nothing is added.
        GoTo stop_recurse

    ElseIf recurse_status = RecurseStatus.CancelPressed Then
        Debug(D_CountFolders_C)
        GoTo stop_recurse
    Else
        Debug(D_CountFolders_S)
    End If

    ' One step for each counted subdirectory plus the final step after adding. Example: 9 folders
    ' give Maximum 10, 90% after the last folder and 100% after the closing step.
    progress.f3_pbar_1.Maximum = folder_count + 1

    Me.Refresh()
    LogActions(D_Recurse_Add)
    progress.f3_info_label.Text = "Adding Subdirectories ..."
    If Not RecurseDirectoriesAdd(highest_node_index) Then
        MessageBox.Show("Error while trying to add" & vbCrLf & _
                        "subdirectories" & vbCrLf & vbCrLf & _
                        GetAPIErrorText(), "Read Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
        GoTo stop_recurse
    End If

    progress.f3_pbar_1.PerformStep()


stop_recurse:
    'delete highest_node_index item
    todo_list.RemoveAt(highest_node_index)
    'resort todo_dirlist to replace in proper position in list
    todo_list.Sort()
    'restore sorting
    RestoreDirData(base_dl_new, del_mixed_backup)
    RestoreDirSettings()


    'progress change
    recurse_status = RecurseStatus.Stopped
    progress.f3_info_label.Text = "Subdirectories added: " & subs_added & vbCrLf & _
                                    "Subdirectories updated: " & subs_updated
    progress.f3_button_1.Text = "Close"

End Sub


''' <summary>
''' Depth-first walk that loads each node's children and adds their count. Example: a root with two
''' subfolders, one of which has three, gives 5. DoEvents lets the Stop button be handled. A cancel
''' returns True, not False, so the caller tells it apart through recurse_status; False means a read
''' failed and stops every level.
''' </summary>
Private Function RecurseNodesCount(ByVal currentnode As DirNode, ByRef foldercount As Integer) As Boolean
    Dim i As Integer
    Application.DoEvents()

    If recurse_status = RecurseStatus.CancelPressed Then Return True

    If Not CreateNodeLists(currentnode) Then Return False
    currentnode.NodeData.AddRange(node_list)
    currentnode.SubNodesAdded = True

    foldercount += node_list.Count

    For i = 0 To currentnode.NodeData.Count - 1
        If Not RecurseNodesCount(currentnode.NodeData(i), foldercount) Then Return False
    Next

    Return True
End Function

''' <summary>
''' For each normal directory in the given queue item, reads its entries and sorts them with the
''' recurse options. It then builds a DirList, replaces the matching queue item (updated) or appends
''' it (added), and recurses into it. textbox_1 gets the directory name pushed before and popped
''' after, so it shows the current path during the walk. A cancel returns True and keeps what was
''' added so far.
''' </summary>
Private Function RecurseDirectoriesAdd(ByVal TodoListItemIndex As Integer) As Boolean
    Dim i As Integer
    Dim diren As DirEntry

    For i = 0 To todo_list(TodoListItemIndex).DirData.Count - 1
        diren = todo_list(TodoListItemIndex).DirData(i)

        'we only need to traverse into normal directories.
        'any other we simply ignore, as files
        'do not have entries associated with themselves

        If diren.IsNormalDirectory Then

            If Not CreateDirLists(diren.FirstCluster) Then Return False

            textbox_1.Text = AddToPathString(textbox_1.Text, diren.EntryName)

            textbox_1.Refresh()
            progress.f3_info_label.Refresh()
            progress.f3_pbar_1.Refresh()
            Application.DoEvents()

            'do sorting, filtering
            DoSortingWithExtraOptions(sort_schema_recurse)

            'check if item is already in list
            Dim new_dl As DirList

            new_dl = New DirList
            CreateDirListEntryForRecurse(new_dl)

            found = todo_list.FindIndex(AddressOf DirPredicate)

            If found <> -1 Then

                ' Removing and inserting at the same index keeps the queue length and every other
                ' item's index unchanged.
                todo_list.RemoveAt(found)
                todo_list.Insert(found, new_dl)
                subs_updated += 1

                If Not RecurseDirectoriesAdd(found) Then Return False

            Else

                todo_list.Add(new_dl)
                subs_added += 1

                If Not RecurseDirectoriesAdd(todo_list.Count - 1) Then Return False

            End If


            IncreaseProgressBarAndShowPercentage()
            textbox_1.Text = RemoveFromPathString(textbox_1.Text)
        End If

        If recurse_status = RecurseStatus.CancelPressed Then Return True
    Next


    Return True
End Function

''' <summary>
''' VB "/" divides as floating point. Example: Value 3 of Maximum 8 is 37.5, which CInt rounds to
''' even, giving "38%".
''' </summary>
Private Sub IncreaseProgressBarAndShowPercentage()
    Dim j As String
    progress.f3_pbar_1.PerformStep()
    j = CInt(progress.f3_pbar_1.Value / progress.f3_pbar_1.Maximum * 100).ToString & "%"
    progress.f3_info_label.Text = "Adding Subdirectories ... " & j
End Sub


#End Region


#Region "Remove Subdirs"


''' <summary>
''' Removes every queued directory whose path without volume, plus a trailing "\", starts with the
''' prefix built from textbox_1. Appending "\" lets a prefix ending in a backslash match the
''' directory itself as well as those below it. StartsWith here is case-sensitive.
''' </summary>
Private Sub mm_removesubdirs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_removesubdirs.Click
    Dim str_1 As String
    Dim index_start, index_end As Integer

    str_1 = AddToPathString(textbox_1.Text, "")

    index_start = todo_list.FindIndex(Function(p) (p.DirPathNoVolume & "\").StartsWith(str_1))

    If index_start = -1 Then
        MessageBox.Show("No matching subdirectories found", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Exit Sub
    End If

    index_end = todo_list.FindLastIndex(Function(p) (p.DirPathNoVolume & "\").StartsWith(str_1))
    todo_list.RemoveAll(Function(p) (p.DirPathNoVolume & "\").StartsWith(str_1))

    SetQueueStatusAndCheckBoxesAndCounts()
    SetGridViewColumnWidth()

    ' The number shown is the distance between the first and last matching positions plus one.
    ' Example: matches at 4 and 6 give 3.
    MessageBox.Show("Subdirectories removed: " & " " & index_end + 1 - index_start, "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
    gridview_1.Focus()
End Sub


#End Region


#Region "Empty Queue"


''' <summary>
''' The count is taken before Clear so the message can report it.
''' </summary>
Private Sub mm_emptyqueue_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_emptyqueue.Click
    Dim int_1 As Integer

    int_1 = todo_list.Count

    If int_1 <= 0 Then
        MessageBox.Show("Nothing to remove", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        Exit Sub
    End If

    todo_list.Clear()

    MessageBox.Show(int_1 & " directory entries removed", "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)

    ' found holds the index from the most recent DirPredicate lookup in this form. When that
    ' lookup had matched, the grid header is set to Disabled and entry_list is re-sorted with the
    ' normal sort_schema.
    If found <> -1 Then
        AddToGridViewHeaderText(ViewType.Disabled)
        EntryListSortWithDotDirCheck(sort_schema)
    End If

    RestoreDirSettings()

    gridview_1.Focus()

End Sub


#End Region


#Region "Begin debug"


''' <summary>
''' log_timer acts as the log-session flag that Debug_ReadQueue and EndDebug_Main check, so a second
''' start is ignored. The session header contains a separator, start time, OS name and version with
''' bitness, and the executing assembly's version.
''' </summary>
Private Sub mm_begindebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_begindebug.Click
    Dim bitness As String
    Dim osstring, versionstring As String
    Dim mdash As String

    If log_timer.Enabled Then Exit Sub

    mm_begindebug.Enabled = False
    mm_enddebug.Enabled = True
    log_timer.Enabled = True
    log_label.Visible = True

    mdash = "----------------------------"

    ' If the first write fails, the remaining header lines are skipped.
    If Not Me.WriteToLog(mdash & mdash & vbCrLf & mdash & mdash & vbCrLf) Then Exit Sub
    WriteToLog("Log Start: " & GetTimeString())

    bitness = "32"
    If Is_64bit_OS() Then bitness = "64"

    osstring = "Using: " & My.Computer.Info.OSFullName & vbCrLf & _
                "       Version " & My.Computer.Info.OSVersion & " (" & bitness & "bit)" & vbCrLf

    WriteToLog(osstring)

    versionstring = Reflection.Assembly.GetExecutingAssembly.GetName.Version.ToString()

    WriteToLog("FAT Reader Version: " & versionstring & vbCrLf)


End Sub


Private Sub mm_enddebug_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_enddebug.Click
    EndDebug_Main()
End Sub


''' <summary>
''' Does nothing when no session is running. Otherwise it swaps the begin and end items' enabled
''' states, stops the session flag, hides the label and writes the end time.
''' </summary>
Private Sub EndDebug_Main()
    If Not log_timer.Enabled Then Exit Sub

    mm_begindebug.Enabled = True
    mm_enddebug.Enabled = False
    log_timer.Enabled = False
    log_label.Visible = False
    WriteToLog("Log End: " & GetTimeString)
End Sub


#End Region


#Region "LOG MY THINGS"


''' <summary>
''' Flips the check mark for drive-info logging.
''' </summary>
Private Sub mm_logdriveinfo_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles mm_logdriveinfo.Click
    If mm_logdriveinfo.Checked Then mm_logdriveinfo.Checked = False Else mm_logdriveinfo.Checked = True
End Sub


#End Region


#End Region


#End Region


End Class
