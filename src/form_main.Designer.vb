Partial Class form_main
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.   
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FAT_Reader.form_main))
        Me.button_getdrives = New System.Windows.Forms.Button()
        Me.button_open = New System.Windows.Forms.Button()
        Me.button_close = New System.Windows.Forms.Button()
        Me.button_addtoqueue = New System.Windows.Forms.Button()
        Me.button_removefromqueue = New System.Windows.Forms.Button()
        Me.button_writetodrive = New System.Windows.Forms.Button()
        Me.label_ntres = New System.Windows.Forms.Label()
        Me.log_label = New System.Windows.Forms.Label()
        Me.textbox_1 = New System.Windows.Forms.TextBox()
        Me.groupbox_1 = New System.Windows.Forms.GroupBox()
        Me.label_status_color = New System.Windows.Forms.Label()
        Me.groupbox_2 = New System.Windows.Forms.GroupBox()
        Me.cbox_deleted_toend = New System.Windows.Forms.CheckBox()
        Me.label_del_count = New System.Windows.Forms.Label()
        Me.cbox_deleted_remove = New System.Windows.Forms.CheckBox()
        Me.groupbox_3 = New System.Windows.Forms.GroupBox()
        Me.label_long_lfn_count = New System.Windows.Forms.Label()
        Me.cbox_lfn_remove_long = New System.Windows.Forms.CheckBox()
        Me.label_short_lfn_count = New System.Windows.Forms.Label()
        Me.cbox_lfn_remove_short = New System.Windows.Forms.CheckBox()
        Me.groupbox_4 = New System.Windows.Forms.GroupBox()
        Me.label_info = New System.Windows.Forms.Label()
        Me.mainmenu_1 = New System.Windows.Forms.MainMenu(Me.components)
        Me.mm_file = New System.Windows.Forms.MenuItem()
        Me.mm_open = New System.Windows.Forms.MenuItem()
        Me.mm_open_utf8 = New System.Windows.Forms.MenuItem()
        Me.mm_open_ansi = New System.Windows.Forms.MenuItem()
        Me.mm_separator_2 = New System.Windows.Forms.MenuItem()
        Me.mm_processcommands = New System.Windows.Forms.MenuItem()
        Me.mm_save = New System.Windows.Forms.MenuItem()
        Me.mm_save_utf8 = New System.Windows.Forms.MenuItem()
        Me.mm_save_ansi = New System.Windows.Forms.MenuItem()
        Me.mm_separator_3 = New System.Windows.Forms.MenuItem()
        Me.mm_includeselections = New System.Windows.Forms.MenuItem()
        Me.mm_separator_1 = New System.Windows.Forms.MenuItem()
        Me.mm_quit = New System.Windows.Forms.MenuItem()
        Me.mm_settings = New System.Windows.Forms.MenuItem()
        Me.mm_simplemode = New System.Windows.Forms.MenuItem()
        Me.mm_professionalmode = New System.Windows.Forms.MenuItem()
        Me.mm_separator_4 = New System.Windows.Forms.MenuItem()
        Me.mm_sorting_options = New System.Windows.Forms.MenuItem()
        Me.mm_folders_first = New System.Windows.Forms.MenuItem()
        Me.mm_files_first = New System.Windows.Forms.MenuItem()
        Me.mm_folders_files_mixed = New System.Windows.Forms.MenuItem()
        Me.mm_separator_7 = New System.Windows.Forms.MenuItem()
        Me.mm_no_sort_folders = New System.Windows.Forms.MenuItem()
        Me.mm_no_sort_files = New System.Windows.Forms.MenuItem()
        Me.mm_separator_6 = New System.Windows.Forms.MenuItem()
        Me.mm_activatewrite = New System.Windows.Forms.MenuItem()
        Me.mm_recurse = New System.Windows.Forms.MenuItem()
        Me.mm_addsubdirs = New System.Windows.Forms.MenuItem()
        Me.mm_removesubdirs = New System.Windows.Forms.MenuItem()
        Me.mm_clear = New System.Windows.Forms.MenuItem()
        Me.mm_emptyqueue = New System.Windows.Forms.MenuItem()
        Me.mm_debug = New System.Windows.Forms.MenuItem()
        Me.mm_begindebug = New System.Windows.Forms.MenuItem()
        Me.mm_enddebug = New System.Windows.Forms.MenuItem()
        Me.mm_separator_5 = New System.Windows.Forms.MenuItem()
        Me.mm_extraloggingoptions = New System.Windows.Forms.MenuItem()
        Me.mm_logdriveinfo = New System.Windows.Forms.MenuItem()
        Me.mm_logsectorsread = New System.Windows.Forms.MenuItem()
        Me.mm_logsectorswrite = New System.Windows.Forms.MenuItem()
        Me.mm_loglistloading = New System.Windows.Forms.MenuItem()
        Me.mm_swap = New System.Windows.Forms.MenuItem()
        Me.mm_info = New System.Windows.Forms.MenuItem()
        Me.ofd_main = New System.Windows.Forms.OpenFileDialog()
        Me.sfd_main = New System.Windows.Forms.SaveFileDialog()
        Me.log_timer = New System.Windows.Forms.Timer(Me.components)
        Me.grid_timer = New System.Windows.Forms.Timer(Me.components)
        Me.tooltip = New System.Windows.Forms.ToolTip(Me.components)
        Me.key_timer = New System.Windows.Forms.Timer(Me.components)
        Me.combobox = New FAT_Reader.form_main.ComboBoxReadOnly()
        Me.gridview_1 = New FAT_Reader.form_main.GridViewDB()
        Me.groupbox_1.SuspendLayout()
        Me.groupbox_2.SuspendLayout()
        Me.groupbox_3.SuspendLayout()
        Me.groupbox_4.SuspendLayout()
        CType(Me.gridview_1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'button_getdrives
        '
        Me.button_getdrives.Location = New System.Drawing.Point(12, 4)
        Me.button_getdrives.Name = "button_getdrives"
        Me.button_getdrives.Size = New System.Drawing.Size(78, 23)
        Me.button_getdrives.TabIndex = 0
        Me.button_getdrives.Text = "Get Drives"
        Me.button_getdrives.UseVisualStyleBackColor = True
        '
        'button_open
        '
        Me.button_open.Location = New System.Drawing.Point(105, 4)
        Me.button_open.Name = "button_open"
        Me.button_open.Size = New System.Drawing.Size(53, 23)
        Me.button_open.TabIndex = 2
        Me.button_open.Text = "Open"
        Me.button_open.UseVisualStyleBackColor = True
        '
        'button_close
        '
        Me.button_close.Location = New System.Drawing.Point(105, 31)
        Me.button_close.Name = "button_close"
        Me.button_close.Size = New System.Drawing.Size(53, 23)
        Me.button_close.TabIndex = 3
        Me.button_close.Text = "Close"
        Me.button_close.UseVisualStyleBackColor = True
        '
        'button_addtoqueue
        '
        Me.button_addtoqueue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.button_addtoqueue.Location = New System.Drawing.Point(173, 4)
        Me.button_addtoqueue.Name = "button_addtoqueue"
        Me.button_addtoqueue.Size = New System.Drawing.Size(129, 23)
        Me.button_addtoqueue.TabIndex = 4
        Me.button_addtoqueue.Text = "Add To Queue"
        Me.button_addtoqueue.UseVisualStyleBackColor = True
        '
        'button_removefromqueue
        '
        Me.button_removefromqueue.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.button_removefromqueue.Location = New System.Drawing.Point(173, 31)
        Me.button_removefromqueue.Name = "button_removefromqueue"
        Me.button_removefromqueue.Size = New System.Drawing.Size(129, 23)
        Me.button_removefromqueue.TabIndex = 5
        Me.button_removefromqueue.Text = "Remove From Queue"
        Me.button_removefromqueue.UseVisualStyleBackColor = True
        '
        'button_writetodrive
        '
        Me.button_writetodrive.Location = New System.Drawing.Point(317, 31)
        Me.button_writetodrive.Name = "button_writetodrive"
        Me.button_writetodrive.Size = New System.Drawing.Size(129, 23)
        Me.button_writetodrive.TabIndex = 6
        Me.button_writetodrive.Text = "Write Data To Drive"
        Me.button_writetodrive.UseVisualStyleBackColor = True
        '
        'label_ntres
        '
        Me.label_ntres.BackColor = System.Drawing.Color.Transparent
        Me.label_ntres.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.label_ntres.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_ntres.ForeColor = System.Drawing.Color.Black
        Me.label_ntres.Location = New System.Drawing.Point(317, 4)
        Me.label_ntres.Name = "label_ntres"
        Me.label_ntres.Size = New System.Drawing.Size(108, 23)
        Me.label_ntres.TabIndex = 7
        Me.label_ntres.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.label_ntres.Visible = False
        '
        'log_label
        '
        Me.log_label.BackColor = System.Drawing.Color.FromArgb(CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer), CType(CType(224, Byte), Integer))
        Me.log_label.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.log_label.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.log_label.ForeColor = System.Drawing.Color.Black
        Me.log_label.Location = New System.Drawing.Point(441, 4)
        Me.log_label.Name = "log_label"
        Me.log_label.Size = New System.Drawing.Size(47, row_height)
        Me.log_label.TabIndex = 8
        Me.log_label.Text = "Logging" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10)
        Me.log_label.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        Me.log_label.Visible = False
        '
        'textbox_1
        '
        Me.textbox_1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.textbox_1.BackColor = System.Drawing.Color.White
        Me.textbox_1.Location = New System.Drawing.Point(12, 60)
        Me.textbox_1.Name = "textbox_1"
        Me.textbox_1.ReadOnly = True
        Me.textbox_1.Size = New System.Drawing.Size(478, 20)
        Me.textbox_1.TabIndex = 9
        Me.textbox_1.WordWrap = False
        '
        'groupbox_1
        '
        Me.groupbox_1.Controls.Add(Me.label_status_color)
        Me.groupbox_1.Location = New System.Drawing.Point(12, 88)
        Me.groupbox_1.Name = "groupbox_1"
        Me.groupbox_1.Size = New System.Drawing.Size(169, 44)
        Me.groupbox_1.TabIndex = 11
        Me.groupbox_1.TabStop = False
        Me.groupbox_1.Text = "Queue Status"
        '
        'label_status_color
        '
        Me.label_status_color.BackColor = System.Drawing.Color.DarkGray
        Me.label_status_color.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.label_status_color.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.label_status_color.ForeColor = System.Drawing.Color.White
        Me.label_status_color.Location = New System.Drawing.Point(9, 16)
        Me.label_status_color.Name = "label_status_color"
        Me.label_status_color.Size = New System.Drawing.Size(150, API_ERROR_WRITE_PROTECTED)
        Me.label_status_color.TabIndex = 0
        Me.label_status_color.Text = "Not Stored"
        Me.label_status_color.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'groupbox_2
        '
        Me.groupbox_2.Controls.Add(Me.cbox_deleted_toend)
        Me.groupbox_2.Controls.Add(Me.label_del_count)
        Me.groupbox_2.Controls.Add(Me.cbox_deleted_remove)
        Me.groupbox_2.Location = New System.Drawing.Point(12, 138)
        Me.groupbox_2.Name = "groupbox_2"
        Me.groupbox_2.Size = New System.Drawing.Size(169, 72)
        Me.groupbox_2.TabIndex = 12
        Me.groupbox_2.TabStop = False
        Me.groupbox_2.Text = "Deleted Entries"
        '
        'cbox_deleted_toend
        '
        Me.cbox_deleted_toend.AutoSize = True
        Me.cbox_deleted_toend.Location = New System.Drawing.Point(9, 49)
        Me.cbox_deleted_toend.Name = "cbox_deleted_toend"
        Me.cbox_deleted_toend.Size = New System.Drawing.Size(126, row_height)
        Me.cbox_deleted_toend.TabIndex = 2
        Me.cbox_deleted_toend.Text = "Move Entries To End"
        Me.cbox_deleted_toend.UseVisualStyleBackColor = True
        '
        'label_del_count
        '
        Me.label_del_count.AutoSize = True
        Me.label_del_count.Location = New System.Drawing.Point(26, 16)
        Me.label_del_count.Margin = New System.Windows.Forms.Padding(0)
        Me.label_del_count.Name = "label_del_count"
        Me.label_del_count.Size = New System.Drawing.Size(40, 13)
        Me.label_del_count.TabIndex = 0
        Me.label_del_count.Text = "Found:"
        '
        'cbox_deleted_remove
        '
        Me.cbox_deleted_remove.AutoSize = True
        Me.cbox_deleted_remove.Location = New System.Drawing.Point(9, 33)
        Me.cbox_deleted_remove.Name = "cbox_deleted_remove"
        Me.cbox_deleted_remove.Size = New System.Drawing.Size(101, row_height)
        Me.cbox_deleted_remove.TabIndex = 1
        Me.cbox_deleted_remove.Text = "Remove Entries"
        Me.cbox_deleted_remove.UseVisualStyleBackColor = True
        '
        'groupbox_3
        '
        Me.groupbox_3.Controls.Add(Me.label_long_lfn_count)
        Me.groupbox_3.Controls.Add(Me.cbox_lfn_remove_long)
        Me.groupbox_3.Controls.Add(Me.label_short_lfn_count)
        Me.groupbox_3.Controls.Add(Me.cbox_lfn_remove_short)
        Me.groupbox_3.Location = New System.Drawing.Point(12, 215)
        Me.groupbox_3.Name = "groupbox_3"
        Me.groupbox_3.Size = New System.Drawing.Size(169, 89)
        Me.groupbox_3.TabIndex = 13
        Me.groupbox_3.TabStop = False
        Me.groupbox_3.Text = "LFN Entries"
        '
        'label_long_lfn_count
        '
        Me.label_long_lfn_count.AutoSize = True
        Me.label_long_lfn_count.Location = New System.Drawing.Point(26, 32)
        Me.label_long_lfn_count.Margin = New System.Windows.Forms.Padding(0)
        Me.label_long_lfn_count.Name = "label_long_lfn_count"
        Me.label_long_lfn_count.Size = New System.Drawing.Size(88, 13)
        Me.label_long_lfn_count.TabIndex = 1
        Me.label_long_lfn_count.Text = "Real LFN Found:"
        '
        'cbox_lfn_remove_long
        '
        Me.cbox_lfn_remove_long.AutoSize = True
        Me.cbox_lfn_remove_long.Location = New System.Drawing.Point(9, 65)
        Me.cbox_lfn_remove_long.Name = "cbox_lfn_remove_long"
        Me.cbox_lfn_remove_long.Size = New System.Drawing.Size(114, row_height)
        Me.cbox_lfn_remove_long.TabIndex = 3
        Me.cbox_lfn_remove_long.Text = "Remove Real LFN"
        Me.cbox_lfn_remove_long.UseVisualStyleBackColor = True
        '
        'label_short_lfn_count
        '
        Me.label_short_lfn_count.AutoSize = True
        Me.label_short_lfn_count.Location = New System.Drawing.Point(26, 16)
        Me.label_short_lfn_count.Margin = New System.Windows.Forms.Padding(0)
        Me.label_short_lfn_count.Name = "label_short_lfn_count"
        Me.label_short_lfn_count.Size = New System.Drawing.Size(81, 13)
        Me.label_short_lfn_count.TabIndex = 0
        Me.label_short_lfn_count.Text = "8.3 LFN Found:"
        '
        'cbox_lfn_remove_short
        '
        Me.cbox_lfn_remove_short.AutoSize = True
        Me.cbox_lfn_remove_short.Location = New System.Drawing.Point(9, 49)
        Me.cbox_lfn_remove_short.Name = "cbox_lfn_remove_short"
        Me.cbox_lfn_remove_short.Size = New System.Drawing.Size(107, row_height)
        Me.cbox_lfn_remove_short.TabIndex = 2
        Me.cbox_lfn_remove_short.Text = "Remove 8.3 LFN"
        Me.cbox_lfn_remove_short.UseVisualStyleBackColor = True
        '
        'groupbox_4
        '
        Me.groupbox_4.Controls.Add(Me.label_info)
        Me.groupbox_4.Location = New System.Drawing.Point(12, 138)
        Me.groupbox_4.Name = "groupbox_4"
        Me.groupbox_4.Size = New System.Drawing.Size(169, 166)
        Me.groupbox_4.TabIndex = 14
        Me.groupbox_4.TabStop = False
        '
        'label_info
        '
        Me.label_info.AutoSize = True
        Me.label_info.Location = New System.Drawing.Point(6, 12)
        Me.label_info.Name = "label_info"
        Me.label_info.Size = New System.Drawing.Size(0, 13)
        Me.label_info.TabIndex = 0
        Me.label_info.Tag = ""
        '
        'mainmenu_1
        '
        Me.mainmenu_1.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mm_file, Me.mm_settings, Me.mm_recurse, Me.mm_clear, Me.mm_debug, Me.mm_swap, Me.mm_info})
        '
        'mm_file
        '
        Me.mm_file.Index = 0
        Me.mm_file.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mm_open, Me.mm_save, Me.mm_separator_1, Me.mm_quit})
        Me.mm_file.Text = "&File"
        '
        'mm_open
        '
        Me.mm_open.Index = 0
        Me.mm_open.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mm_open_utf8, Me.mm_open_ansi, Me.mm_separator_2, Me.mm_processcommands})
        Me.mm_open.Text = "&Load Queue List"
        '
        'mm_open_utf8
        '
        Me.mm_open_utf8.Index = 0
        Me.mm_open_utf8.Text = "&UTF-8 Encoding / Long Filenames"
        '
        'mm_open_ansi
        '
        Me.mm_open_ansi.Index = 1
        Me.mm_open_ansi.Text = ""
        '
        'mm_separator_2
        '
        Me.mm_separator_2.Index = 2
        Me.mm_separator_2.Text = "-"
        '
        'mm_processcommands
        '
        Me.mm_processcommands.Index = 3
        Me.mm_processcommands.Text = "&Process Checkbox Commands"
        '
        'mm_save
        '
        Me.mm_save.Index = 1
        Me.mm_save.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mm_save_utf8, Me.mm_save_ansi, Me.mm_separator_3, Me.mm_includeselections})
        Me.mm_save.Text = "&Save Queue List"
        '
        'mm_save_utf8
        '
        Me.mm_save_utf8.Index = 0
        Me.mm_save_utf8.Text = "&UTF-8 Encoding / Long Filenames"
        '
        'mm_save_ansi
        '
        Me.mm_save_ansi.Index = 1
        Me.mm_save_ansi.Text = ""
        '
        'mm_separator_3
        '
        Me.mm_separator_3.Index = 2
        Me.mm_separator_3.Text = "-"
        '
        'mm_includeselections
        '
        Me.mm_includeselections.Index = 3
        Me.mm_includeselections.Text = "&Include Checkbox Selections"
        '
        'mm_separator_1
        '
        Me.mm_separator_1.Index = 2
        Me.mm_separator_1.Text = "-"
        '
        'mm_quit
        '
        Me.mm_quit.Index = 3
        Me.mm_quit.Text = "&Quit"
        '
        'mm_settings
        '
        Me.mm_settings.Index = 1
        Me.mm_settings.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mm_simplemode, Me.mm_professionalmode, Me.mm_separator_4, Me.mm_sorting_options, Me.mm_separator_6, Me.mm_activatewrite})
        Me.mm_settings.Text = "&Settings"
        '
        'mm_simplemode
        '
        Me.mm_simplemode.Checked = True
        Me.mm_simplemode.Index = 0
        Me.mm_simplemode.Text = "&Simple Mode"
        '
        'mm_professionalmode
        '
        Me.mm_professionalmode.Index = 1
        Me.mm_professionalmode.Text = "&Professional Mode"
        '
        'mm_separator_4
        '
        Me.mm_separator_4.Index = 2
        Me.mm_separator_4.Text = "-"
        '
        'mm_sorting_options
        '
        Me.mm_sorting_options.Index = 3
        Me.mm_sorting_options.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mm_folders_first, Me.mm_files_first, Me.mm_folders_files_mixed, Me.mm_separator_7, Me.mm_no_sort_folders, Me.mm_no_sort_files})
        Me.mm_sorting_options.Text = "Sorting &Options"
        '
        'mm_folders_first
        '
        Me.mm_folders_first.Index = 0
        Me.mm_folders_first.Text = "&Directory Entries On Top"
        '
        'mm_files_first
        '
        Me.mm_files_first.Index = 1
        Me.mm_files_first.Text = "&File Entries On Top"
        '
        'mm_folders_files_mixed
        '
        Me.mm_folders_files_mixed.Checked = True
        Me.mm_folders_files_mixed.Index = 2
        Me.mm_folders_files_mixed.Text = "Directory && File Entries &Mixed"
        '
        'mm_separator_7
        '
        Me.mm_separator_7.Index = 3
        Me.mm_separator_7.Text = "-"
        '
        'mm_no_sort_folders
        '
        Me.mm_no_sort_folders.Enabled = False
        Me.mm_no_sort_folders.Index = 4
        Me.mm_no_sort_folders.Text = "Don't Sort &Directory Entries"
        '
        'mm_no_sort_files
        '
        Me.mm_no_sort_files.Enabled = False
        Me.mm_no_sort_files.Index = 5
        Me.mm_no_sort_files.Text = "Don't Sort &File Entries"
        '
        'mm_separator_6
        '
        Me.mm_separator_6.Index = 4
        Me.mm_separator_6.Text = "-"
        '
        'mm_activatewrite
        '
        Me.mm_activatewrite.Index = 5
        Me.mm_activatewrite.Text = "&Activate Disk Write"
        '
        'mm_recurse
        '
        Me.mm_recurse.Index = 2
        Me.mm_recurse.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mm_addsubdirs, Me.mm_removesubdirs})
        Me.mm_recurse.Text = "&Recurse"
        Me.mm_recurse.Visible = False
        '
        'mm_addsubdirs
        '
        Me.mm_addsubdirs.Index = 0
        Me.mm_addsubdirs.Text = "&Add Subdirectories"
        '
        'mm_removesubdirs
        '
        Me.mm_removesubdirs.Index = 1
        Me.mm_removesubdirs.Text = "&Remove Subdirectories"
        '
        'mm_clear
        '
        Me.mm_clear.Index = 3
        Me.mm_clear.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mm_emptyqueue})
        Me.mm_clear.Text = "&Clear"
        '
        'mm_emptyqueue
        '
        Me.mm_emptyqueue.Index = 0
        Me.mm_emptyqueue.Text = "&Empty Queue"
        '
        'mm_debug
        '
        Me.mm_debug.Index = 4
        Me.mm_debug.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mm_begindebug, Me.mm_enddebug, Me.mm_separator_5, Me.mm_extraloggingoptions})
        Me.mm_debug.RadioCheck = True
        Me.mm_debug.Text = "&Debug"
        '
        'mm_begindebug
        '
        Me.mm_begindebug.Index = 0
        Me.mm_begindebug.Text = "&Begin Logging"
        '
        'mm_enddebug
        '
        Me.mm_enddebug.Index = 1
        Me.mm_enddebug.Text = "&End Logging"
        '
        'mm_separator_5
        '
        Me.mm_separator_5.Index = 2
        Me.mm_separator_5.Text = "-"
        '
        'mm_extraloggingoptions
        '
        Me.mm_extraloggingoptions.Index = 3
        Me.mm_extraloggingoptions.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.mm_logdriveinfo, Me.mm_logsectorsread, Me.mm_logsectorswrite, Me.mm_loglistloading})
        Me.mm_extraloggingoptions.Text = "Extra Logging &Options"
        '
        'mm_logdriveinfo
        '
        Me.mm_logdriveinfo.Index = 0
        Me.mm_logdriveinfo.Text = "Log Drive &Info"
        '
        'mm_logsectorsread
        '
        Me.mm_logsectorsread.Index = 1
        Me.mm_logsectorsread.Text = "Log Sectors &Read"
        '
        'mm_logsectorswrite
        '
        Me.mm_logsectorswrite.Index = 2
        Me.mm_logsectorswrite.Text = "Log Sectors To &Write"
        '
        'mm_loglistloading
        '
        Me.mm_loglistloading.Index = 3
        Me.mm_loglistloading.Text = "Log Queue List &Loading"
        '
        'mm_swap
        '
        Me.mm_swap.Index = 5
        Me.mm_swap.Text = "&Partition Swap"
        Me.mm_swap.Visible = False
        '
        'mm_info
        '
        Me.mm_info.Index = 6
        Me.mm_info.Text = "&About"
        '
        'ofd_main
        '
        Me.ofd_main.FileName = "OpenFileDialog1"
        '
        'log_timer
        '
        Me.log_timer.Interval = 500
        '
        'grid_timer
        '
        Me.grid_timer.Interval = 66
        '
        'key_timer
        '
        Me.key_timer.Interval = 290
        '
        'combobox
        '
        Me.combobox.FormattingEnabled = True
        Me.combobox.Location = New System.Drawing.Point(12, 33)
        Me.combobox.Name = "combobox"
        Me.combobox.Size = New System.Drawing.Size(79, API_ERROR_DEVICE_NOT_READY)
        Me.combobox.TabIndex = 1
        Me.combobox.Text = "Drives"
        '
        'gridview_1
        '
        Me.gridview_1.AllowUserToAddRows = False
        Me.gridview_1.AllowUserToDeleteRows = False
        Me.gridview_1.AllowUserToResizeRows = False
        Me.gridview_1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gridview_1.ClipboardCopyMode = System.Windows.Forms.DataGridViewClipboardCopyMode.Disable
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.gridview_1.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.gridview_1.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.gridview_1.Location = New System.Drawing.Point(191, 87)
        Me.gridview_1.MultiSelect = False
        Me.gridview_1.Name = "gridview_1"
        Me.gridview_1.ReadOnly = True
        Me.gridview_1.RowHeadersVisible = False
        Me.gridview_1.RowHeadersWidth = 20
        Me.gridview_1.RowTemplate.Height = row_height
        Me.gridview_1.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.gridview_1.ShowCellToolTips = False
        Me.gridview_1.Size = New System.Drawing.Size(grid_width_init, 223)
        Me.gridview_1.TabIndex = 10
        '
        'form_main
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(96.0!, 96.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Dpi
        Me.ClientSize = New System.Drawing.Size(500, 317)
        Me.Controls.Add(Me.button_getdrives)
        Me.Controls.Add(Me.combobox)
        Me.Controls.Add(Me.button_open)
        Me.Controls.Add(Me.button_close)
        Me.Controls.Add(Me.button_addtoqueue)
        Me.Controls.Add(Me.button_removefromqueue)
        Me.Controls.Add(Me.button_writetodrive)
        Me.Controls.Add(Me.label_ntres)
        Me.Controls.Add(Me.log_label)
        Me.Controls.Add(Me.textbox_1)
        Me.Controls.Add(Me.groupbox_1)
        Me.Controls.Add(Me.groupbox_2)
        Me.Controls.Add(Me.groupbox_3)
        Me.Controls.Add(Me.groupbox_4)
        Me.Controls.Add(Me.gridview_1)
        Me.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Menu = Me.mainmenu_1
        Me.Name = "form_main"
        Me.ShowInTaskbar = False
        Me.Tag = ""
        Me.Text = "FAT Reader"
        Me.groupbox_1.ResumeLayout(False)
        Me.groupbox_2.ResumeLayout(False)
        Me.groupbox_2.PerformLayout()
        Me.groupbox_3.ResumeLayout(False)
        Me.groupbox_3.PerformLayout()
        Me.groupbox_4.ResumeLayout(False)
        Me.groupbox_4.PerformLayout()
        CType(Me.gridview_1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
