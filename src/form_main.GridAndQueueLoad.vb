Imports System.IO
Imports System.Text
Imports System.Globalization

Partial Public Class form_main
    Inherits System.Windows.Forms.Form

#Region "Subclass form_main - Constants / Variables"
'Subclass form_main, Constants / Variables

    Public Const INVALID_SET_FILE_POINTER As UInteger = &HFFFFFFFFUI 'defined in winbase.h
    Public devicename As String
    Public todo_list As List(Of DirList)
    Public dir_first_cluster As UInt32 'dir pointed to by the entry in dirlist_todo
    Public entry_list As List(Of DirEntry)
    Public entry_list_new As List(Of DirEntry) '--> List to hold sorted entries in GetDirEntryList()
    Public found As Integer
    ''' <summary>
    ''' 0 = sequence, 1 = up, 2 = down. It is kept in step with the header marker by
    ''' AddToGridViewHeaderText.
    ''' </summary>
    Private sort_schema As Integer
    Public del_mixed As Integer
    Public load_queue_list_active As Boolean

    Public deleted_remove_default As Boolean
    Public lfn_remove_short_default As Boolean
    Public lfn_remove_long_default As Boolean
    Public deleted_remove_loaded As Boolean
    Public lfn_remove_short_loaded As Boolean
    Public lfn_remove_long_loaded As Boolean

    'You want bright fresh colors that stand out a lot to put a reminder on you
    'You want pastel / softer colors that give some highlight but blend in so much
    'that you hardly notice them
    Public dot_entry_color As Color
    Public entry_color As Color
    Public entry_color_hidden As Color
    Public file_color As Color
    Public file_color_hidden As Color
    Public dir_color As Color
    Public dir_color_hidden As Color
    Public vol_color As Color

    Public stop_request As Boolean

#End Region

    Private oldItem As Integer
    ''' <summary>
    ''' 0 = initial, 1 = row navigation, 2 = control mode. It is set only in the key handlers and
    ''' the timer.
    ''' </summary>
    Private enter_key_status As Integer 'init: 0
    Private enter_key_hold As Boolean 'init: False
    Private row_to_select_previous As Integer
    Private double_keypress As Boolean
    Private draw_focus As Boolean

