Partial Public Class form_main
    Inherits System.Windows.Forms.Form

    Private Function CreateDirLists(ByVal starting_cluster As UInteger) As Boolean
        'PROGRAM NOTE:  RESET THE DIRECTORY VIEW AND FLAGS PRIOR TO THIS
        'reset the current cluster/sector in cluster from dir_first_cluster
        current_cluster = starting_cluster
        ' Reading always starts at the first sector of starting_cluster. dir_first_cluster is kept
        ' so the folder can later be queued and written back to the same place.
        current_sector_in_cluster = 0
        'Root Directory does not have cluster #, so it should never go in here (if done correctly).
        'But if this is a sub-directory, use it.
        dir_first_cluster = starting_cluster

        'go to the beginning of the dir
        If SetPointerToCurrentSector() = False Then Return False

        'first read of directory
        If ReadSector(data_buffer) = False Then Return False
        If mm_logsectorsread.Checked = True Then Debug("Data read:" & vbNewLine & GetSectorDataOutput(data_buffer))

        'don't need the old one for this function, so kill datasource to restore after bindings are finished.
        bs.DataSource = Nothing
        ' The grid stays unbound until RestoreDirSettings binds entry_list again.
        Adjust_Grid_Height()

        'in case this is a recursive call, clear out from any previous entries.
        Dim tmp_entry_list As New List(Of DirEntry)
        ' Results go into local lists and replace entry_list and del_list only after the whole
        ' folder is read. A failed read leaves the previous lists in place.
        Dim tmp_del_list As New List(Of Byte())
        Dim tmp_direntry As New DirEntry
        '0 = no deleted entries, 1 = deleted entries not mixed, 2 = deleted entries mixed
        Dim tmp_del_mixed As Integer = DelIndicator.None

        Dim entry_index As Integer = 0
        Dim ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        Dim ti As System.Globalization.TextInfo = ci.TextInfo
        ' The OEM code page comes from the current culture, so decoded short names depend on the
        ' machine's regional settings.
        Dim oem_encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(ti.OEMCodePage)
        Dim uni_encoding As System.Text.Encoding = System.Text.Encoding.Unicode

        ' The loop stops at a first byte of 0, when the cluster chain ends, or on a read error.
        ' Each pass handles one 32-byte entry at offset entry_index * 32.
        Do
            'check for EOD. We should find an end marker, as the whole routine is set up to stop at the end of the disk's last allowed cluster
            If data_buffer(entry_index * 32) = 0 Then Exit Do

            'Is this a terminated entry? If so, put in the bin and continue
            If data_buffer(entry_index * 32) = 229 Then
                'To avoid errors from SanDisk software, we don't change the 0x2e or 0xe5 bytes only in the .TerminateDelFile() routine which changes the byte before writing to disk.
                tmp_del_list.Add(ArrayPart(data_buffer, entry_index * 32, 32))
                ' Deleted entries are tested before the long-name check, so deleted long-name
                ' parts also go to the deleted list and never join a name. The flag moves from 0
                ' to 1 at the first deleted entry.
                If tmp_del_mixed = DelIndicator.None Then tmp_del_mixed = DelIndicator.NotMixed

            'are we on an LFN? If so, process. Otherwise, go to a normal process of a nonLFN or dot/root dir
            'Process for LFN is:  put the filename parts in the list, adjust flags, and (after checking for end of sector etc below), go back through the loop.
            ElseIf data_buffer(entry_index * 32 + 11) = 15 And BitConverter.ToUInt16(data_buffer, entry_index * 32 + 26 + 0) = 0 Then
                'For the LFN array, each element is a part of the file name (that is, each new element is in the first 26 bytes of the entry
                tmp_direntry.EntryData.Add(ArrayPart(data_buffer, entry_index * 32, 32))
            Else

                'process nonLFNs differently, so if we get here, then we have a nonLFN. Fill the LFN array with the index for the dir listing order.
                'this includes those other files in the folder.
                tmp_direntry.EntryData.Add(ArrayPart(data_buffer, entry_index * 32, 32))

                ' The flag only becomes 2 when a live entry follows a deleted one. If all deleted
                ' entries sit after the last live entry, it stays at 1.
                If tmp_del_mixed = DelIndicator.NotMixed Then tmp_del_mixed = DelIndicator.Mixed


                'this is actually an issue for deleted files
                'Need to move 5 back to 229 if it existed, for purposes of comparing shortnames
                If data_buffer(entry_index * 32) = 5 Then
                    ' The raw 32 bytes were already copied above, so the stored entry keeps 0x05
                    ' and only the decoded short name sees 0xE5.
                    data_buffer(entry_index * 32) = 229
                End If

                ' Name and extension are space-padded to 8 and 3 bytes, so trimming turns "README
                ' " and "TXT" into "README.TXT".
                Dim tmp_name As String = RTrim(oem_encoding.GetString(ArrayPart(data_buffer, entry_index * 32 + 0, 8)))
                Dim tmp_ext As String = RTrim(oem_encoding.GetString(ArrayPart(data_buffer, entry_index * 32 + 8, 3)))
                Dim tmp_shortname As String = tmp_name
                'add the extension with a .
                If tmp_ext <> "" Then
                    ' Attribute bit 0x08 marks the volume label, whose 11 bytes form one name with
                    ' no dot, e.g. "NEW VOLU" and "ME" become "NEW VOLUME".
                    If (data_buffer(entry_index * 32 + 11) And &H8) = 0 Then
                        tmp_shortname = tmp_shortname & "." & tmp_ext
                    Else
                        tmp_shortname = tmp_shortname & tmp_ext
                    End If
                End If

                tmp_direntry.ShortName = tmp_shortname

                Dim tmp_lfname As String = ""
                'If this is a LFN, then we need to get the file name from the LFN array, NOT the shortname
                'We only have the sortname in the nonLFN array because the others didn't have the more than 8.3 info.
                If tmp_direntry.EntryData.Count > 1 Then
                    ' Long-name parts are stored last part first, so each one is prepended. Each
                    ' part gives 13 UTF-16 characters from bytes 1-10, 14-25 and 28-31. The last
                    ' element is the short entry and is excluded. Parts are not matched by
                    ' checksum or sequence number: all parts since the previous short entry are
                    ' joined.
                    For i As Integer = 0 To tmp_direntry.EntryData.Count - 2
                        'have to do UTF16 translation in pieces, because the name parts are split across the entry.
                        tmp_lfname = uni_encoding.GetString(ArrayPart(tmp_direntry.EntryData(i), 1, 10)) & uni_encoding.GetString(ArrayPart(tmp_direntry.EntryData(i), 14, 12)) & uni_encoding.GetString(ArrayPart(tmp_direntry.EntryData(i), 28, 4)) & tmp_lfname
                    Next
                    'If (byte array to) string may have gotten stuff after a premature null terminator (happens in some LFNs), then chop off the remainder after and including
                    'from the first null. This is partially due to improper "completion" of data which should be ignored after the first null.
                    'This applies to Partition size 2GB and smaller, but maybe not to 4GB partitions. Second to last entry does not have the (incorrect) post-null data. Others may or may not.
                    If InStr(tmp_lfname, vbNullChar, CompareMethod.Binary) > 0 Then
                        ' InStr is 1-based, so a null at position 4 keeps the first 3 characters.
                        tmp_lfname = tmp_lfname.Substring(0, InStr(tmp_lfname, vbNullChar, CompareMethod.Binary) - 1)
                    End If

                End If
                tmp_direntry.LongName = tmp_lfname

                'now put all the switches
                tmp_direntry.EntryIndex = tmp_entry_list.Count

                ' EntryIndex is the position among live entries only, and deleted entries do not
                ' advance it.
                tmp_entry_list.Add(tmp_direntry)
                'create a new LFN and reset the index count. Actual entry location in sector is NOT kept
                tmp_direntry = New DirEntry           'RESETTING THE ARRAY LIST
            End If

            ' With 512-byte sectors, the sector is finished after entry 15.
            entry_index += 1

            'END OF SECTOR CHECK
            If entry_index * 32 >= bytes_per_sector Then
                'Get the next sector, cluster, or exit the routine
                Select Case SetNextSectorOrCluster()
                    ' Any other return value means another sector of this folder follows.
                    Case 1
                        'end of dir
                        Exit Do
                    Case 3
                        'error reading
                        Return False
                End Select

                'if we are still in the loop, then we need to get the next sector
                'We reset the pointer to the beginning of the sector. This also ensures that we re-read it and have the data_buffer back to the sector's data.
                If SetPointerToCurrentSector() = False Then Return False

                'read into the buffer
                If ReadSector(data_buffer) = False Then Return False
                If mm_logsectorsread.Checked = True Then Debug("Data read:" & vbNewLine & GetSectorDataOutput(data_buffer))

                'now we need to reset to 0 and start again with the sector we got.
                entry_index = 0
            End If

        Loop

        'At this point, dir entries are read in. We just need to put everything where it needs to be.
        'clear out the lists and add the new data
        entry_list.Clear()
        del_list.Clear()
        entry_list.AddRange(tmp_entry_list)
        del_list.AddRange(tmp_del_list)
        del_mixed = tmp_del_mixed
        ' The counts come from entry_list, so they must be recomputed after it is replaced.
        CountLFN()
        Return True

    End Function

    'recursive listings.
    Private Function CreateNodeLists(ByVal node As DirNode) As Boolean

        'reset the current cluster/sector in cluster. THIS MUST BE DONE PRIOR TO THIS
        current_cluster = node.FirstCluster
        current_sector_in_cluster = 0
        'Root Directory does not have cluster #, so it should never go in here (if done correctly).
        'But if this is a sub-directory, use it.
        dir_first_cluster = node.FirstCluster

        'go to the beginning of the dir
        If SetPointerToCurrentSector() = False Then Return False

        'first read of directory into data_buffer
        If ReadSector(data_buffer) = False Then Return False

        ' node_list is cleared before reading, so after a later read failure it holds only the
        ' directories found up to that point.
        node_list.Clear()
        Dim tmp_dirnode As New DirNode
        Dim temp_LFN_data As New List(Of Byte())
        Dim current_byte_offset As Integer = 0

        Dim ci As System.Globalization.CultureInfo = System.Globalization.CultureInfo.CurrentCulture
        Dim ti As System.Globalization.TextInfo = ci.TextInfo
        Dim oem_encoding As System.Text.Encoding = System.Text.Encoding.GetEncoding(ti.OEMCodePage)
        Dim uni_encoding = System.Text.Encoding.Unicode

        Do
            'check for EOD. We should find an end marker, as the whole routine is set up to stop at the end of the disk's last allowed cluster
            If data_buffer(current_byte_offset) = 0 Then Exit Do

            'Is this a terminated entry? If so, skip it. Should be an LFN too, but no checks are done.
            If data_buffer(current_byte_offset) = 229 Then

            ElseIf data_buffer(current_byte_offset + 11) = 15 And BitConverter.ToUInt16(data_buffer, current_byte_offset + 26 + 0) = 0 Then
                'For the LFN array, each element is a part of the file name (that is, each new element is in the first 26 bytes of the entry
                temp_LFN_data.Add(ArrayPart(data_buffer, current_byte_offset, 32))
            Else

                'process nonLFNs differently, so if we get here, then we have a nonLFN. Have to get the attribute first.
                temp_LFN_data.Add(ArrayPart(data_buffer, current_byte_offset, 32))
                Dim tmp_attrib As Byte = temp_LFN_data(temp_LFN_data.Count - 1)(11)

                ' Byte And Integer gives a nonzero value when the bit is set, which is read as
                ' True. Only entries with the directory bit 0x10 become nodes, but every short
                ' entry still resets the collected parts below.
                If tmp_attrib And &H10 Then

                    'Need to move 5 back to 229 if it existed, for purposes of comparing shortnames.
                    If data_buffer(current_byte_offset) = 5 Then data_buffer(current_byte_offset) = 229
                    Dim tmp_name As String = RTrim(oem_encoding.GetString(ArrayPart(data_buffer, current_byte_offset + 0, 8)))
                    Dim tmp_ext As String = RTrim(oem_encoding.GetString(ArrayPart(data_buffer, current_byte_offset + 8, 3)))
                    Dim tmp_shortname As String = tmp_name
                    'add the extension with a . (avoids a trailing . if no ext is present)
                    If tmp_ext <> "" Then
                        ' Only directories reach this point, so unlike the file listing there is
                        ' no volume-label case.
                        tmp_shortname = tmp_shortname & "." & tmp_ext
                    End If

                    'don't do the dots
                    If tmp_shortname <> "." And tmp_shortname <> ".." Then

                        tmp_dirnode.ShortName = tmp_shortname

                        Dim tmp_lfname As String = ""
                        'If this is a LFN, then we need to get the file name from the LFN array, NOT the shortname
                        'We only have the sortname in the nonLFN array because the others didn't have the more than 8.3 info.
                        If temp_LFN_data.Count > 1 Then
                            For i As Integer = 0 To temp_LFN_data.Count - 2
                                'have to do UTF16 translation in pieces, because the name parts are split across the entry.
                                tmp_lfname = uni_encoding.GetString(ArrayPart(temp_LFN_data(i), 1, 10)) & uni_encoding.GetString(ArrayPart(temp_LFN_data(i), 14, 12)) & uni_encoding.GetString(ArrayPart(temp_LFN_data(i), 28, 4)) & tmp_lfname
                            Next
                            'If (byte array to) string may have gotten stuff after a premature null terminator (happens in some LFNs), then chop off the remainder after and including
                            'from the first null. This is partially due to improper "completion" of data which should be ignored after the first null.
                            'This applies to Partition size 2GB and smaller, but maybe not to 4GB partitions. Second to last entry does not have the (incorrect) post-null data. Others may or may not.
                            If InStr(tmp_lfname, vbNullChar, CompareMethod.Binary) > 0 Then
                                tmp_lfname = tmp_lfname.Substring(0, InStr(tmp_lfname, vbNullChar, CompareMethod.Binary) - 1)
                            End If

                        End If

                        tmp_dirnode.LongName = tmp_lfname

                        'build the UInt32 first cluster from the low word (26-27) and, on FAT32, the high word (20-21)
                        Dim cluster_bytes(3) As Byte
                        ' The first cluster is little-endian: bytes 26-27 give the low word and,
                        ' on FAT32 only, bytes 20-21 give the high word. For example, 0x34 0x12
                        ' and 0x01 0x00 give 0x00011234 = 70196. On other FAT versions the high
                        ' bytes are ignored.
                        cluster_bytes(0) = temp_LFN_data(temp_LFN_data.Count - 1)(26)
                        cluster_bytes(1) = temp_LFN_data(temp_LFN_data.Count - 1)(27)
                        If Fat_Version = 32 Then
                            cluster_bytes(2) = temp_LFN_data(temp_LFN_data.Count - 1)(20)
                            cluster_bytes(3) = temp_LFN_data(temp_LFN_data.Count - 1)(21)
                        Else
                            cluster_bytes(2) = 0
                            cluster_bytes(3) = 0
                        End If

                        tmp_dirnode.FirstCluster = BitConverter.ToUInt32(cluster_bytes, 0)

                        node_list.Add(tmp_dirnode)
                    End If

                End If

                'reset to create a new DirNode
                tmp_dirnode = New DirNode

                'create a new LFN and reset the index count. Need to clear the buffer for the DirNode.
                temp_LFN_data.Clear()

            End If

            current_byte_offset += 32


            'END OF SECTOR CHECK
            If current_byte_offset >= bytes_per_sector Then
                'Get the next sector, cluster, or exit the routine
                Select Case SetNextSectorOrCluster()
                    Case 1
                        'end of dir
                        Exit Do
                    Case 3
                        'error reading
                        Return False
                End Select

                'if we are still in the loop, then we need to get the next sector
                'We reset the pointer to the beginning of the sector. This also ensures that we re-read it and have the data_buffer back to the sector's data.
                If SetPointerToCurrentSector() = False Then Return False

                'read into the buffer
                If ReadSector(data_buffer) = False Then Return False

                'now we need to reset to 0 and start again with the sector we got.
                current_byte_offset = 0
            End If

        Loop

        Return True

    End Function

    'This routine restores the future display data from a queue entry. (used to restore to an old entry for display/change)
    Private Sub RestoreDirData(ByRef stored_entry As DirList, ByRef stored_del_mixed As Integer)
        'path and cluster defines the directory info for writing back to disk.
        textbox_1.Text = stored_entry.DirPath
        ' dir_first_cluster decides where a later queue entry is written, so it is restored along
        ' with the lists.
        dir_first_cluster = stored_entry.DirCluster
        entry_list.Clear()
        entry_list.AddRange(stored_entry.DirData)
        del_list.Clear()
        del_list.AddRange(stored_entry.DelData)
        del_mixed = stored_del_mixed
        CountLFN()
    End Sub

    'parallels the above. 
    Private Sub RestoreDirSettings()
        'put back the datasource.
        bs.DataSource = entry_list
        ' Resetting the bindings makes the grid pick up a list that was replaced while it was
        ' unbound.
        bs.ResetBindings(True)
        gridview_1.DataSource = bs

        'set the height to match the list size
        Adjust_Grid_Height()

        'add in the sortview
        AddToGridViewHeaderText(sort_schema)

        'set the check boxes back to their stored defaults and do other visual settings.
        SetQueueStatusAndCheckBoxesAndCounts()

        'correct the grid size
        SetGridViewColumnWidth()
    End Sub

    ''' <summary>
    ''' An entry with a long name counts as short when that name equals the short name ignoring case
    ''' (e.g. "readme.txt" and "README.TXT"), and as long otherwise. Entries without a long name
    ''' count toward neither.
    ''' </summary>
    Private Sub CountLFN()
        'recount the counts
        short_lfn_count = 0
        long_lfn_count = 0
        For i As Integer = 0 To entry_list.Count - 1
            If entry_list(i).LongName <> "" Then
                If String.Compare(entry_list(i).ShortName, entry_list(i).LongName, True) = 0 Then short_lfn_count += 1 Else long_lfn_count += 1
            End If
        Next
    End Sub

    Private Sub SetQueueStatusAndCheckBoxesAndCounts()
        Dim del_extra_text As String

        'old colors, adjust text
        ResetLabelText()

        'this sets the queue color, info, and buttons, then checks the queue for the directory to see if it has been added.
        'At the same time, it sets the checkboxes for the dir. For a new dir, it uses the defaults.

        found = todo_list.FindIndex(AddressOf DirPredicate)
        If found <> -1 Then
            'stored / up-to-date
            SetQueueStatus(2)
            'we need to restore the entry data in order to check for changes.
            entry_list.Clear()
            ' From here on, entry_list holds the queued entries rather than the ones just read
            ' from disk.
            entry_list.AddRange(todo_list(found).DirData)
            cbox_deleted_remove.Checked = todo_list(found).DelRemove
            cbox_lfn_remove_short.Checked = todo_list(found).LFNShortRemove
            cbox_lfn_remove_long.Checked = todo_list(found).LFNLongRemove

        Else
            'not stored
            SetQueueStatus(0)
            If mm_simplemode.Checked = True Then
                cbox_deleted_remove.Checked = False
                cbox_lfn_remove_short.Checked = False
                cbox_lfn_remove_long.Checked = False
            Else
                cbox_deleted_remove.Checked = deleted_remove_default
                cbox_lfn_remove_short.Checked = lfn_remove_short_default
                cbox_lfn_remove_long.Checked = lfn_remove_long_default
            End If
        End If

        ' 0 means there are no deleted entries, so both options are off and locked. 1 means the
        ' deleted entries already follow every live entry, so moving them to the end changes
        ' nothing and only removal is offered. Otherwise exactly one of remove or move-to-end is
        ' checked.
        Select Case del_mixed
            Case DelIndicator.None
                cbox_deleted_remove.Checked = False
                cbox_deleted_toend.Checked = False
                cbox_deleted_remove.Enabled = False
                cbox_deleted_toend.Enabled = False
                del_extra_text = ""
            Case DelIndicator.NotMixed
                cbox_deleted_toend.Checked = False
                cbox_deleted_remove.Enabled = True
                cbox_deleted_toend.Enabled = False
                del_extra_text = " / not mixed"
            Case Else
                If cbox_deleted_remove.Checked = True Then
                    cbox_deleted_toend.Checked = False
                Else
                    cbox_deleted_toend.Checked = True
                End If
                cbox_deleted_remove.Enabled = True
                cbox_deleted_toend.Enabled = True
                del_extra_text = " / mixed"
        End Select

        ' The count is appended to the current caption, so ResetLabelText must have restored the
        ' base text first.
        label_del_count.Text = label_del_count.Text & " " & del_list.Count & del_extra_text

        'adjust count labels and LFN box
        CountLFN()
        label_short_lfn_count.Text = label_short_lfn_count.Text & " " & short_lfn_count
        label_long_lfn_count.Text = label_long_lfn_count.Text & " " & long_lfn_count

        ' On a single-line If, the colon keeps both statements in the Then part.
        If short_lfn_count = 0 Then cbox_lfn_remove_short.Checked = False : cbox_lfn_remove_short.Enabled = False Else cbox_lfn_remove_short.Enabled = True
        If long_lfn_count = 0 Then cbox_lfn_remove_long.Checked = False : cbox_lfn_remove_long.Enabled = False Else cbox_lfn_remove_long.Enabled = True

    End Sub

    ''' <summary>
    ''' 0 = not stored, 1 = stored and changed, 2 = stored and up to date. Other values only update
    ''' the write button. Dark gray in state 0 means no drive is open.
    ''' </summary>
    Private Sub SetQueueStatus(ByVal status As Integer)

        Dim str_add_to_queue As String = "Add To Queue"
        Dim str_remove_from_queue As String = "Remove From Queue"
        Dim str_update_queue As String = "Update Queue"
        Select Case status
            Case 0
                'not stored
                If devicehandle = INVALID_HANDLE_VALUE Then
                    label_status_color.BackColor = Color.DarkGray
                Else
                    label_status_color.BackColor = Color.Red
                End If
                label_status_color.ForeColor = Color.White
                label_status_color.Text = "Not Stored"
                button_addtoqueue.Text = str_add_to_queue
                ' There is nothing to queue for a folder with no live or deleted entries.
                If entry_list.Count + del_list.Count > 0 Then button_addtoqueue.Enabled = True Else button_addtoqueue.Enabled = False
                button_removefromqueue.Text = str_remove_from_queue
                button_removefromqueue.Enabled = False
            Case 1
                'stored / changed
                label_status_color.BackColor = Color.Yellow
                label_status_color.ForeColor = Color.Olive
                label_status_color.Text = "Stored / Changed"
                button_addtoqueue.Text = str_update_queue
                button_addtoqueue.Enabled = True
                button_removefromqueue.Text = str_remove_from_queue
                button_removefromqueue.Enabled = True
            Case 2
                'stored / up-to-date
                label_status_color.BackColor = Color.Lime
                label_status_color.ForeColor = Color.Black
                label_status_color.Text = "Stored / Up-To-Date"
                button_addtoqueue.Text = str_add_to_queue
                button_addtoqueue.Enabled = False
                button_removefromqueue.Text = str_remove_from_queue
                button_removefromqueue.Enabled = True
        End Select

        If todo_list.Count > 0 Then button_writetodrive.Enabled = True Else button_writetodrive.Enabled = False

    End Sub

    'In order to get desired width, we add back in the widths of the columns that are not under the control of the proportionality stuff (such as Macro or extended name)
    Private Sub SetGridViewColumnWidth()

        'force it to recalculate its width so the below code will work
        gridview_1.Update()
        Dim desired_width As Integer = Get_Grid_Width_To_Use()

        'use % to set this, so we just get the final width and size the other two
        'let's scale up the different low and high size numbers to match.
        'set the column scaling and grid width scaling
        grid_one_percent = desired_width / 100D
        ' The flag keeps the column-width handler from reacting to these assignments. With a
        ' desired width of 800, one percent is 8, so a 40 percent column gets 320 pixels.
        ColumnWidthChanged_Suspend = True
        gridview_1.Columns(0).Width = CInt(cell_width_name_percent * grid_one_percent)
        gridview_1.Columns(1).Width = CInt(cell_width_type_percent * grid_one_percent)

        'unsuspend the code that reacts to the column change
        ColumnWidthChanged_Suspend = False

        'we need to de-select that blue highlighting
        'need to make sure this isn't a directory with no entries that causes this to fail
        If entry_list.Count <> 0 Then gridview_1.Rows(0).Selected = False

    End Sub

    ''' <summary>
    ''' The caller must pass a DirList whose DirData and DelData lists already exist. Entries are
    ''' appended to them and do not replace earlier content.
    ''' </summary>
    Private Sub CreateDirListEntry(ByRef tmp_todo_entry As DirList)

        'This is used to create the entry to be put into the todo stack/List

        'create entry and fill it
        tmp_todo_entry.DirPath = textbox_1.Text
        tmp_todo_entry.DirCluster = dir_first_cluster

        tmp_todo_entry.DirData.AddRange(entry_list)
        tmp_todo_entry.DelData.AddRange(del_list)
        tmp_todo_entry.DelRemove = cbox_deleted_remove.Checked
        tmp_todo_entry.LFNShortRemove = cbox_lfn_remove_short.Checked
        tmp_todo_entry.LFNLongRemove = cbox_lfn_remove_long.Checked


    End Sub

    Private Sub CreateDirListEntryForRecurse(ByRef tmp_todo_entry As DirList)

        'This is used to create the entry to be put into the todo stack/List

        'create entry and fill it
        tmp_todo_entry.DirPath = textbox_1.Text
        tmp_todo_entry.DirCluster = dir_first_cluster

        tmp_todo_entry.DirData.AddRange(entry_list)
        tmp_todo_entry.DelData.AddRange(del_list)

        'limit what options can be checked based on failibility
        'don't bother with removing deleted entries OR moving them to the end if they aren't there or aren't mixed
        If del_mixed <> DelIndicator.None Then
            ' Each option is stored only when the folder has something it applies to, matching how
            ' the check boxes are locked for a displayed folder.
            tmp_todo_entry.DelRemove = deleted_remove_recurse
        Else
            tmp_todo_entry.DelRemove = False
        End If

        If short_lfn_count > 0 Then
            tmp_todo_entry.LFNShortRemove = lfn_remove_short_recurse
        Else
            tmp_todo_entry.LFNShortRemove = False
        End If

        If long_lfn_count > 0 Then
            tmp_todo_entry.LFNLongRemove = lfn_remove_long_recurse
        Else
            tmp_todo_entry.LFNLongRemove = False
        End If

    End Sub
    ''' <summary>
    ''' This differs from CreateDirListEntry by taking the path from currentpath, the entries from
    ''' entry_list_new and the options from the loaded settings.
    ''' </summary>
    Private Sub CreateDirListEntryForLoadedList(ByRef tmp_todo_entry As DirList)

        'This is used to create the entry to be put into the todo stack/List

        'create entry and fill it
        tmp_todo_entry.DirPath = currentpath
        tmp_todo_entry.DirCluster = dir_first_cluster

        tmp_todo_entry.DirData.AddRange(entry_list_new)
        tmp_todo_entry.DelData.AddRange(del_list)
        tmp_todo_entry.DelRemove = deleted_remove_loaded
        tmp_todo_entry.LFNShortRemove = lfn_remove_short_loaded
        tmp_todo_entry.LFNLongRemove = lfn_remove_long_loaded


    End Sub

    Private Sub EntryListSortWithDotDirCheck(ByVal sort_type As Integer)
        'remove the dot aspect
        If dir_first_cluster <> 0 Then
            'keep the dot entries out of the sort and put them back at the top afterwards
            Dim temp_dot_direntry As DirEntry = entry_list(0)
            Dim temp_dotdot_direntry As DirEntry = entry_list(1)

            entry_list.RemoveRange(0, 2)
            EntryListSort(entry_list, sort_type)
            entry_list.Insert(0, temp_dot_direntry)
            entry_list.Insert(1, temp_dotdot_direntry)
        Else
            EntryListSort(entry_list, sort_type)
        End If

    End Sub

    Private Sub EntryListSort(ByRef list_to_sort As List(Of DirEntry), ByVal sort_type As Integer)
        ' Descending is the ascending order reversed. Any other sort_type leaves the list
        ' unchanged.
        Select Case sort_type
            Case SortIndicator.Ascending
                'ascending
                list_to_sort.Sort()
            Case SortIndicator.Descending
                'descending
                list_to_sort.Sort()
                list_to_sort.Reverse()
            Case SortIndicator.None
                'original index order
                list_to_sort.Sort(DirEntry.IndexComparison)
        End Select

    End Sub

    ''' <summary>
    ''' Returns 0 on success or one of the codes listed below. count is added to and never reset: it
    ''' gains one per finished folder, so after a failure it tells how many queued folders were
    ''' completed.
    ''' </summary>
    Private Function ProcessDirectoryWrite(ByRef count As Integer) As Integer

        If CheckMedia() = False Then Return 1

        'return values:  0=fine, 1=no media, 2=write start failure, 3=write partial failure, 4=write full error, 5=write partial error

        For i As Integer = 0 To todo_list.Count - 1

            'reset the current cluster and current_sector based on what is saved in the dir entry
            'from CreateMainDir
            'at some point, while in the loop later, we should use the routine to get to the next cluster instead of calculating like this.
            current_cluster = todo_list(i).DirCluster
            ' Every queued folder is rewritten from the first sector of its first cluster.
            current_sector_in_cluster = 0

            'go to that dir
            If SetPointerToCurrentSector() = False Then Return 2
            Dim output_buffer As New List(Of Byte())
            output_buffer.Clear()
            Dim num_entries_to_output As Integer = 0

            'Create LFN and OEM and null strings
            'need a way to account for LFN vs OEM entrylist or 0.
            If todo_list(i).DirData.Count > 0 Then
                For j As Integer = 0 To todo_list(i).DirData.Count - 1

                    'Basically, what aren't we writing?
                    'If this ain't a Long file name and we are removing long file names.
                    'Or if this is a short name (and not the deleted file) and we are removing these as well
                    If todo_list(i).DirData(j).LFNType = 0 Or
                            (todo_list(i).DirData(j).LFNType = 1 AndAlso todo_list(i).LFNShortRemove = True) Or
                            (todo_list(i).DirData(j).LFNType = 2 AndAlso todo_list(i).LFNLongRemove = True) Then

                        ' Only the last 32-byte block, the short entry, is written here. The array
                        ' is the same object the queued entry holds, so the byte 12 change below
                        ' also stays in the queue.
                        output_buffer.Add(todo_list(i).DirData(j).EntryData(todo_list(i).DirData(j).EntryData.Count - 1))
                        'check for label_ntres; what to do and process
                        If label_ntres.Visible = True Then
                            ' Entries with attribute bit 0x08 (volume label) are left alone. Tag 1
                            ' clears bits 0x08 and 0x10 of byte 12 and Tag 2 sets them, e.g. 0x18
                            ' And 0xE7 gives 0x00 and 0x00 Or 0x18 gives 0x18. Any other Tag keeps
                            ' byte 12 as read.
                            If (output_buffer(output_buffer.Count - 1)(11) And &H8) = 0 Then
                                If CInt(label_ntres.Tag) = 1 Then
                                    'lower case short filename (8 chars only), byte 0 = &H18 = &B00011000. byte 12 = byte12 & &HE7 = 11100111 (DEc 231). Clear both bits. 
                                    output_buffer(output_buffer.Count - 1)(12) = output_buffer(output_buffer.Count - 1)(12) And &HE7
                                ElseIf CInt(label_ntres.Tag) = 2 Then
                                    'lower case extension (3 characters only) set: byte 0 = &H18 = &B00011000. byte 12 = byte12 | &H18 = 11*000* (Dec 24). Clear both bits. 
                                    output_buffer(output_buffer.Count - 1)(12) = output_buffer(output_buffer.Count - 1)(12) Or &H18
                                End If
                            End If
                        End If
                    Else
                        output_buffer.AddRange(todo_list(i).DirData(j).EntryData)
                    End If
                    ' Every original slot is counted, including long-name parts and deleted
                    ' entries that are being dropped, so the write covers the folder's old extent
                    ' and the freed tail is zero-filled. For example, 40 slots take 40 * 32 = 1280
                    ' bytes, which rounds up to 3 sectors of 512.
                    num_entries_to_output += todo_list(i).DirData(j).EntryData.Count
                Next
            End If

            'add in the deleted stuff
            If todo_list(i).DelData.Count > 0 Then
                'if we are doing the move to/from or keep data_list
                If todo_list(i).DelRemove = False Then output_buffer.AddRange(todo_list(i).DelData)
                ' Deleted entries are counted whether kept or removed. Kept ones are always
                ' appended after every live entry, which is what places them at the end of the
                ' folder.
                num_entries_to_output += todo_list(i).DelData.Count
            End If

            'make sure we aren't leaving anything over after this.
            Dim num_sectors_to_write As Integer = CInt(Math.Ceiling(num_entries_to_output * 32 / bytes_per_sector))
            Dim num_sectors_written As Integer = 0

            Dim k As Integer = 0
            Do
                ' Clearing first means every slot after the last output entry is written as zeros,
                ' which marks the end of the folder.
                Array.Clear(data_buffer, 0, data_buffer.Length)
                ' This is the number of entries per sector, e.g. 512 / 32 = 16. k carries over
                ' between sectors, so output_buffer is walked once across the whole folder.
                For j As Integer = 0 To CInt(bytes_per_sector / 32) - 1
                    If k = output_buffer.Count Then Exit For
                    Buffer.BlockCopy(output_buffer(k), 0, data_buffer, j * 32, 32)
                    k += 1
                Next
                If mm_logsectorswrite.Checked = True Then Debug(vbNewLine & "Data to write:" & vbNewLine & GetSectorDataOutput(data_buffer))
                ' With writing switched off, every sector is still built and the cluster chain is
                ' still walked, and only the disk write is skipped.
                If mm_activatewrite.Checked = True Then
                    Dim write_result As Integer = WriteSector(data_buffer)
                    ' The failure codes separate a failure before any sector was written (2, 4)
                    ' from one after part of the folder is already on disk (3, 5).
                    If write_result = 0 Then
                        If num_sectors_written = 0 Then Return 2 Else Return 3
                    ElseIf write_result = -1 Then
                        If num_sectors_written = 0 Then Return 4 Else Return 5
                    End If
                Else
                    Debug(D_WriteSkipped_M)
                End If

                num_sectors_written += 1
                If num_sectors_written >= num_sectors_to_write Then Exit Do
                'get the next sector (moves to the next cluster after the last sector in a cluster; 1 if EOD, 3 if cluster read error)
                'This will also move the cluster chain on FAT12/16 root directories
                Select Case SetNextSectorOrCluster()
                    Case 1    'end of dir
                        Exit Do
                    Case 3    'error
                        If num_sectors_written = 0 Then Return 2 Else Return 3
                End Select
                SetPointerToCurrentSector()
            Loop

            'that's a completed dir (or the first part here and the 2nd part on the next pass)
            count += 1

        Next

        Return 0
    End Function
    Private Function AddToPathString(ByVal sourcepath As String, ByVal pathpart As String) As String
        ' This avoids a doubled separator: "C:\" + "DIR" gives "C:\DIR" and "C:\A" + "B" gives
        ' "C:\A\B". An empty sourcepath returns pathpart alone, since both sides are -1.
        If sourcepath.LastIndexOf("\") = sourcepath.Length - 1 Then
            Return sourcepath & pathpart
        Else
            Return sourcepath & "\" & pathpart
        End If
    End Function
    ''' <summary>
    ''' This drops the last path part: "C:\A\B" gives "C:\A", while "C:\A" and "C:\" both give
    ''' "C:\". sourcepath must contain a backslash, or Substring throws.
    ''' </summary>
    Private Function RemoveFromPathString(ByVal sourcepath As String) As String
        sourcepath = sourcepath.Substring(0, sourcepath.LastIndexOf("\"))
        If sourcepath.LastIndexOf("\") = -1 Then
            Return sourcepath & "\"
        Else
            Return sourcepath
        End If
    End Function

    ''' <summary>
    ''' found must index an existing queue entry. Only the entry count, the three options and each
    ''' entry's Index in order are compared; deleted entries and raw bytes are not.
    ''' </summary>
    Private Function DirListEntryMatch() As Boolean

        Dim num_current_entries As Integer = entry_list.Count
        Dim num_todo_entries As Integer = todo_list(found).DirData.Count
        If num_current_entries <> num_todo_entries Then Return False

        If todo_list(found).DelRemove <> cbox_deleted_remove.Checked Or
            todo_list(found).LFNShortRemove <> cbox_lfn_remove_short.Checked Or
            todo_list(found).LFNLongRemove <> cbox_lfn_remove_long.Checked Then
            Return False
        End If

        For i As Integer = 0 To num_current_entries - 1
            'we don't need to match the delete entries, those don't have an index.
            If entry_list(i).EntryIndex <> todo_list(found).DirData(i).EntryIndex Then Return False
        Next

        'if we got here, then we didn't find anything in the above 2 that didn't match
        Return True

    End Function
    ''' <summary>
    ''' Copies number_of_bytes bytes into a new array. The range must lie inside source_array.
    ''' </summary>
    Private Function ArrayPart(ByRef source_array As Byte(), ByVal start_of_data As Integer, ByVal number_of_bytes As Integer) As Byte()
        Dim output_array(number_of_bytes - 1) As Byte
        For i As Integer = 0 To number_of_bytes - 1
            output_array(i) = source_array(start_of_data + i)
        Next
        Return output_array

    End Function


    Private Sub form_main_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        'necessary for minimize button to show.
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.Sizable
        ' Writing starts off on every launch, so ProcessDirectoryWrite only logs until the menu
        ' item is checked.
        mm_activatewrite.Checked = False
        mm_begindebug.Enabled = True
        mm_enddebug.Enabled = False
        log_label.Visible = False
        log_timer.Enabled = False

        label_status_color.BorderStyle = BorderStyle.FixedSingle
        label_status_color.TextAlign = ContentAlignment.MiddleCenter
        'not stored
        SetQueueStatus(0)
        label_ntres.Visible = False
        SetButtons(True, False, False, False)

        'set the defaults both at startup and when a new device is loaded (entire restore done when a format is selected)
        SetCheckBoxDefaults()

        'this processes the command line, if the string is present.
        ProcessCommandLine()
        'set the info label to what mode we are in during load.
        SetLabelInfoTextAndShowBasedOnMode()

        'show or hide the admin tag.
        IsAdmin()


    End Sub

    Private Sub form_main_Shown(sender As Object, e As EventArgs) Handles MyBase.Shown
        'put here because placement is global and also scaling can mess with this based on res.

        'This sets the minimumsize of the form if the window is restored from maximized
        Me.MinimumSize = Me.Size

        'center the window in the middle of the screen before showing it.
        Dim screenSize As System.Drawing.Rectangle = Windows.Forms.Screen.PrimaryScreen.WorkingArea
        ' The form is centered on the primary screen's working area. For example, a width of 1920
        ' and a form of 800 put the left edge at 560.
        Me.Location = New System.Drawing.Point(CInt(screenSize.Left + (screenSize.Right - screenSize.Left - Me.Width) / 2), CInt(screenSize.Top + (screenSize.Bottom - screenSize.Top - Me.Height) / 2))

        'Do after formload and grid is populated so we DONT get weird text increasing in column 2 heading.
        'Create the column AND the ordering/header row.
        GridViewInit()

        'allows the size combox box grid hiding to happen on initial load
        RegisterEventHandler_SizeChanged()

        'show the form on the screen.
        Me.ShowInTaskbar = True

    End Sub

    Private Sub GridViewInit()

        grid_scaling = 1.0!

        Using g As Graphics = Me.CreateGraphics()
            ' Only 96, 120, 144 and 192 DPI are mapped; any other DPI keeps a scale of 1.0.
            Select Case g.DpiX
                Case 120.0!  '125%
                    grid_scaling = 1.25!
                Case 144.0!  '150%
                    grid_scaling = 1.5!
                Case 192.0!  '200% 
                    grid_scaling = 2.0!
                Case Else    '96DPI=100%
                    'do nothing, grid_scaling is equal to 1.0
            End Select
        End Using

        ' The result is converted to a whole number: 17 * 1.25 = 21.25 gives 21, and 17 * 1.5 =
        ' 25.5 rounds to even, giving 26.
        gridview_1.RowTemplate.Height = row_height * grid_scaling

        'can't add/delete rows like a spreadsheet
        gridview_1.AllowUserToAddRows = False
        gridview_1.AllowUserToDeleteRows = False
        gridview_1.AllowUserToResizeRows = False

        'make it look like a spreadsheet
        gridview_1.CellBorderStyle = DataGridViewCellBorderStyle.Single
        gridview_1.ColumnHeadersBorderStyle = DataGridViewHeaderBorderStyle.Raised
        gridview_1.ReadOnly = True
        gridview_1.ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable
        gridview_1.AllowDrop = False
        gridview_1.ShowCellToolTips = False
        gridview_1.RowHeadersVisible = False
        gridview_1.StandardTab = True
        gridview_1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        gridview_1.MultiSelect = False
        gridview_1.TabStop = False
        gridview_1.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
        gridview_1.DefaultCellStyle.WrapMode = DataGridViewTriState.False
        gridview_1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

    End Sub

    ''' <summary>
    ''' All four boxes end unchecked and locked until SetQueueStatusAndCheckBoxesAndCounts unlocks
    ''' them for a folder.
    ''' </summary>
    Private Sub SetCheckBoxDefaults()
        deleted_remove_default = False
        lfn_remove_short_default = False
        lfn_remove_long_default = False

        'enable so the check marks can be removed
        cbox_deleted_remove.Enabled = True
        cbox_deleted_toend.Enabled = True
        cbox_lfn_remove_short.Enabled = True
        cbox_lfn_remove_long.Enabled = True

        'remove checks
        cbox_deleted_remove.Checked = False
        cbox_deleted_toend.Checked = False
        cbox_lfn_remove_short.Checked = False
        cbox_lfn_remove_long.Checked = False

        'now disable
        cbox_deleted_remove.Enabled = False
        cbox_deleted_toend.Enabled = False
        cbox_lfn_remove_short.Enabled = False
        cbox_lfn_remove_long.Enabled = False

    End Sub

End Class
