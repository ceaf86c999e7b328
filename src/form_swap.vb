' Lets the user pick a physical drive, load the four primary entries of its MBR partition table
' into a grid, reorder them by mouse drag or keyboard, and write the reordered table back to
' sector 0. The get-physical button probes numbered drive paths and drive letters to fill
' phys_drive_list, which is bound to the combobox. Load opens a read/write handle, keeps it in
' t_handle, and reads the sector into the shared form_main.data_buffer. Save rebuilds the table
' bytes in that buffer from the grid's row order, using each row's Tag as its original entry
' index, and writes them through the same handle. The handle must therefore stay open between load
' and save, and CloseAndInvalidateHandleAndGrid closes it whenever the drive choice, the grid or
' the form is reset.
Partial Public Class form_swap

#Region "DLL Imports and Module Internal Symbols"

    ''' <summary>
    ''' Index of the row being dragged with the left mouse button, or -1 when no drag is under way.
    ''' RowPostPaint also reads it to decide whether to draw the red border.
    ''' </summary>
    Dim oldItem As Integer = -1
    ''' <summary>
    ''' Index of the row being carried by the keyboard while in GRID_FOCUS_ACTIVE mode, or -1 when
    ''' no row is carried.
    ''' </summary>
    Dim oldItem_Key As Integer = -1

    'Konstante für Tastaturgesteuerte Zeilenmarkierung bei KeyDown-Event (Up,Down,Home...)
    Private Const GRID_NOTHING_ACTIVE As Integer = 0
    Private Const GRID_SELECTION_ACTIVE As Integer = 1
    Private Const GRID_FOCUS_ACTIVE As Integer = 2
    ''' <summary>
    ''' Enter cycles this state: NOTHING goes to SELECTION, SELECTION goes to FOCUS (only on a row
    ''' with a type), and FOCUS goes back to SELECTION. In SELECTION the arrow keys move the
    ''' highlight, and in FOCUS they move the row itself. Any mouse action or leaving the grid
    ''' resets it to NOTHING.
    ''' </summary>
    Dim enter_key_status As Integer = GRID_NOTHING_ACTIVE
    ''' <summary>
    ''' True while Enter is held down, so key auto-repeat does not toggle the state again; KeyUp and
    ''' Leave reset it.
    ''' </summary>
    Dim enter_key_hold As Boolean = False
    ''' <summary>
    ''' When True, RowPostPaint draws the red border around the selected row even though no mouse
    ''' drag is active, marking that the row will move with the arrow keys.
    ''' </summary>
    Dim draw_focus As Boolean = False
    ''' <summary>
    ''' Handle to the drive whose table is shown, opened in the load handler and reused by save, or
    ''' form_main.INVALID_HANDLE_VALUE when none is open.
    ''' </summary>
    Public t_handle As IntPtr
    Public phys_drive_list As New List(Of PhysicalDrive)
    ''' <summary>
    ''' Scratch copy of the 64-byte partition table (4 entries × 16 bytes) taken just before saving,
    ''' so entries can be copied out of it while data_buffer is being overwritten.
    ''' </summary>
    Public partition_data(63) As Byte

    ''''' Strings for Physical Drive Combobox ''''''
    Public Shared di_list As New List(Of String)
    ''' <summary>
    ''' Both lists are Shared because the nested PhysicalDrive.PD_Name reads di_list through the
    ''' class name rather than through a form instance. Entries are filled by InitStringLists and
    ''' addressed by fixed positions (di_list 0–7, pi_list 0–3).
    ''' </summary>
    Public Shared pi_list As New List(Of String)

    Private f5_ToolTip As New ToolTip

#End Region

    ''' <summary>
    ''' The grid and the string lists are set up before t_handle is marked invalid and the grid is
    ''' emptied, so every later handler starts with no drive open.
    ''' </summary>
    Private Sub form_swap_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        ComboAndButtonsInit()
        PartitionGridInit()
        EncryptedTextInit()
        InitStringLists()

        t_handle = form_main.INVALID_HANDLE_VALUE
        f5_groupbox_1.Text = ""
        f5_gridview_1.Rows.Clear()

    End Sub

    ''' <summary>
    ''' Resets the combobox and buttons to the no-drive state: there is nothing to load or save
    ''' until the drive list has been filled.
    ''' </summary>
    Private Sub ComboAndButtonsInit()

        f5_button_loadtable.Enabled = False
        f5_button_savetable.Enabled = False
        f5_combobox.DataSource = Nothing
        f5_combobox.Text = "Physical Drives"

    End Sub

    ''' <summary>
    ''' Builds a fixed five-column, read-only, single-row-select grid, because reordering is done
    ''' only by the handlers in this form and not by built-in editing or sorting.
    ''' </summary>
    Private Sub PartitionGridInit()

        ' Row height scales with form_main.grid_scaling; for example, a factor of 1.25 gives 17 ×
        ' 1.25 = 21.25, which is converted to 21 when assigned to the integer property.
        f5_gridview_1.RowTemplate.Height = CSng(17 * form_main.grid_scaling)
        f5_gridview_1.AllowUserToAddRows = False
        f5_gridview_1.AllowUserToDeleteRows = False
        f5_gridview_1.AllowUserToResizeRows = False
        f5_gridview_1.CellBorderStyle = DataGridViewCellBorderStyle.Single
        f5_gridview_1.ReadOnly = True
        f5_gridview_1.ClipboardCopyMode = DataGridViewClipboardCopyMode.Disable
        f5_gridview_1.AllowDrop = False
        f5_gridview_1.ShowCellToolTips = False
        f5_gridview_1.RowHeadersVisible = False
        f5_gridview_1.StandardTab = True
        f5_gridview_1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
        f5_gridview_1.MultiSelect = False
        f5_gridview_1.TabStop = False

        f5_gridview_1.ColumnHeadersDefaultCellStyle.WrapMode = DataGridViewTriState.False
        f5_gridview_1.DefaultCellStyle.WrapMode = DataGridViewTriState.False
        f5_gridview_1.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.None

        ' Column widths double as fill weights, so the Fill mode keeps the same proportions
        ' (43:88:73:95:116) as the grid is resized, and no column shrinks below its minimum.
        f5_gridview_1.ColumnCount = 5
        f5_gridview_1.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
        f5_gridview_1.Columns(0).SortMode = DataGridViewColumnSortMode.NotSortable
        f5_gridview_1.Columns(1).SortMode = DataGridViewColumnSortMode.NotSortable
        f5_gridview_1.Columns(2).SortMode = DataGridViewColumnSortMode.NotSortable
        f5_gridview_1.Columns(3).SortMode = DataGridViewColumnSortMode.NotSortable
        f5_gridview_1.Columns(4).SortMode = DataGridViewColumnSortMode.NotSortable

        f5_gridview_1.Columns(0).MinimumWidth = 37
        f5_gridview_1.Columns(1).MinimumWidth = 75
        f5_gridview_1.Columns(2).MinimumWidth = 60
        f5_gridview_1.Columns(3).MinimumWidth = 80
        f5_gridview_1.Columns(4).MinimumWidth = 90

        f5_gridview_1.Columns(0).Width = 43
        f5_gridview_1.Columns(1).Width = 88
        f5_gridview_1.Columns(2).Width = 73
        f5_gridview_1.Columns(3).Width = 95
        f5_gridview_1.Columns(4).Width = 116

        f5_gridview_1.Columns(0).FillWeight = 43
        f5_gridview_1.Columns(1).FillWeight = 88
        f5_gridview_1.Columns(2).FillWeight = 73
        f5_gridview_1.Columns(3).FillWeight = 95
        f5_gridview_1.Columns(4).FillWeight = 116

        f5_gridview_1.Columns(0).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        f5_gridview_1.Columns(1).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        f5_gridview_1.Columns(2).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        f5_gridview_1.Columns(3).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        f5_gridview_1.Columns(4).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill

        f5_gridview_1.Columns(0).Name = "Entry"
        f5_gridview_1.Columns(1).Name = "Type"
        f5_gridview_1.Columns(2).Name = "Status"
        f5_gridview_1.Columns(3).Name = "Start Sector"
        f5_gridview_1.Columns(4).Name = "Total Sectors"

        ' Sizes the grid to show exactly four rows, one per MBR entry, without a scrollbar. For
        ' example, a 23-pixel header and 17-pixel rows give 23 + 4 × 17 + 2 = 93 pixels.
        Dim grid_height_margin As Integer = 2
        Dim grid_height_top As Integer = f5_gridview_1.ColumnHeadersHeight
        Dim grid_rows As Integer = f5_gridview_1.RowTemplate.Height
        f5_gridview_1.Height = grid_height_top + (4 * grid_rows) + grid_height_margin

    End Sub

    ''' <summary>
    ''' Window title, label and button captions all come from form_main.CryptToString applied to
    ''' values held by form_main.
    ''' </summary>
    Private Sub EncryptedTextInit()
        Me.Text = form_main.CryptToString(form_main.form_swap_crypt)
        f5_label_info.Text = form_main.CryptToString(form_main.f5_label_info_crypt)
        f5_combobox.Text = form_main.CryptToString(form_main.f5_combobox_crypt)
        f5_button_getphysical.Text = form_main.CryptToString(form_main.f5_button_getphysical_crypt)
        f5_button_loadtable.Text = form_main.CryptToString(form_main.f5_button_loadtable_crypt)
        f5_button_savetable.Text = form_main.CryptToString(form_main.f5_button_savetable_crypt)

    End Sub

    ''' <summary>
    ''' Each list is rebuilt from a single '|'-separated string. RemoveEmptyEntries drops empty
    ''' segments, so the fixed positions used by PD_Name and ShowPartitionEntries count only
    ''' non-empty pieces.
    ''' </summary>
    Private Sub InitStringLists()
        di_list.Clear()
        pi_list.Clear()

        Dim decrypt_di_string As String = form_main.CryptToString(form_main.drive_info_strings_crypt)
        Dim decrypt_pi_string As String = form_main.CryptToString(form_main.partition_info_strings_crypt)

        di_list.AddRange(decrypt_di_string.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries))
        pi_list.AddRange(decrypt_pi_string.Split(New String() {"|"}, StringSplitOptions.RemoveEmptyEntries))

    End Sub

    ''' <summary>
    ''' Closing and the close button share the same cleanup, so the drive handle is released and the
    ''' grid emptied however the form is dismissed.
    ''' </summary>
    Private Sub form_swap_Closing(sender As Object, _
    e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing

        CloseAndInvalidateHandleAndGrid()
        Me.Hide()
    End Sub

    Private Sub f5_button_close_Click(sender As System.Object, e As System.EventArgs) Handles f5_button_close.Click

        CloseAndInvalidateHandleAndGrid()
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Closes the handle only when it is open and then sets it to the invalid value, so repeated
    ''' calls (load, save errors, close, combobox change) never close the same handle twice.
    ''' </summary>
    Private Sub CloseAndInvalidateHandleAndGrid()

        If t_handle <> form_main.INVALID_HANDLE_VALUE Then
            form_main.CloseHandle(t_handle)
            t_handle = form_main.INVALID_HANDLE_VALUE
        End If
        f5_groupbox_1.Text = ""
        f5_gridview_1.Rows.Clear()

    End Sub

#Region "Mouse and Key Events"

    ''' <summary>
    ''' A left press on a row starts a drag. The row is remembered in oldItem and selected, and
    ''' keyboard mode is dropped so that mouse and keyboard moves do not mix.
    ''' </summary>
    Private Sub f5_gridview_1_MouseDown(sender As Object, e As MouseEventArgs) Handles f5_gridview_1.MouseDown
        If (e.Button <> MouseButtons.Left) Then Exit Sub
        Dim mouse As DataGridView.HitTestInfo = f5_gridview_1.HitTest(e.X, e.Y)
        Dim rowind = mouse.RowIndex
        ' HitTest gives -1 for the header or empty space, and such presses do not start a drag.
        If (rowind > -1) Then
            oldItem = rowind
            ChangeGridSelection(oldItem)
            enter_key_status = GRID_NOTHING_ACTIVE
        End If
    End Sub

    ''' <summary>
    ''' Ends any drag. Clearing oldItem also stops RowPostPaint from drawing the red border.
    ''' </summary>
    Private Sub f5_gridview_1_MouseUp(sender As Object, e As MouseEventArgs) Handles f5_gridview_1.MouseUp
        If (e.Button <> MouseButtons.Left) Then Exit Sub
        oldItem = -1
        f5_gridview_1.ClearSelection()
        enter_key_status = GRID_NOTHING_ACTIVE
    End Sub

    ''' <summary>
    ''' Makes the dragged row follow the pointer. For example, with oldItem = 0 and the pointer over
    ''' row 2, removing row 0 shifts rows 1–3 up, and inserting at 2 gives the order 1, 2, 0, 3. The
    ''' row's Tag travels with it, so save still knows which original entry it holds.
    ''' </summary>
    Private Sub f5_gridview_1_MouseMove(sender As Object, e As MouseEventArgs) Handles f5_gridview_1.MouseMove
        If (e.Button <> MouseButtons.Left) Then Exit Sub
        Dim mouse As DataGridView.HitTestInfo = f5_gridview_1.HitTest(e.X, e.Y)
        Dim rowind = mouse.RowIndex
        If (rowind > -1) Then
            Dim selected As Integer = rowind
            ' The check on oldItem > -1 limits moves to drags that began on a row, and the check
            ' on selected makes a pointer still on the same row do nothing.
            If (selected <> oldItem And oldItem > -1) Then
                Dim SourceRow As DataGridViewRow = f5_gridview_1.Rows(oldItem)
                f5_gridview_1.Rows.RemoveAt(oldItem)
                f5_gridview_1.Rows.Insert(selected, SourceRow)
                oldItem = selected
                ChangeGridSelection(oldItem)
            End If
            enter_key_status = GRID_NOTHING_ACTIVE
        End If
    End Sub

    ''' <summary>
    ''' Entering FOCUS mode records the current row as the one the arrow keys will carry.
    ''' </summary>
    Private Sub f5_gridview_1_KeyControlDown()
        Dim rowind As Integer = f5_gridview_1.CurrentCell.RowIndex
        If (rowind > -1) Then
            oldItem_Key = rowind
            enter_key_status = GRID_FOCUS_ACTIVE
        End If
    End Sub

    ''' <summary>
    ''' Leaving FOCUS mode forgets the carried row, so KeyControlMove no longer moves anything.
    ''' </summary>
    Private Sub f5_gridview_1_KeyControlUp()
        oldItem_Key = -1
    End Sub

    ''' <summary>
    ''' Called after ChangeGridSelection has moved the current cell to the target row. It moves the
    ''' carried row from oldItem_Key to that index, the same way as the mouse drag, then reselects
    ''' it at its new place.
    ''' </summary>
    Private Sub f5_gridview_1_KeyControlMove()
        Dim rowind As Integer = f5_gridview_1.CurrentCell.RowIndex
        If (rowind > -1) Then
            Dim selected As Integer = rowind
            Dim scrolledRow As Integer = f5_gridview_1.FirstDisplayedScrollingRowIndex
            ' When the carried row is already at the target, or none is carried, the row is only
            ' reselected and not moved.
            If (selected <> oldItem_Key And oldItem_Key > -1) Then
                Dim SourceRow As DataGridViewRow = f5_gridview_1.Rows(oldItem_Key)
                f5_gridview_1.Rows.RemoveAt(oldItem_Key)
                f5_gridview_1.Rows.Insert(selected, SourceRow)
                oldItem_Key = selected
            End If

            f5_gridview_1.Rows(selected).Selected = True
            f5_gridview_1.CurrentCell = f5_gridview_1.Rows(selected).Cells(0)
        End If
    End Sub

    ''' <summary>
    ''' Losing focus drops any keyboard mode and highlight, so returning to the grid starts again
    ''' from NOTHING.
    ''' </summary>
    Private Sub f5_gridview_1_Leave(sender As Object, e As EventArgs) Handles f5_gridview_1.Leave
        f5_gridview_1.ClearSelection()
        enter_key_hold = False
        enter_key_status = GRID_NOTHING_ACTIVE
    End Sub

    ''' <summary>
    ''' Replaces the grid's own key handling with the Enter-driven state machine. The loop first
    ''' finds the candidate target rows above and below the current row, and then only the key
    ''' pressed and the current state decide which candidate is used.
    ''' </summary>
    Private Sub f5_gridview_1_KeyDown(sender As Object, e As KeyEventArgs) Handles f5_gridview_1.KeyDown
        ' Nothing is done before a table is loaded. Once it is, ShowPartitionEntries always adds
        ' four rows, which the fixed loop over rows 0 to 3 depends on.
        If (f5_gridview_1.Rows.Count <= 0) Then Exit Sub
        ' Suppressing the key press stops the grid's default navigation, so only the moves chosen
        ' below take place.
        e.SuppressKeyPress = True

        Dim current_row_index As Integer = f5_gridview_1.CurrentRow.Index
        Dim current_cell_row_index As Integer = f5_gridview_1.CurrentCell.RowIndex
        Dim Key_Row_Up_Max As Integer
        Dim Key_Row_Down_Min As Integer
        Dim Key_Row_Up_Selected As Integer
        Dim Key_Row_Down_Selected As Integer
        Dim Key_Focus_Up As Integer
        Dim Key_Focus_Down As Integer
        Key_Row_Up_Max = -1
        Key_Row_Up_Selected = -1
        Key_Row_Down_Min = -1
        Key_Row_Down_Selected = -1
        Key_Focus_Up = -1
        Key_Focus_Down = -1
        Dim Key_Selection_Up As Integer
        Dim Key_Selection_Down As Integer
        Key_Selection_Up = -1
        Key_Selection_Down = -1

        ' Hidden rows (entries without a type) are skipped. Above the current row,
        ' Key_Selection_Up and Key_Row_Up_Max end up as the nearest such row and Key_Focus_Up and
        ' Key_Row_Up_Selected as the topmost; below it, the Down variables are set the other way
        ' round. For example, with current row 2 and rows 0, 1 and 3 visible, Up gives 1, Home
        ' gives 0, and Down and End give 3.
        For CurrentRowNr As Integer = 0 To 3
            ' Row visibility is reliable here because only ShowPartitionEntries hides rows, and it
            ' hides exactly those with an empty type cell.
            If f5_gridview_1.Rows(CurrentRowNr).Visible = True Then 'and exists
                If CurrentRowNr < current_row_index Then
                    Key_Selection_Up = CurrentRowNr
                    If Key_Focus_Up = -1 Then
                        Key_Focus_Up = CurrentRowNr
                    End If
                    ' The Row variables consider only rows with a non-empty type, so in FOCUS mode
                    ' a carried row is only ever swapped into the position of a real entry.
                    If f5_gridview_1.Rows(CurrentRowNr).Cells(1).Value.ToString <> "" Then
                        Key_Row_Up_Max = CurrentRowNr
                        If Key_Row_Up_Selected = -1 Then
                            Key_Row_Up_Selected = CurrentRowNr
                        End If
                    End If
                End If
                If CurrentRowNr > current_row_index Then
                    If Key_Selection_Down = -1 Then
                        Key_Selection_Down = CurrentRowNr
                    End If
                    Key_Focus_Down = CurrentRowNr
                    If f5_gridview_1.Rows(CurrentRowNr).Cells(1).Value.ToString <> "" Then
                        If Key_Row_Down_Min = -1 Then
                            Key_Row_Down_Min = CurrentRowNr
                        End If
                        Key_Row_Down_Selected = CurrentRowNr
                    End If
                End If
            End If
        Next CurrentRowNr


        ' In SELECTION mode the keys only move the highlight. In FOCUS mode the target row is
        ' selected first, and KeyControlMove then moves the carried row there.
        If e.KeyCode = Keys.Home Or e.KeyCode = Keys.PageUp Then
            If enter_key_status = GRID_SELECTION_ACTIVE Then
                If Key_Focus_Up <> -1 Then
                    ChangeGridSelection(Key_Focus_Up)
                End If
            ElseIf enter_key_status = GRID_FOCUS_ACTIVE Then
                ' Home and PageUp in FOCUS mode move the carried row straight to the topmost
                ' filled entry above it.
                If Key_Row_Up_Selected <> -1 Then
                    ChangeGridSelection(Key_Row_Up_Selected)
                    f5_gridview_1_KeyControlMove()
                End If
            End If
        End If
        If e.KeyCode = Keys.End Or e.KeyCode = Keys.PageDown Then
            If enter_key_status = GRID_SELECTION_ACTIVE Then
                If Key_Focus_Down <> -1 Then
                    ChangeGridSelection(Key_Focus_Down)
                End If
            ElseIf enter_key_status = GRID_FOCUS_ACTIVE Then
                If Key_Row_Down_Selected <> -1 Then
                    ChangeGridSelection(Key_Row_Down_Selected)
                    f5_gridview_1_KeyControlMove()
                End If
            End If
        End If
        ' Up moves by one visible row, skipping hidden empty entries, because the nearest
        ' candidate above was kept.
        If e.KeyCode = Keys.Up Then
            If enter_key_status = GRID_SELECTION_ACTIVE Then
                If Key_Selection_Up <> -1 Then
                    ChangeGridSelection(Key_Selection_Up)
                End If
            ElseIf enter_key_status = GRID_FOCUS_ACTIVE Then
                ' Key_Row_Up_Max is the nearest filled row above, so one Up press moves the
                ' carried row one filled position higher.
                If Key_Row_Up_Max <> -1 Then
                    ChangeGridSelection(Key_Row_Up_Max)
                    f5_gridview_1_KeyControlMove()
                End If
            End If
        End If
        ' Down mirrors Up by using the first visible or filled row found below the current row.
        If e.KeyCode = Keys.Down Then
            If enter_key_status = GRID_SELECTION_ACTIVE Then
                If Key_Selection_Down <> -1 Then
                    ChangeGridSelection(Key_Selection_Down)
                End If
            ElseIf enter_key_status = GRID_FOCUS_ACTIVE Then
                If Key_Row_Down_Min <> -1 Then
                    ChangeGridSelection(Key_Row_Down_Min)
                    f5_gridview_1_KeyControlMove()
                End If
            End If
        End If

        ' Acts only on the first Enter event of a press, since enter_key_hold stays True until
        ' KeyUp.
        If (e.KeyCode = Keys.Enter And enter_key_hold = False) Then
            enter_key_hold = True
            ' From NOTHING, selects the row under the current cell. The call to KeyControlUp
            ' ensures that no stale carried row remains.
            If enter_key_status = GRID_NOTHING_ACTIVE Then
                enter_key_status = GRID_SELECTION_ACTIVE
                draw_focus = False
                ChangeGridSelection(current_cell_row_index)
                f5_gridview_1_KeyControlUp()
            ElseIf enter_key_status = GRID_SELECTION_ACTIVE Then
                ' FOCUS mode is entered only on a row with a type, so an empty entry cannot be
                ' picked up.
                If (f5_gridview_1.Rows(current_row_index).Cells(1).Value.ToString <> "") Then
                    enter_key_status = GRID_FOCUS_ACTIVE
                    draw_focus = True
                    If f5_gridview_1.SelectedRows.Count > 0 Then
                        ' Repainting the selected row makes RowPostPaint add the red border now
                        ' that draw_focus is True.
                        f5_gridview_1.InvalidateRow(f5_gridview_1.SelectedRows(0).Index)
                    End If
                    f5_gridview_1_KeyControlDown()
                End If
            ElseIf enter_key_status = GRID_FOCUS_ACTIVE Then
                ' Putting the row down keeps it selected, and the repaint removes the red border
                ' now that draw_focus is False.
                enter_key_status = GRID_SELECTION_ACTIVE
                draw_focus = False
                If f5_gridview_1.SelectedRows.Count > 0 Then
                    f5_gridview_1.InvalidateRow(f5_gridview_1.SelectedRows(0).Index)
                End If
                f5_gridview_1_KeyControlUp()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Releasing Enter allows the next press to change the state again.
    ''' </summary>
    Private Sub f5_gridview_1_KeyUp(sender As Object, e As KeyEventArgs) Handles f5_gridview_1.KeyUp
        If (e.KeyCode = Keys.Enter) Then
            enter_key_hold = False
        End If
    End Sub

    ''' <summary>
    ''' Removes the grid's own dotted focus rectangle, so the red border drawn after painting is the
    ''' only marker of a picked-up row.
    ''' </summary>
    Private Sub f5_gridView_1_RowPrePaint(ByVal sender As Object, _
    ByVal e As DataGridViewRowPrePaintEventArgs) _
    Handles f5_gridview_1.RowPrePaint

        e.PaintParts = e.PaintParts And Not  _
        DataGridViewPaintParts.Focus
    End Sub

    ''' <summary>
    ''' Only rows with a type get a border, and only during a mouse drag or in FOCUS mode.
    ''' DrawRectOnGridView then draws it only if the row is also selected.
    ''' </summary>
    Private Sub GridView_1_RowPostPaint(ByVal sender As Object, _
    ByVal e As DataGridViewRowPostPaintEventArgs) _
    Handles f5_gridview_1.RowPostPaint

        If (f5_gridview_1.Rows(e.RowIndex).Cells(1).Value.ToString = "") Then Exit Sub
        If oldItem <> -1 Or draw_focus = True Then
            DrawRectOnGridView(f5_gridview_1, 1, Color.Red, e)
        End If

    End Sub

    ''' <summary>
    ''' The border spans all visible columns from the left edge of the row. Subtracting 1 from the
    ''' width and height keeps the right and bottom lines inside the row's display rectangle.
    ''' </summary>
    Public Sub DrawRectOnGridView(ByVal gridview As DataGridView, _
    ByVal line_thickness As Short, ByVal line_color As Color, _
    ByVal e As DataGridViewRowPostPaintEventArgs)

        With gridview

            If .Rows(e.RowIndex).Selected = True Then
                Dim line_width As Integer = 0
                For Each col As DataGridViewColumn In .Columns
                    If col.Visible Then line_width += col.Width
                Next
                Dim line_offset As Integer = 0
                'hier: Damit die Linien nicht irgendwie über der Zeilenkopfspalte liegen
                If .RowHeadersVisible Then line_offset += .RowHeadersWidth
                'Selektierte Zeile ermitteln
                Dim bounds_of_row As Rectangle = .GetRowDisplayRectangle(e.RowIndex, False)
                ' For example, visible columns 43 + 88 + 73 + 95 + 116 = 415 pixels wide and a
                ' 17-pixel row give a 414 × 16 rectangle starting at the row's top-left corner,
                ' since the row header is hidden here.
                Dim bounds_rect As New Rectangle(bounds_of_row.X + line_offset, bounds_of_row.Y, _
                                                 line_width - 1, bounds_of_row.Height - 1)
                ControlPaint.DrawBorder(e.Graphics, bounds_rect, _
                line_color, line_thickness, ButtonBorderStyle.Solid, _
                line_color, line_thickness, ButtonBorderStyle.Solid, _
                line_color, line_thickness, ButtonBorderStyle.Solid, _
                line_color, line_thickness, ButtonBorderStyle.Solid)

            End If
        End With
    End Sub

    ''' <summary>
    ''' Moves the selection and the current cell together, so CurrentCell.RowIndex (which KeyDown
    ''' and KeyControlMove read) always matches the highlighted row. The caller must pass an index
    ''' that exists.
    ''' </summary>
    Sub ChangeGridSelection(ByVal row_to_select As Integer)

        f5_gridview_1.ClearSelection()
        f5_gridview_1.Rows(row_to_select).Selected = True
        f5_gridview_1.CurrentCell = f5_gridview_1.Rows(row_to_select).Cells(0)

    End Sub
#End Region

    ''' <summary>
    ''' One entry per physical drive that opened successfully. PD_Name is the text shown in the
    ''' combobox through DisplayMember.
    ''' </summary>
    Public Class PhysicalDrive
        Public PhysDriveNumber As Integer
        Public PhysDriveType As UInt32
        Public PhysDriveMBR As Boolean
        Public PhysDriveLetters As New List(Of String)
        Private _physdrivename As String
        ''' <summary>
        ''' Builds the display text from the drive path prefix and number and fixed di_list pieces.
        ''' A type of 255 (set when the drive query failed) adds only di_list(1). Other types add
        ''' one of di_list(2) to (5), plus di_list(6) when no MBR was detected. Drive letters
        ''' follow; for example, C: and D: on the drive add " - C: D:". The setter ignores its
        ''' value.
        ''' </summary>
        Public Property PD_Name() As String
            Get
                Dim crypt_physicaldrive As String
                crypt_physicaldrive = form_main.CryptToString(form_main.physicaldrive_crypt)

                Dim drive_name As String

                drive_name = crypt_physicaldrive & CStr(PhysDriveNumber)
                drive_name &= form_swap.di_list.Item(0)

                If PhysDriveType = 255 Then
                    drive_name &= form_swap.di_list.Item(1)
                Else
                    Select Case PhysDriveType
                        Case 0
                            drive_name &= form_swap.di_list.Item(2)
                        Case 11
                            drive_name &= form_swap.di_list.Item(3)
                        Case 12
                            drive_name &= form_swap.di_list.Item(4)
                        Case Else
                            drive_name &= form_swap.di_list.Item(5)
                    End Select
                    If PhysDriveMBR = False Then
                        drive_name &= form_swap.di_list.Item(6)
                    End If
                End If

                drive_name &= form_swap.di_list.Item(7)
                If PhysDriveLetters.Count > 0 Then drive_name &= " - " & String.Join(" ", PhysDriveLetters)

                Return drive_name

            End Get
            Set(value As String)

            End Set
        End Property


    End Class
    ''' <summary>
    ''' Rebuilds the drive list from scratch. The buttons are reset and any open handle is closed
    ''' first, so a previously loaded table cannot be saved to a drive from the new list.
    ''' </summary>
    Private Sub f5_button_getphysical_Click(sender As System.Object, e As System.EventArgs) Handles f5_button_getphysical.Click

        ComboAndButtonsInit()
        CloseAndInvalidateHandleAndGrid()
        Me.Update()

        Dim driveno As Integer
        Dim phys_drive_to_handle As String
        Dim ph_handle As IntPtr
        Dim cbytesreturned As UInt32
        Dim dresult As Integer

        ' Drive numbers 0 to 15 are probed by path. A number that fails to open is simply skipped,
        ' so PhysDriveNumber can have gaps and differ from the list index.
        phys_drive_list.Clear()
        '------------------------------------------------------------------------------
        '                           PHYSICAL DRIVES ABFRAGEN
        '------------------------------------------------------------------------------
        For driveno = 0 To 15
            phys_drive_to_handle = form_main.CryptToString(form_main.physicaldrive_crypt) & CStr(driveno)
            ph_handle = form_main.CreateFile(phys_drive_to_handle, form_main.GENERIC_READ + form_main.GENERIC_WRITE, _
                form_main.FILE_SHARE_READ + form_main.FILE_SHARE_WRITE, IntPtr.Zero, form_main.OPEN_EXISTING, &H20000080, 0)

            ' Each probe handle is closed at the end of its loop pass. Only the load handler keeps
            ' a handle open.
            If ph_handle <> form_main.INVALID_HANDLE_VALUE Then
                '------------------------------------------------------------------------------
                'FOLGEN DIE DATENTRÄGERINFORMATIONEN
                Dim chandleinfo_buf(2000) As Byte
                Dim dinfo As UInt32
                dresult = form_main.DeviceIoControl(ph_handle, &H70000, _
                                    Nothing, 0, chandleinfo_buf, 2000, cbytesreturned, Nothing)
                ' A failed first query marks the drive with type 255, which the load handler later
                ' rejects as not ready.
                If dresult = 0 Then
                    dinfo = 255
                Else
                    dinfo = BitConverter.ToUInt32(chandleinfo_buf, 8)
                End If

                'Jetzt prüfen ob ein MBR da ist
                Dim pmbr_present As Boolean = True
                ' The MBR flag starts as True and is cleared only when this query succeeds and the
                ' first UInt32 of its result is not a multiple of 4. A failed query therefore
                ' leaves the drive treated as MBR.
                dresult = form_main.DeviceIoControl(ph_handle, &H7400C, _
                                            Nothing, 0, chandleinfo_buf, 2000, cbytesreturned, Nothing)
                If dresult <> 0 AndAlso BitConverter.ToUInt32(chandleinfo_buf, 0) Mod 4 <> 0 Then
                    pmbr_present = False
                End If

                ' Each drive's letters are filled in later by the drive-letter pass below.
                Dim newsdrive As New PhysicalDrive
                newsdrive.PhysDriveNumber = driveno
                newsdrive.PhysDriveType = dinfo
                newsdrive.PhysDriveMBR = pmbr_present
                phys_drive_list.Add(newsdrive)

                form_main.CloseHandle(ph_handle)
            End If
        Next

        '------------------------------------------------------------------------------
        '                           LOGICAL DRIVES ABFRAGEN
        '------------------------------------------------------------------------------
        For driveno = 0 To 25
            Dim disk_number As UInt32
            ' Chr(65 + n) walks the letters A to Z, giving device paths such as \\.\C: for n = 2.
            Dim log_drive_to_handle As String = CStr(Chr(65 + driveno))
            Dim log_drive As String = "\\.\" & log_drive_to_handle & ":"
            Dim cbytesreturned_log As UInt32
            Dim log_drive_handle As IntPtr
            log_drive_handle = form_main.CreateFile(log_drive, form_main.GENERIC_READ + form_main.GENERIC_WRITE, _
                form_main.FILE_SHARE_READ + form_main.FILE_SHARE_WRITE, IntPtr.Zero, form_main.OPEN_EXISTING, &H20000080, 0)
            ' Letters that cannot be opened (unused or inaccessible) are skipped.
            If log_drive_handle = form_main.INVALID_HANDLE_VALUE Then
                Continue For
            End If

            Dim chandleinfo_buf_log(128) As Byte
            dresult = form_main.DeviceIoControl(log_drive_handle, &H560000, _
                                                Nothing, 0, chandleinfo_buf_log, 128, cbytesreturned_log, Nothing)
            'EIGENTLICHER PHYSDRIVE FESTSTELLEN
            If dresult <> 0 Then
                ' The UInt32 at offset 8 of the result is compared with PhysDriveNumber. A letter
                ' whose number matches no opened drive is dropped.
                disk_number = BitConverter.ToUInt32(chandleinfo_buf_log, 8)
                Dim did As Integer = phys_drive_list.FindIndex(Function(pd As PhysicalDrive) pd.PhysDriveNumber = disk_number)
                If did > -1 Then
                    phys_drive_list.Item(did).PhysDriveLetters.Add(log_drive_to_handle & ":")
                End If
            End If

            form_main.CloseHandle(log_drive_handle)

        Next

        '------------------------------------------------------------------------------
        '                           BINDE PHYSICAL DRIVES IN COMBOBOX
        '------------------------------------------------------------------------------
        If phys_drive_list.Count > 0 Then
            ' Setting DataSource raises SelectedIndexChanged, but that handler exits early because
            ' save is still disabled at this point.
            f5_combobox.DataSource = phys_drive_list
            f5_combobox.DisplayMember = "PD_Name"
            ' The first drive is preselected, so load can be pressed straight away.
            f5_combobox.SelectedIndex = 0
            f5_button_loadtable.Enabled = True
            f5_button_savetable.Enabled = False
            SetComboBoxToolTip()
            f5_combobox.Focus()
        Else
            Dim my_message As String
            my_message = form_main.CryptToString(form_main.no_physical_drives_crypt)
            MessageBox.Show(my_message, "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If

    End Sub

    ''' <summary>
    ''' Uses SelectedIndex directly as an index into phys_drive_list. This works because the
    ''' combobox is bound to that same list.
    ''' </summary>
    Private Sub f5_button_loadtable_Click(sender As System.Object, e As System.EventArgs) Handles f5_button_loadtable.Click

        CloseAndInvalidateHandleAndGrid()

        'PHYSIKALISCHES LAUFWERK ÖFFNEN
        Dim phydrv_to_handle As String
        Dim my_message As String

        ' Drives whose first query failed, or that were found without an MBR, are refused before
        ' any handle is opened.
        If phys_drive_list(f5_combobox.SelectedIndex).PhysDriveType = 255 Then
            my_message = form_main.CryptToString(form_main.drive_not_ready_crypt)
            MessageBox.Show(my_message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        If phys_drive_list(f5_combobox.SelectedIndex).PhysDriveMBR = False Then
            my_message = form_main.CryptToString(form_main.no_MBR_crypt)
            MessageBox.Show(my_message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If

        Dim physicaldrive As String

        physicaldrive = form_main.CryptToString(form_main.physicaldrive_crypt)

        ' The handle is opened by drive number, not by list position, since numbers can skip
        ' values.
        phydrv_to_handle = physicaldrive & phys_drive_list(f5_combobox.SelectedIndex).PhysDriveNumber.ToString

        f5_groupbox_1.Text = form_main.CryptToString(form_main.f5_groupbox_1_crypt) & phydrv_to_handle

        'HANDLE OPEN ÖFFNEN
        t_handle = form_main.CreateFile(phydrv_to_handle, form_main.GENERIC_READ + form_main.GENERIC_WRITE, _
                                        form_main.FILE_SHARE_READ + form_main.FILE_SHARE_WRITE, _
                                         IntPtr.Zero, form_main.OPEN_EXISTING, _
                        &H20000080, 0)

        ' On failure t_handle is already invalid, so save stays disabled and nothing else has to
        ' be closed.
        If t_handle = form_main.INVALID_HANDLE_VALUE Then
            'handle not valid, show error
            my_message = form_main.CryptToString(form_main.could_not_open_crypt)
            MessageBox.Show(my_message & phydrv_to_handle, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End If
        '------------------------------------------------------------------------------
        '                           MBR LESEN (512 BYTES)
        '------------------------------------------------------------------------------
        'Erster Sektor Einlesen (MBR)
        Dim bytesadress As UInt32 = 0                                   'Adresse für Funktionen um zu Bytes zu kommen
        Dim readretval As Boolean                                       'Rückgabewerte von Funktionen um Fehler zu erkennen
        Dim noofbytesread As Integer                                    'In Funktionen übergeben um Anzahl gelesener Bytes zu erhalten
        Dim adress_high_bits As Integer = 0                             'In Funktion setfilepointer übergeben: Der höher signifikante Teil

        Dim setpointer_retval As UInt32

        ' Positions the handle at byte 0, so the 512-byte read below returns sector 0.
        setpointer_retval = form_main.SetFilePointer(t_handle, bytesadress, adress_high_bits, form_main.FILE_BEGIN)
        If setpointer_retval = form_main.INVALID_SET_FILE_POINTER Then
            my_message = form_main.CryptToString(form_main.setpointer_error_crypt)
            MessageBox.Show(my_message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            'Pointer bewegen ist gescheitert, es konnten keine Daten gelesen werden
            CloseAndInvalidateHandleAndGrid()
            Exit Sub
        End If

        'Lesen

        readretval = form_main.ReadFile(t_handle, form_main.data_buffer, 512, noofbytesread, Nothing)

        ' The read fills form_main.data_buffer, which ShowPartitionEntries and save both work on
        ' later. A failure closes the handle, so save cannot write back data that was never read.
        If readretval = False Then
            my_message = form_main.CryptToString(form_main.reading_of_MBR_failed_crypt)
            MessageBox.Show(my_message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            CloseAndInvalidateHandleAndGrid()
            Exit Sub
        End If

        ' When sector logging is enabled in the main form, a dump of the sector read is sent to
        ' form_main.Debug.
        If form_main.mm_logsectorsread.Checked = True Then

            Dim compl_message As String

            my_message = form_main.CryptToString(form_main.MBR_data_read_crypt)
            compl_message = my_message & vbNewLine & form_main.GetSectorDataOutputMain(form_main.data_buffer, "")
            form_main.Debug(compl_message)
        End If

        ' A sector starting with &HEB or &HE9 (the x86 jump opcodes that begin a volume boot
        ' sector) is refused as not being a partition table, and the handle is closed.
        If form_main.data_buffer(0) = &HEB Or form_main.data_buffer(0) = &HE9 Then
            my_message = form_main.CryptToString(form_main.read_sector_might_be_PBR_crypt)
            MessageBox.Show(my_message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            CloseAndInvalidateHandleAndGrid()
            Exit Sub
        End If

        ' Save is enabled only after a successful load, and load is disabled until the selection
        ' changes. Only now can the grid take the keyboard focus through Tab.
        ShowPartitionEntries()
        f5_button_loadtable.Enabled = False
        f5_button_savetable.Enabled = True
        f5_gridview_1.TabStop = True
        f5_gridview_1.Focus()
    End Sub

    ''' <summary>
    ''' Writes sector 0 back through the handle from load. Only the 64 table bytes at offset 446
    ''' change; the rest of data_buffer is written back exactly as it was read.
    ''' </summary>
    Private Sub f5_button_savetable_Click(sender As System.Object, e As System.EventArgs) Handles f5_button_savetable.Click

        If t_handle = form_main.INVALID_HANDLE_VALUE Then Exit Sub

        Dim adress_high_bits As Integer = 0                             'In Funktion setfilepointer übergeben: Der höher signifikante Teil
        Dim bytesadress As UInt32 = 0                                   'Adresse für Funktionen um zu Bytes zu kommen
        Dim noofbytesread As Integer                                    'In Funktionen übergeben um Anzahl geschriebener Bytes zu erhalten
        Dim low As UInt32                                               'Status der Bewegung des Schreib/Lesemarker

        ' The read left the file position after the first sector, so it is moved back to byte 0
        ' before writing.
        low = form_main.SetFilePointer(t_handle, bytesadress, adress_high_bits, form_main.FILE_BEGIN)
        If low = form_main.INVALID_SET_FILE_POINTER Then
            Dim my_message As String

            my_message = form_main.CryptToString(form_main.setpointer_error_crypt)
            MessageBox.Show(my_message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            'Pointer bewegen ist gescheitert
            CloseAndInvalidateHandleAndGrid()
            Exit Sub
        End If

        ' The table is first copied aside, because copying directly inside data_buffer could
        ' overwrite an entry before it has been moved.
        System.Buffer.BlockCopy(form_main.data_buffer, 446, partition_data, 0, 64)

        Dim TableOrigPos As Integer
        For TableTempPos As Integer = 0 To 3
            ' Each row's Tag holds the entry index it had when the grid was filled. For example,
            ' if the rows now hold Tags 2, 0, 1, 3, slot 0 at offset 446 receives the bytes of
            ' original entry 2 (partition_data bytes 32 to 47).
            TableOrigPos = CInt(f5_gridview_1.Rows(TableTempPos).Tag)
            System.Buffer.BlockCopy(partition_data, TableOrigPos * 16, _
                   form_main.data_buffer, 446 + (TableTempPos * 16), 16)

        Next TableTempPos

        ' When sector logging is enabled, the sector about to be written is dumped through
        ' form_main.Debug.
        If form_main.mm_logsectorsread.Checked = True Then
            Dim my_message As String
            Dim compl_message As String

            my_message = form_main.CryptToString(form_main.MBR_data_to_write_crypt)
            compl_message = my_message & vbNewLine & form_main.GetSectorDataOutputMain(form_main.data_buffer, "")
            form_main.Debug(compl_message)
        End If

        ' Always writes the full 512 bytes, so the sector is replaced as a whole. A failure closes
        ' the handle and empties the grid.
        Dim writeretval As Boolean = form_main.WriteFile(t_handle, form_main.data_buffer, 512, noofbytesread, Nothing)
        If writeretval = False Then
            Dim my_message As String

            my_message = form_main.CryptToString(form_main.write_error_crypt)
            MessageBox.Show(my_message, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)

            CloseAndInvalidateHandleAndGrid()
            Exit Sub
        End If

        Dim my_info As String
        my_info = form_main.CryptToString(form_main.write_successful_crypt)
        MessageBox.Show(my_info, "Info", MessageBoxButtons.OK, MessageBoxIcon.Information)
        ' Refilling the grid from the buffer just written resets the Tags to 0–3 for the new
        ' order, so a further reorder and save works from the current layout.
        ShowPartitionEntries()
        f5_gridview_1.Focus()
    End Sub


    ''' <summary>
    ''' Acts only while a table is loaded (save enabled). Picking another drive then closes the
    ''' handle and clears the grid, so the table cannot be written to a different drive than the one
    ''' it was read from.
    ''' </summary>
    Private Sub f5_combobox_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles f5_combobox.SelectedIndexChanged

        If f5_button_savetable.Enabled = False Then Exit Sub
        CloseAndInvalidateHandleAndGrid()
        f5_button_loadtable.Enabled = True
        f5_button_savetable.Enabled = False
        SetComboBoxToolTip()
        f5_gridview_1.TabStop = False
    End Sub

    ''' <summary>
    ''' The tooltip repeats the selected drive's full PD_Name, which may be wider than the combobox.
    ''' </summary>
    Private Sub SetComboBoxToolTip()
        f5_ToolTip.SetToolTip(f5_combobox, " " & f5_combobox.Text & " ")
    End Sub

    ''' <summary>
    ''' Fills the grid from the four 16-byte entries of the table at offset 446 of data_buffer. Byte
    ''' 0 holds the active flag (bit 128), byte 4 the type, bytes 8–11 the start sector and bytes
    ''' 12–15 the sector count.
    ''' </summary>
    Private Sub ShowPartitionEntries()

        Dim add_row() As String
        f5_gridview_1.Rows.Clear()

        ' All four rows are always added, even for empty entries, so row positions and Tags cover
        ' every table slot.
        For i = 0 To 3
            ReDim add_row(4)
            add_row(0) = ""
            add_row(1) = ""
            add_row(2) = ""
            add_row(3) = ""
            add_row(4) = ""
            add_row(0) = CStr(i)

            ' A type byte of 0 marks an unused entry. Its row keeps empty cells, which hides it
            ' and excludes it from keyboard moves and border painting.
            If form_main.data_buffer(446 + i * 16 + 4) <> 0 Then
                ' Types 5 and 15 (extended partitions in the MBR scheme) use pi_list(0) as the
                ' format text; all other types use pi_list(1). The type number is passed as the
                ' format argument.
                If form_main.data_buffer(446 + i * 16 + 4) = 5 Or form_main.data_buffer(446 + i * 16 + 4) = 15 Then
                    add_row(1) = String.Format(pi_list.Item(0), form_main.data_buffer(446 + i * 16 + 4))
                Else
                    add_row(1) = String.Format(pi_list.Item(1), form_main.data_buffer(446 + i * 16 + 4))
                End If
                ' Status is pi_list(2) when bit 128 of the entry's first byte (the active flag) is
                ' set, and pi_list(3) otherwise.
                If (form_main.data_buffer(446 + i * 16) And 128) <> 0 Then
                    add_row(2) = pi_list.Item(2)
                Else
                    add_row(2) = pi_list.Item(3)
                End If
                ' Start sector and sector count are little-endian UInt32 values. For example, the
                ' bytes 00 08 00 00 read as 2048, which is shown with the current culture's
                ' thousands separator.
                Dim startsect As UInt32 = BitConverter.ToUInt32(form_main.data_buffer, 446 + i * 16 + 8)
                Dim sectno As UInt32 = BitConverter.ToUInt32(form_main.data_buffer, 446 + i * 16 + 12)
                add_row(3) = startsect.ToString("0,0", Globalization.CultureInfo.CurrentCulture)
                add_row(4) = sectno.ToString("0,0", Globalization.CultureInfo.CurrentCulture)
            End If
            f5_gridview_1.Rows.Add(add_row)
            ' The Tag records the entry's original slot, and save uses it to put each entry back
            ' in its new position.
            f5_gridview_1.Rows(i).Tag = i
            ' Hidden rows cannot be hit by the mouse and are skipped by the keyboard loop, so only
            ' filled entries can be reordered.
            If add_row(1).ToString = "" Then
                f5_gridview_1.Rows(i).Visible = False
            End If
        Next

        ' Rows.Add leaves a row selected, so the selection is cleared to start with no highlight,
        ' as the state machine expects in NOTHING mode.
        f5_gridview_1.ClearSelection()

    End Sub
End Class