#Region "Subclass form_main - gridview events"

    Private Sub gridview_1_KeyDown(sender As Object, e As KeyEventArgs) Handles gridview_1.KeyDown

        If gridview_1.DataSource Is Nothing Then Exit Sub

        ' Every key is suppressed, so the grid's own navigation never moves the selection
        ' alongside ChangeGridSelection.
        e.SuppressKeyPress = True

        Dim get_total_rows, row_top0_row, get_total_rows_displayed, row_topn_max, row_current_index, row_to_select, row_current_cellindex As Integer
        row_current_index = gridview_1.CurrentRow.Index 'last known good row in queue list

        'get_total_rows hold max number from "0", so we can use this directly for bottom and pgdn, we need -1 for up and pgup
        'and calculate it hard by subtracting 1 for down
        get_total_rows = gridview_1.Rows.Count

        'We can use these three both as target, as well as temp variables, since the top row in a windows
        'form always is the first one, the row_topn_min is always "0", and until we actually move down,
        'the Max row number displayed is also the last number to address in the target list, it CAN
        'grow if we scroll down later on and become the final row number we display
        get_total_rows_displayed = gridview_1.DisplayedRowCount(True)
        row_top0_row = gridview_1.FirstDisplayedScrollingRowIndex
        row_topn_max = row_top0_row + get_total_rows_displayed - 1

        'now we target the actual list entry using only the number that is the first displayed in the window
        'row_current_cellindex = the remote possibility that there has been a cell click somewhere else,
        'moving e.g. the mouse pointer to the top or bottom without doing an actual click,
        'and then using the keyboard up/down, makes it start scrolling from THAT last CELL point
        row_current_cellindex = gridview_1.CurrentCell.RowIndex

        ' Navigation keys do nothing until Enter has left mode 0.
        If e.KeyCode = Keys.Home AndAlso enter_key_status >= 1 Then 'top
            Dim target_row As Integer = 0
            ChangeGridSelection(target_row)
            ScrollGridView(target_row)
            If enter_key_status = 2 Then gridview_1_KeyControlMove()
        End If

        If e.KeyCode = Keys.End AndAlso enter_key_status >= 1 Then 'bottom
            Dim target_row As Integer = get_total_rows - 1
            ChangeGridSelection(target_row)
            ScrollGridView(target_row)
            If enter_key_status = 2 Then gridview_1_KeyControlMove()
        End If

        If e.KeyCode = Keys.PageUp AndAlso enter_key_status >= 1 Then 'page up
            Dim target_row As Integer = row_current_index - get_total_rows_displayed
            'Target list index negative or
            '1, not in minimum window line 0 plz; always display '..' or ours is truncated
            If (target_row < 0 Or target_row = 1) Then target_row = 0
            ChangeGridSelection(target_row)
            ScrollGridView(target_row)
            If enter_key_status = 2 Then gridview_1_KeyControlMove()
        End If

        If e.KeyCode = Keys.PageDown AndAlso enter_key_status >= 1 Then 'page down
            Dim target_row As Integer = row_current_index + get_total_rows_displayed
            'Target list index larger than last avail entry
            If target_row > get_total_rows - 1 Then target_row = get_total_rows - 1
            ChangeGridSelection(target_row)
            ScrollGridView(target_row)
            If enter_key_status = 2 Then gridview_1_KeyControlMove()
        End If

        If e.KeyCode = Keys.Up AndAlso enter_key_status >= 1 Then 'up

            Dim target_row As Integer = row_current_index - 1
            'Target list index negative
            If target_row < 0 Then target_row = 0
            'Additional scroll array control if "select_handle = 2" to keep same mouse location
            If enter_key_status = 2 Then
                ' The previous request was row 1, already redirected to row 2 by
                ' ChangeGridSelection. Without this, every Up from row 2 would ask for row 1 again
                ' and stay put. Targeting row 0 still selects row 2 but scrolls to the top, so
                ' both dot rows come into view.
                If row_to_select_previous = 1 And target_row = 1 Then
                    'this will prevent the nasty move between .. and line below from occuring without
                    'impacting the scenario where we exactly scroll to the '..' line from sys_key_handle=2
                    'without this, the .. disappears below the screen bottom if we scroll up on the last visible
                    'displayed line
                    target_row = 0
                End If
            End If
            ChangeGridSelection(target_row)
            ScrollGridView(target_row)
            If enter_key_status = 2 Then gridview_1_KeyControlMove()
        End If

        If e.KeyCode = Keys.Down AndAlso enter_key_status >= 1 Then 'down

            Dim target_row As Integer = row_current_index + 1
            'Target list index larger than last avail entry
            If target_row > get_total_rows - 1 Then target_row = get_total_rows - 1
            ChangeGridSelection(target_row)
            ScrollGridView(target_row)
            If enter_key_status = 2 Then gridview_1_KeyControlMove()
        End If

        ' Left and Right both advance the sort order, then drop back to mode 1 with row 0
        ' selected.
        If (e.KeyCode = Keys.Left Or e.KeyCode = Keys.Right) AndAlso enter_key_status >= 1 Then 'toggle sort order
            'left or right ..
            GridView_1_CellKeyControlClick()
            'reset
            enter_key_status = 1 'keyboard handle = watch entire lines, no enter action
            draw_focus = False
            'due to 1 playing too hide-and-seek on WHICH cell it shows focus on (it should make no direct difference to
            'the UI what COLUMN the keyboard focus is on, it should by logic always be COL0 no matter what), we might as well draw it anew
            ChangeGridSelection(0)
            'and due mode 1 therefor shows ALL cells in ALL ROWS as selected, we select COL0 again to
            'adjust for that too
            gridview_1_KeyControlUp()
            Exit Sub
        End If

        If (e.KeyCode = Keys.Return) AndAlso enter_key_hold = False Then
            ' Set while Return is held, so auto-repeat KeyDown events are ignored until KeyUp
            ' clears it.
            enter_key_hold = True

            ' A second Enter before key_timer fires counts as a double press and tries a directory
            ' change. On success the grid returns to mode 1 on row 0 and nothing else runs. On
            ' failure the normal Enter handling below still runs.
            If double_keypress = True Then
                'we monitor for double clicks and initiate an action under different circumstances
                'by evaluating enter_key_status
                'on request for the action at hand, we can require the sys_key_handle=2 to not
                'be in place before we record and action the click
                'this temporary feature in 0.8.41 is all about the GridView_1_CellKeyControlDoubleClick()
                'to allow the user to toggle out of control mode when in directory change, watching
                'the directory changes and combinations thereof BEFORE actually selecting a directory
                'to scan and enter
                If gridView_1_CellKeyControlDoubleClick() = True Then
                    'reset
                    enter_key_status = 1 'keyboard handle = watch entire lines, no enter action
                    draw_focus = False
                    'due to 1 playing too hide-and-seek on WHICH cell it shows focus on (it should make no direct difference to
                    'the UI what COLUMN the keyboard focus is on, it should by logic always be COL0 no matter what), we might as well draw it anew
                    ChangeGridSelection(0)
                    'and due mode 1 therefor shows ALL cells in ALL ROWS as selected, we select COL0 again to
                    'adjust for that too
                    gridview_1_KeyControlUp()
                    Exit Sub
                End If
            Else 'first time
                double_keypress = True
                'equal the time window you want for discovering double clicks
                key_timer.Enabled = True
            End If

            ' Enter cycles the mode: 0 goes to 1 (row navigation), 1 goes to 2 (control mode), and
            ' 2 goes back to 1.
            If enter_key_status = 0 Then 'selection yes, lift control on enter key
                'reset
                enter_key_status = 1 'keyboard handle = watch entire lines, no enter action
                draw_focus = False
                row_to_select = row_current_cellindex
                ' If the current cell has scrolled out of view, selection restarts at the first
                ' displayed row instead of jumping away.
                If Not gridview_1.Rows(row_to_select).Displayed Then
                    'in case the cell click was normally somewhere beneath the last avail window line
                    row_to_select = row_top0_row
                End If
                ChangeGridSelection(row_to_select)
                ScrollGridView(row_to_select)
                gridview_1_KeyControlUp()
            ElseIf enter_key_status = 1 Then 'watching and click yes, watch only that cell w/ tab navigation on enter
                'This is basically because the grid does not really watch the cells, but the full row eventhough
                'there is only ONE highlighted cell in the first column, so we need to deselect it and the UI paint
                'happens in the mode (1 vs 2) variable change, NOT in the enter-still-holding-down/enter-completed
                'variables, so we need this "mezzanine" which only happens once on key down but still before we work
                'on moving the active cell to another dimension in the array
                'reset
                enter_key_status = 2 'handle arrow moves by click
                ScrollGridView(row_current_cellindex)
                gridview_1_KeyControlDown()
            ElseIf enter_key_status = 2 Then 'watching and selecting yes, lift control on enter
                'navigate
                'reset
                enter_key_status = 1 'keyboard handle = watch entire lines, no enter action
                draw_focus = False
                ScrollGridView(row_current_cellindex)
                gridview_1_KeyControlUp()
            End If
        End If 'Keys.Return
    End Sub

    Private Sub gridview_1_KeyUp(sender As Object, e As KeyEventArgs) Handles gridview_1.KeyUp
        If e.KeyCode = Keys.Return Then enter_key_hold = False
    End Sub

    Private Sub ScrollGridView(ByVal target_row As Integer)
        Dim get_total_rows_displayed, row_top0_row, row_topn_max As Integer

        get_total_rows_displayed = gridview_1.DisplayedRowCount(True)

        'We can use these three both as target, as well as temp variables, since the top row in a windows
        'form always is the first one, the row_topn_min is always "0", and until we actually move down,
        'the Max row number displayed is also the last number to address in the target list, it CAN
        'grow if we scroll down later on and become the final row number we display
        row_top0_row = gridview_1.FirstDisplayedScrollingRowIndex
        row_topn_max = row_top0_row + get_total_rows_displayed - 1

        'scrolling handled here; if last displayed row is larger than row_topn_max,
        'increase the first displayed to adjust numbers in descending order and vice versa for
        'the first previous top line
        'NOTES ON SCROLLING
        'higher number = TOP line, new rows to be displayed added at the bottom, thus lower
        'number (-1) equals screen move UP on increasing rows/number at bottom
        'new VALUE for "First Displayed Scrolling Row Index" for redraw = first row to be displayed
        If target_row < row_top0_row Then
            'moving up any number moves the target row down and adds new row at top
            gridview_1.FirstDisplayedScrollingRowIndex = target_row
        ElseIf target_row > row_topn_max Then
            'moving down any number puts the target row below the last number avail in the row_topn_max window
            'and add rows at the bottom
            gridview_1.FirstDisplayedScrollingRowIndex = row_top0_row + target_row - row_topn_max
        End If
    End Sub

    Private Sub key_timer_Tick(sender As Object, e As EventArgs) Handles key_timer.Tick
        double_keypress = False
        'to be sure
        key_timer.Enabled = False
        Dim get_current_row_index As Integer
        get_current_row_index = gridview_1.CurrentCell.RowIndex
        ' Dot rows cannot stay in control mode, so they fall back to mode 1. Any other row gets
        ' the focus rectangle drawn by RowPostPaint.
        If enter_key_status = 2 Then
            If CheckIfDotDir(get_current_row_index) = False Then
                draw_focus = True
            Else
                enter_key_status = 1
            End If
        End If

        ' Repaints the selected row so the change to draw_focus shows at once.
        If gridview_1.SelectedRows.Count > 0 Then gridview_1.InvalidateRow(gridview_1.SelectedRows(0).Index)
    End Sub

    Private Sub GridView_1_CellKeyControlClick()

        'sort_schema++ == Sort by Sequence, modulus 3
        AddToGridViewHeaderText((sort_schema + 1) Mod 3)
        DoSortingWithExtraOptions(sort_schema)
        gridview_1.Invalidate()
        gridview_1.Update()
        'reason this is over here instead of in the special del cbox control click/keydown subs is that NO options
        'change also will affect the queue list setting and the change then is based on the same params, namely
        'sortorder and del_mixed
        If found <> -1 Then
            If DirListEntryMatch() = False Then
                SetQueueStatus(1)
            Else
                SetQueueStatus(2)
            End If
        End If
    End Sub

    Private Function gridView_1_CellKeyControlDoubleClick() As Boolean
        'call to fetch current row as true value before auto-load a sub-dir
        Dim row_header_to_process As Integer
        Dim entryname, textbox_1_restore As String
        row_header_to_process = gridview_1.CurrentRow.Index

        ' Entries whose FirstCluster equals INVALID_SET_FILE_POINTER are never entered.
        If entry_list(row_header_to_process).FirstCluster <> INVALID_SET_FILE_POINTER Then
            LogActions("Directory Change - " + entry_list(row_header_to_process).ShortName)
            entryname = entry_list(row_header_to_process).EntryName
            ' The path box is changed before the read and restored if the read fails, so it never
            ' shows a directory that was not loaded. "." leaves the path as it is.
            textbox_1_restore = textbox_1.Text
            If entryname = ".." Then
                textbox_1.Text = RemoveFromPathString(textbox_1.Text)
            ElseIf entryname <> "." Then
                textbox_1.Text = AddToPathString(textbox_1.Text, entryname)
            End If
            If ProcessDirectoryRead(entry_list(row_header_to_process).FirstCluster) = False Then
                textbox_1.Text = textbox_1_restore
                MessageBox.Show("Error while trying to change directory" + ControlChars.NewLine + ControlChars.NewLine + GetAPIErrorText(), "Read Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            End If
            'this is the only change we need to make that does not happen in the ProcessDirectoryRead()
            'sub, so we do not have to call update gridcolumn headers by call to DoSorting
            AddToGridViewHeaderText(SortIndicator.None)

            Return True
        End If
        Return False
    End Function

    'do not have these as anonymous delegated <sub> on def for element, the speed suffer extreme amounts
    Private Sub gridView_1_RowPrePaint(sender As Object, e As DataGridViewRowPrePaintEventArgs) Handles gridview_1.RowPrePaint
        'this is used only to remove the checkered highlight that makes the text harder to read
        e.PaintParts = e.PaintParts And Not DataGridViewPaintParts.Focus
    End Sub

    Private Sub gridView_1_RowPostPaint(sender As Object, e As DataGridViewRowPostPaintEventArgs) Handles gridview_1.RowPostPaint
        'copy color pattern to gridview rows + use keyboard selection  on mouse selct move
        'move press Enter to fix handle mode 2 for loosing shaded selection handle when in enter_key_status=2
        'so to move you ONLY have to deselect the current row = done AUTOMATIC in mode 2 when pressing arrows
        'they will be deselected so on enter key down, we flip the state to enter_key_status=1 = mouse complete CLICK control
        'but then we still have a highlighed separate row from the original click, so now we highlight BOTH until we press arrow
        'again, or mouse click

        If CheckIfDotDir(e.RowIndex) = True Then
            Exit Sub
        End If

        If oldItem <> -1 Or draw_focus = True Then
            'Paint a rectangle around the selected row
            DrawRectOnGridView(gridview_1, 1, Color.White, e)
        End If
    End Sub

    Public Sub DrawRectOnGridView(gridview As DataGridView, ByVal line_thickness As Short, ByVal line_color As Color, ByVal e As DataGridViewRowPostPaintEventArgs)

        With gridview
            'skip unless selected
            If Not .Rows(e.RowIndex).Selected Then Exit Sub

            Dim i As Integer = 0
            For Each col As DataGridViewColumn In .Columns
                If col.Visible Then
                    i += col.Width
                End If
            Next
            Dim w As Integer = 0
            If .RowHeadersVisible Then
                w += .RowHeadersWidth
            End If

            Dim rowBounds As Rectangle = .GetRowDisplayRectangle(e.RowIndex, False)
            ' Width is the sum of the visible columns, shifted right past the row headers. One
            ' pixel is taken off width and height so the border stays inside the row bounds.
            Dim r As New Rectangle(rowBounds.X + w, rowBounds.Y, i - 1, rowBounds.Height - 1)

            ControlPaint.DrawBorder(e.Graphics, r,
                                    line_color, line_thickness, ButtonBorderStyle.Solid,
                                    line_color, line_thickness, ButtonBorderStyle.Solid,
                                    line_color, line_thickness, ButtonBorderStyle.Solid,
                                    line_color, line_thickness, ButtonBorderStyle.Solid)
        End With
    End Sub

    Private Sub gridview_1_CellPainting(sender As Object, e As DataGridViewCellPaintingEventArgs) Handles gridview_1.CellPainting
        'copy color pattern to gridview rows
        If e.RowIndex = -1 Or e.ColumnIndex = -1 Then Exit Sub 'headers, idiot-proof

        Dim getcellvalue As String
        ' entry_list is indexed by grid row, so the grid rows must be in the same order as
        ' entry_list.
        getcellvalue = CStr(gridview_1.Rows(e.RowIndex).Cells(e.ColumnIndex).Value)
        If e.ColumnIndex = 0 Then
            'change color for file name
            If getcellvalue = "." Or getcellvalue = ".." Then
                e.CellStyle.BackColor = dot_entry_color
            ElseIf entry_list(e.RowIndex).IsHidden = False Then
                e.CellStyle.BackColor = entry_color
            Else
                e.CellStyle.BackColor = entry_color_hidden
            End If
        ElseIf e.ColumnIndex = 1 Then
            'change color for file type
            If getcellvalue = "<Directory>" Then
                If entry_list(e.RowIndex).IsHidden = False Then
                    e.CellStyle.BackColor = dir_color
                Else
                    e.CellStyle.BackColor = dir_color_hidden
                End If
            ElseIf getcellvalue = "<File>" Then
                If entry_list(e.RowIndex).IsHidden = False Then
                    e.CellStyle.BackColor = file_color
                Else
                    e.CellStyle.BackColor = file_color_hidden
                End If
            ElseIf getcellvalue = "<Volume>" Then
                e.CellStyle.BackColor = vol_color
            End If
        End If
    End Sub

    Public Sub ChangeGridSelection(ByVal row_to_select As Integer)
        '0.8.50 - this is a FIXER
        'gridview.CurrentCell = gridview.Rows(target_row).Cells(0), is important for the cell cursor to stay in place
        'which in the GridView_1_MouseDown sub is used for whatever Dot-files attempts are made on the hidden cell column
        'for keeping that in check, keyboard handle=1 just adds that we check if the line is a dir
        '0.8.70
        'two lines because we later want to show keyboard control movements at all times on the selected line not
        'just on colrow0 in the first column, trying to follow the cell that is currently selected because it gives
        'the UI the least problemss with UP-DOWN keyboard mvoment
        row_to_select_previous = row_to_select
        ' In mode 2 a dot row cannot hold the selection, so "." or ".." is replaced by row 2, the
        ' first entry after the two dot rows. row_to_select_previous still keeps the requested
        ' row, which the Up key handler relies on.
        If enter_key_status = 2 Then If CheckIfDotDir(row_to_select) = True Then row_to_select = 2
        gridview_1.ClearSelection()
        ' Selection is cleared first so exactly one row stays selected. CurrentCell is pinned to
        ' column 0 so the next key starts from this row.
        gridview_1.Rows(row_to_select).Selected = True 'get the selection bar set
        gridview_1.CurrentCell = gridview_1.Rows(row_to_select).Cells(0) 'force cursor to select_row:column_0
    End Sub

    Private Sub AddToGridViewHeaderText(Optional ByVal schema As Integer = 0)
        'ref: sort_schema As Integer, 0='(Sequence)', 1='(Up <sort_cmda>', 2='(Down <sort_cmdb>)'
        sort_schema = schema
        Dim write_new_header_text As String
        write_new_header_text = gridview_1.Columns(0).HeaderText
        'reset
        Dim check_if_x As Integer
        ' Everything from the first space onward is cut off before the marker is added, so
        ' repeated calls never stack arrows. The base header text must not contain a space. Values
        ' other than 0, 1 and 2 leave the header unchanged but are still stored.
        check_if_x = InStr(write_new_header_text, " ")
        If check_if_x > 0 Then write_new_header_text = write_new_header_text.Substring(0, check_if_x - 1)
        If sort_schema = SortIndicator.Ascending Then
            gridview_1.Columns(0).HeaderText = write_new_header_text + "    △"
        ElseIf sort_schema = SortIndicator.Descending Then
            gridview_1.Columns(0).HeaderText = write_new_header_text + "    ▽"
        ElseIf sort_schema = SortIndicator.None Then
            gridview_1.Columns(0).HeaderText = write_new_header_text + ""
        End If
    End Sub

    Private Function CheckIfDotDir(ByVal rowindex As Integer) As Boolean
        'input target cell location
        If rowindex <> -1 Then
            Dim row_header As String
            row_header = CStr(gridview_1.Rows(rowindex).Cells(0).Value)

            If row_header = "." Or row_header = ".." Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If
    End Function

#End Region 'gridview events

#Region "Subclass form_main - del checkbox events"

    Private Sub cbox_remove_Click(sender As Object, e As EventArgs) Handles cbox_deleted_remove.Click

        ' While "to end" is enabled the two deleted-entry options are exclusive: checking remove
        ' clears "to end" and unchecking remove sets it.
        If cbox_deleted_toend.Enabled = True Then
            If cbox_deleted_remove.Checked = True Then
                cbox_deleted_toend.Checked = False
            Else
                cbox_deleted_toend.Checked = True
            End If
        End If
        deleted_remove_default = cbox_deleted_remove.Checked
        'reason this is over here instead of in the GridView_1_CellKeyControlClick
        'is that the options can change AFTER the sort ===
        'and these sort changes are blocked only in effect
        'later on in the avail code, when user presses enter key
        If found <> -1 Then
            If DirListEntryMatch() = False Then
                SetQueueStatus(1)
            Else
                SetQueueStatus(2)
            End If
        End If

    End Sub

    Private Sub cbox_toend_Click(sender As Object, e As EventArgs) Handles cbox_deleted_toend.Click

        ' Unchecking "to end" while remove is also unchecked puts the tick back, so one of the two
        ' always stays checked.
        If cbox_deleted_toend.Checked = True Then
            cbox_deleted_remove.Checked = False
        Else
            If cbox_deleted_remove.Checked = False Then
                cbox_deleted_toend.Checked = True
            End If
        End If
        deleted_remove_default = cbox_deleted_remove.Checked
        If found <> -1 Then
            If DirListEntryMatch() = False Then
                SetQueueStatus(1)
            Else
                SetQueueStatus(2)
            End If
        End If

    End Sub

    Private Sub cbox_lfn_remove_short_Click(sender As Object, e As EventArgs) Handles cbox_lfn_remove_short.Click
        gridview_1.Invalidate()
        gridview_1.Update()
        lfn_remove_short_default = cbox_lfn_remove_short.Checked
        If found <> -1 Then
            If DirListEntryMatch() = False Then
                SetQueueStatus(1)
            Else
                SetQueueStatus(2)
            End If
        End If
    End Sub

    Private Sub cbox_lfn_remove_long_Click(sender As Object, e As EventArgs) Handles cbox_lfn_remove_long.Click
        ' If the warning is cancelled the box stays unchecked and the stored default is left as it
        ' was.
        If RemoveLongConfirmed(cbox_lfn_remove_long) = False Then Exit Sub
        gridview_1.Invalidate()
        gridview_1.Update()
        lfn_remove_long_default = cbox_lfn_remove_long.Checked
        If found <> -1 Then
            If DirListEntryMatch() = False Then
                SetQueueStatus(1)
            Else
                SetQueueStatus(2)
            End If
        End If
    End Sub

#End Region 'del checkbox events

    Private lfn_remove_long_show_warning As Boolean
    Public Function RemoveLongConfirmed(ByRef checkbox As CheckBox) As Boolean
        'show Warning only once when feature is first activated
        If lfn_remove_long_show_warning = True Then
            ' Unchecked before the dialog, so Cancel or closing the dialog leaves the option off.
            ' After OK the warning is not shown again.
            checkbox.Checked = False
            Dim r = MessageBox.Show(String.Format(Warn_Message, "", _
                                                             "Please confirm that you REALLY KNOW what you are doing!"), _
                                                             "Warning", _
                                                             MessageBoxButtons.OKCancel, _
                                                             MessageBoxIcon.Exclamation)
            If r = DialogResult.OK Then
                checkbox.Checked = True
                lfn_remove_long_show_warning = False
                Return True
            Else
                Return False
            End If
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' {0} is an optional lead-in paragraph and {1} the closing line. Both callers fill them
    ''' differently.
    ''' </summary>
    Private Const Warn_Message As String = _
        "DANGER, Will Robinson!" & ControlChars.NewLine & _
        ControlChars.NewLine & "{0}" & _
        "Removing long filenames that do not match their shortname" & ControlChars.NewLine & _
        "ANSI counterpart may result in applications being unable" & ControlChars.NewLine & _
        "to find their paths and files.  For example, a file named" & ControlChars.NewLine & _
        "'AccessControl.dll' will then only be named 'ACCESS~1.DLL'." & ControlChars.NewLine & _
        ControlChars.NewLine & _
        "After writing the changes to disk, they can NOT be undone" & ControlChars.NewLine & _
        "unless you manually rename all those files to their original" & ControlChars.NewLine & _
        "long filenames again." & ControlChars.NewLine & _
        ControlChars.NewLine & "{1}"

#Region "Subclass form_main - Load Queue List file implementation code"
    'IO subs for file operations

    Private encoding_to_use As Object

    Private Const Reading_File As String = "Reading Queue File - {0}"
    Private Const Commandline_Created As String = " Assuming commandline-created list (DIR /S /B)"
    Private Const End_Of_File As String = "End Of File" & ControlChars.NewLine
    Private Const Stopped_By_User As String = "Processing Stopped By User" & ControlChars.NewLine
    Private Const Stopped_By_Read_Error As String = "Processing Stopped - Read Error Drive {0}" & ControlChars.NewLine
    Private Const New_Pathline As String = "New pathline: {0}"
    Private Const No_Valid_Directory As String = " No valid directory - skipped: {0}"
    Private Const Already_In_Queue_Skip As String = "Already in Queue - skipped: {0}"
    Private Const Sort_Compare As String = " Sort Compare: {0} with {1} | {2}"
    Private Const Entry_Exist As String = "Entry moved to sorted list"
    Private Const Entry_No_Exist As String = "Entry not found or already sorted - ignored: {0}"

    Private Sub mm_open_Click(sender As Object, e As EventArgs) Handles mm_open_utf8.Click, mm_open_ansi.Click

        ' The clicked menu item is kept and later compared by reference with mm_open_utf8 to pick
        ' the encoding.
        encoding_to_use = sender

        ofd_main.CheckPathExists = True
        ofd_main.CheckFileExists = True
        ofd_main.Multiselect = False
        ofd_main.Title = "Load Queue List"
        ofd_main.FileName = "Queue.txt"
        ofd_main.DefaultExt = "txt"
        ofd_main.Filter = "Text Files (*.txt)|*.txt|All Files (*.*)|*.*"
        If ofd_main.ShowDialog() <> DialogResult.OK Then Exit Sub
        gridview_1.Focus()

        ShowProgressForm()

    End Sub

    Public Sub mm_open_continue()

        Dim dirline, open_file_path As String
        Dim count_entries_added, lines_read, reserved_entries As Integer
        'make this backup of entries going into mixed limbo, to know
        'how many are removed as real entries for the MessageBox
        Dim del_mixed_backup, not_found_count As Integer
        Dim lfn_remove_long_count, commands_ignored As Integer
        Dim encoding_ansi, encoding_to_use_final As Encoding
        Dim culture_info As CultureInfo
        Dim ansinfo As TextInfo
        Dim current_dirnode As DirNode
        Dim first_cluster_backup As UInt32
        Dim dirlist_backup As DirList
        Dim use_bom As Boolean

        open_file_path = ofd_main.FileName
        ' The directory shown before loading is saved here and put back by RestoreDirData, because
        ' processing the queue file overwrites dir_first_cluster, entry_list and del_mixed.
        first_cluster_backup = dir_first_cluster
        lines_read = 0
        count_entries_added = 0
        reserved_entries = 0
        not_found_count = 0
        lfn_remove_long_count = 0
        commands_ignored = 0
        dirlist_backup = New DirList
        CreateDirListEntry(dirlist_backup)
        del_mixed_backup = del_mixed
        load_queue_list_active = True

        'define codepage for this pc at run:
        culture_info = CultureInfo.CurrentCulture
        ansinfo = culture_info.TextInfo
        ' The ANSI choice uses the current culture's OEM code page, so the same file can decode
        ' differently on another machine.
        encoding_ansi = Encoding.GetEncoding(ansinfo.OEMCodePage)

        Dim encoding_utf8_no_bom As New UTF8Encoding(False)

        'define encoding to be used in reading the lines
        If encoding_to_use Is mm_open_utf8 Then
            encoding_to_use_final = encoding_utf8_no_bom
        Else
            encoding_to_use_final = encoding_ansi
        End If

        use_bom = Check_If_BOM(ofd_main.FileName)
        ' A BOM is only worth asking about when ANSI was chosen. The UTF-8 path reads without BOM
        ' detection and skips the three bytes later anyway.
        If use_bom = True AndAlso encoding_to_use_final Is encoding_ansi Then
            Dim mb_result = MessageBox.Show("This Queue List file has a BOM (Byte Order Mark)" + ControlChars.NewLine +
                          "at the beginning, indicating it might be UTF-8" + ControlChars.NewLine +
                          ControlChars.NewLine +
                          "Switch to this encodig?", "Possible UTF-8 Queue List Format",
                          MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If mb_result = System.Windows.Forms.DialogResult.Yes Then
                encoding_to_use_final = encoding_utf8_no_bom
            End If
        End If

        Try
            Using SR As New StreamReader(ofd_main.FileName, encoding_to_use_final, False)

                Dim lines_total, lines_dirpath_valid As Integer
                Dim ln_read As String
                Dim is_commandline_list As Boolean

                lines_total = 0
                lines_dirpath_valid = 0
                is_commandline_list = True
                ' The BOM is skipped here too, or the first line would not pass CheckIfPath.
                If use_bom = True Then SR.BaseStream.Seek(3, SeekOrigin.Begin)
                ' First pass counts all lines for the progress label. It also treats the file as a
                ' DIR /S /B listing only if every non-empty line passes CheckIfPath.
                While True
                    ln_read = SR.ReadLine
                    If ln_read Is Nothing Then
                        Exit While
                    End If
                    PrepareString(ln_read)
                    'Look if we only seem to be reading Path Lines
                    If is_commandline_list = True AndAlso ln_read <> "" Then
                        lines_dirpath_valid += 1 'count read lines with some data
                        'look if the line tells a directory path
                        If CheckIfPath(ln_read) = False Then
                            is_commandline_list = False 'no need for further checks
                        End If
                    End If

                    lines_total += 1
                End While

                If lines_dirpath_valid <> 0 AndAlso _
                                                is_commandline_list = True Then

                    Activate()
                    Dim mb_result = MessageBox.Show("This might be a commandline-created directory list" + ControlChars.NewLine +
                                    "(DIR /S /B - all entries listed with their full path)" + ControlChars.NewLine +
                                    ControlChars.NewLine +
                                    "Do you want it treated as such?", "Special Queue List Format",
                                    MessageBoxButtons.YesNo, MessageBoxIcon.Question)
                    If mb_result = System.Windows.Forms.DialogResult.No Then is_commandline_list = False
                End If

                ' Second pass over the same file. The three UTF-8 BOM bytes are skipped whichever
                ' encoding was finally chosen, because the reader was opened without BOM detection
                ' and would otherwise read them as text.
                SR.BaseStream.Position = 0
                If use_bom = True Then
                    SR.BaseStream.Seek(3, SeekOrigin.Begin)
                End If

                Dim root As New DirNode
                root.LongName = "Root"
                root.ShortName = "Root"
                root.FirstCluster = 0
                root.SubNodesAdded = False
                current_dirnode = root

                Dim sd_result, lfn_result As Integer
                sd_result = 1 'sd_result at invalid pos for evaulation
                lfn_result = 0

                If encoding_to_use_final Is encoding_ansi Then
                    Debug_ReadQueue(Reading_File, "ANSI", "", "")
                Else
                    Debug_ReadQueue(Reading_File, "UTF-8", "", "")
                End If
                If is_commandline_list = True Then
                    Debug_ReadQueue(Commandline_Created, "", "", "")
                End If

                Dim dirline_old As String = ""
                Dim dirline_new As String = ""

                While True
                    ' The label is refreshed every 23 lines and window messages are pumped every
                    ' 30, so the progress form repaints during a long file without paying that
                    ' cost on every line.
                    If lines_read Mod 23 = 0 Then form_fixed.f4_label_1.Refresh()
                    If lines_read Mod 30 = 0 Then
                        System.Windows.Forms.Application.DoEvents()
                    End If

                    If dirline_new = "" Then
                        dirline = SR.ReadLine
                        If dirline Is Nothing Then Exit While

                        lines_read += 1
                        form_fixed.f4_label_1.Text = "Processing line: " & lines_read & " of " & lines_total

                        PrepareString(dirline)
                        If dirline = "" Then Continue While

                        ' Each full path is split into its parent directory and its last name. A
                        ' new parent is handled in this pass and the name is held in dirline_new
                        ' for the next pass. When the parent repeats, only the name is handled.
                        ' Example: "...\A\x" and then "...\A\y" are processed as "...\A", then
                        ' "x", then "y".
                        If is_commandline_list = True Then
                            Dim last_sep_i = dirline.LastIndexOf("\")
                            If dirline_old = RemoveFromPathString(dirline) Then
                                'if path is 1 to N different files, just reuse the same dirline
                                dirline_new = ""
                                dirline = dirline.Substring(last_sep_i + 1, _
                                                            dirline.Length - 1 - last_sep_i)
                            Else
                                'if path is first-time, grab the filename from the same line
                                dirline_old = RemoveFromPathString(dirline)
                                dirline_new = dirline.Substring(last_sep_i + 1, _
                                                                dirline.Length - 1 - last_sep_i)
                                dirline = dirline_old
                            End If
                        End If
                    Else
                        dirline = dirline_new
                        dirline_new = ""
                    End If

                    If CheckIfPath(dirline) = True Then
                        'End previous directory if anything was added to its process
                        If sd_result = 0 And lfn_result = 0 Then
                            AddDirInProgressToQueue()
                            count_entries_added += 1
                            'reset
                            sd_result = 1
                        End If

                        If stop_request = True Then
                            Exit While
                        End If

                        'Path anyway found, create subdir units and display queue list
                        Debug_ReadQueue(New_Pathline, dirline, "", "")
                        sd_result = FindSubDirInNodes(dirline, root, current_dirnode)

                        If sd_result = 2 Then

                            MessageBox.Show("Error while trying to create" + ControlChars.NewLine +
                                            "subdirectory nodes" + ControlChars.NewLine +
                                            ControlChars.NewLine +
                                            GetAPIErrorText(), "Read Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

                            Exit While
                        ElseIf sd_result = 0 Then
                            lfn_result = CreateListForSorting(current_dirnode)

                            If lfn_result = 2 Then
                                MessageBox.Show("Error while trying to read" + ControlChars.NewLine +
                                                "directory data" + ControlChars.NewLine +
                                                ControlChars.NewLine +
                                                GetAPIErrorText(), "Read Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
                                Exit While

                            ElseIf lfn_result = 0 Then
                                deleted_remove_loaded = False
                                lfn_remove_short_loaded = False
                                lfn_remove_long_loaded = False
                                entry_list_new.Clear()
                                ' Outside the root (cluster 0), a FAT directory begins with its
                                ' "." and ".." entries. Moving them first keeps them at the top of
                                ' the sorted list, ahead of whatever the queue file lists.
                                If dir_first_cluster <> 0 Then
                                    entry_list_new.Add(entry_list.Item(0))
                                    entry_list_new.Add(entry_list.Item(1))
                                    entry_list.RemoveRange(0, 2)
                                End If
                            Else
                                ' Any lfn_result other than 0 or 2 counts as ignored (already in
                                ' queue or double).
                                reserved_entries += 1
                            End If
                        Else
                            ' not_found_count counts path lines FindSubDirInNodes could not resolve.
                            ' It feeds the "directories not found" message.
                            not_found_count += 1
                        End If
                    Else
                        ' Names that follow a path are skipped when that path was not resolved
                        ' (sd_result 1) or its directory was already queued (lfn_result 1).
                        ' Otherwise they are tried as a checkbox command and then as an entry
                        ' name.
                        If sd_result = 1 Then
                            If stop_request = True Then
                                Exit While
                            End If
                            Debug_ReadQueue(No_Valid_Directory, dirline, "", "")
                        ElseIf lfn_result = 1 Then
                            Debug_ReadQueue(Already_In_Queue_Skip, dirline, "", "")
                        Else
                            If CheckAndProcessCommand(dirline, lfn_remove_long_count, commands_ignored) = True Then
                                'parse for checkbox commands, special case, some files have commands
                                'some do not, no need to break the sub cycle if none are found
                                Continue While
                            End If

                            'see if we match against upcoming directory list entries
                            Dim matchfound As Boolean = False
                            Dim match_id As Integer
                            For entry_index As Integer = 0 To entry_list.Count - 1
                                Debug_ReadQueue(Sort_Compare, dirline, entry_list(entry_index).ShortName, entry_list(entry_index).LongName)
                                ' Matching ignores case and tries the short name, then the long
                                ' name only when it is non-empty. And binds tighter than Or here,
                                ' so the LongName test applies only to the long-name comparison.
                                If String.Compare(dirline, entry_list(entry_index).ShortName, True) = 0 Or _
                                    entry_list(entry_index).LongName <> "" And _
                                    String.Compare(dirline, entry_list(entry_index).LongName, True) = 0 Then
                                    Debug_ReadQueue("Match: {0} with {1} | {2}", dirline, entry_list(entry_index).ShortName, entry_list(entry_index).LongName)
                                    matchfound = True
                                    match_id = entry_index
                                    Exit For
                                End If
                            Next

                            ' A matched entry is moved out of entry_list, so names come out in
                            ' file order and each entry can be matched only once. A repeated name
                            ' then falls through to Entry_No_Exist.
                            If matchfound = True Then
                                entry_list_new.Add(entry_list.Item(match_id))
                                entry_list.RemoveAt(match_id)
                                Debug_ReadQueue(Entry_Exist, "", "", "")
                            Else
                                Debug_ReadQueue(Entry_No_Exist, dirline, "", "")
                                Continue While
                            End If
                        End If
                    End If
                End While

                'sanity check, if the final line is a path we do NOT come back into the
                'if thenelse statement to add the directory in progress to the queue from the flagged else
                'so we need to do it here too
                If sd_result = 0 And _
                                                    lfn_result = 0 Then
                    AddDirInProgressToQueue()
                    count_entries_added += 1
                End If
                If sd_result = 2 Or lfn_result = 2 Then
                    Debug_ReadQueue(Stopped_By_Read_Error, devicename + ":\", "", "")
                ElseIf stop_request = True Then
                    Debug_ReadQueue(Stopped_By_User, "", "", "")
                Else
                    Debug_ReadQueue(End_Of_File, "", "", "")
                End If
            End Using
        Catch ex As Exception
            'Catch file not found, wrong format, whatever for the entire process
            MessageBox.Show("Error reading Queue List file" + ControlChars.NewLine +
                            ControlChars.NewLine + ex.ToString(), "Read Error",
                            MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try 'SR

        'Post Processing

        load_queue_list_active = False

        form_fixed.Hide()
        Activate()

        Dim add_message As String = ""
        If reserved_entries > 0 Then
            add_message += ControlChars.NewLine + ControlChars.NewLine &
                    reserved_entries & " directories ignored" + ControlChars.NewLine +
                    "(already in Queue or doubles)"
        End If
        If not_found_count > 0 Then
            add_message += ControlChars.NewLine + ControlChars.NewLine &
                    not_found_count & " directories not found" +
                    ControlChars.NewLine & "(wrong drive or wrong path specified)"
        End If

        MessageBox.Show(count_entries_added & " new directory entries added to queue" & add_message,
                        "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)

        If lfn_remove_long_count > 0 Then
            'show Warning at all times
            Dim info01 = String.Format(Warn_Message, _
                                       String.Format("The loaded Queue List deletes Real LFN in {0} directories." + _
                                                                     ControlChars.NewLine + ControlChars.NewLine, _
                                                                          lfn_remove_long_count), _
                                        "Please make sure this was REALLY intended!")
            MessageBox.Show(info01, "Warning", MessageBoxButtons.OK, _
                                                                             MessageBoxIcon.Warning)

        End If

        If commands_ignored > 0 Then
            Dim info02 As String
            If mm_simplemode.Checked = True Then
                info02 = "Simple Mode is active"
            Else
                info02 = "Process Checkbox Commands" + ControlChars.NewLine + _
                         "option has not been activated"
            End If

            Dim add02 = String.Format("The loaded Queue List contains {0} checkbox commands that" + _
                                ControlChars.NewLine + "have been ignored because {1}." + _
                                ControlChars.NewLine + ControlChars.NewLine + _
                                "If you wanted those commands to be processed, please clear" + _
                                ControlChars.NewLine + "the Queue and re-load the list with appropriate settings.", _
                                commands_ignored, info02)
            MessageBox.Show(add02, "Warning", MessageBoxButtons.OK, _
                                                                            MessageBoxIcon.Warning)
        End If

        ' The queue is sorted once after all additions, then the earlier directory view and
        ' settings are restored.
        todo_list.Sort()
        RestoreDirData(dirlist_backup, del_mixed_backup)
        RestoreDirSettings()

    End Sub

    Public Function Check_If_BOM(ByRef filename As String) As Boolean
        Try
            Using br As New BinaryReader(New StreamReader(filename).BaseStream)
                Dim BOM As Byte() = br.ReadBytes(3)
                br.Close()
                ' True only for the UTF-8 BOM EF BB BF. Files shorter than three bytes, and any
                ' read error, count as no BOM.
                If BOM.Length() = 3 AndAlso BOM(0) = &HEF AndAlso BOM(1) = &HBB AndAlso BOM(2) = &HBF Then
                    Return True
                Else
                    Return False
                End If
            End Using
        Catch ex As Exception
            'try to catch all problems as a "No-BOM"
            Return False
        End Try
    End Function

    Private Sub ShowProgressForm()
        form_fixed.ControlBox = False

        'resize form_fixed to proper amount
        Dim resizeform_value As Integer = (form_fixed.Width - form_fixed.ClientSize.Width) / 2
        Dim windowsizex As Integer = form_fixed.Height - form_fixed.ClientSize.Height - resizeform_value * 2
        Dim newsizeforprogress As New Size()
        newsizeforprogress.Width = form_fixed.Size.Width
        newsizeforprogress.Height = form_fixed.Size.Height - windowsizex
        form_fixed.MaximumSize = newsizeforprogress
        form_fixed.MinimumSize = newsizeforprogress

        'Math on MainForm position and size and ProgressForm position and size to display in optimal positination
        Dim locationwidth As Integer = Me.Location.X + CInt(Me.Width / 2 - form_fixed.Width / 2)
        Dim locationheight As Integer = Me.Location.Y + CInt(Me.Height / 2 - form_fixed.Height / 2)
        form_fixed.Location = New Point(locationwidth, locationheight)

        form_fixed.StartPosition = FormStartPosition.Manual
        form_fixed.ShowInTaskbar = False
        ' Modal: this call does not return until form_fixed is closed.
        form_fixed.ShowDialog()
        'Windows enables the owner again itself; Mono leaves it disabled after a dialog's Hide()
        Me.Enabled = True

    End Sub

#End Region 'Load Queue List file implementation code


End Class
