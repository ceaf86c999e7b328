' Declares the main window's controls, menu items, file dialogs and timer as Friend WithEvents
' fields of the form class. These give the rest of the class typed references to each object and
' let its methods bind to their events with Handles clauses. Only the fields appear here: nothing
' in these lines creates or lays out the objects, so each field stays Nothing until an instance is
' assigned to it.
Option Strict On ' Force strict data type casting rules
Option Explicit On ' Force variable declaration

Partial Public Class form_main
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "


    ''' <summary>
    ''' Because each field is WithEvents, assigning a new object to it detaches Handles-bound
    ''' handlers from the old object and attaches them to the new one, so replacing a control at run
    ''' time keeps its event wiring.
    ''' </summary>
    Friend WithEvents button_getdrives As System.Windows.Forms.Button
    ''' <summary>
    ''' The type is qualified through form_main itself, so ComboBoxReadOnly is a class nested inside
    ''' this form rather than a stock control; renaming or moving that nested class breaks this
    ''' declaration.
    ''' </summary>
    Friend WithEvents combobox As FAT_Reader.form_main.ComboBoxReadOnly
    Friend WithEvents button_open As System.Windows.Forms.Button
    Friend WithEvents button_close As System.Windows.Forms.Button
    Friend WithEvents button_addtoqueue As System.Windows.Forms.Button
    Friend WithEvents button_removefromqueue As System.Windows.Forms.Button
    Friend WithEvents button_writetodrive As System.Windows.Forms.Button
    Friend WithEvents label_ntres As System.Windows.Forms.Label
    Friend WithEvents log_label As System.Windows.Forms.Label
    Friend WithEvents textbox_1 As System.Windows.Forms.TextBox
    Friend WithEvents groupbox_1 As System.Windows.Forms.GroupBox
    Friend WithEvents label_status_color As System.Windows.Forms.Label
    Friend WithEvents groupbox_2 As System.Windows.Forms.GroupBox
    Friend WithEvents label_del_count As System.Windows.Forms.Label
    Friend WithEvents cbox_deleted_remove As System.Windows.Forms.CheckBox
    Friend WithEvents cbox_deleted_toend As System.Windows.Forms.CheckBox
    Friend WithEvents groupbox_3 As System.Windows.Forms.GroupBox
    Friend WithEvents label_short_lfn_count As System.Windows.Forms.Label
    Friend WithEvents label_long_lfn_count As System.Windows.Forms.Label
    Friend WithEvents cbox_lfn_remove_short As System.Windows.Forms.CheckBox
    Friend WithEvents cbox_lfn_remove_long As System.Windows.Forms.CheckBox
    Friend WithEvents groupbox_4 As System.Windows.Forms.GroupBox
    Friend WithEvents label_info As System.Windows.Forms.Label
    ''' <summary>
    ''' GridViewDB is likewise declared inside form_main, so any members used on this field beyond
    ''' those of its base type come from that nested class.
    ''' </summary>
    Friend WithEvents gridview_1 As FAT_Reader.form_main.GridViewDB
    Friend WithEvents cbox_recurse As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' MainMenu and MenuItem are the older Windows Forms menu classes. Every mm_ field below is a
    ''' MenuItem, including the separator entries, so they share one type and one event model.
    ''' </summary>
    Friend WithEvents mainmenu_1 As System.Windows.Forms.MainMenu
    Friend WithEvents mm_file As System.Windows.Forms.MenuItem
    Friend WithEvents mm_open As System.Windows.Forms.MenuItem
    Friend WithEvents mm_save As System.Windows.Forms.MenuItem
    Friend WithEvents mm_separator_1 As System.Windows.Forms.MenuItem
    Friend WithEvents mm_quit As System.Windows.Forms.MenuItem
    Friend WithEvents mm_open_utf8 As System.Windows.Forms.MenuItem
    Friend WithEvents mm_open_ansi As System.Windows.Forms.MenuItem
    Friend WithEvents mm_separator_2 As System.Windows.Forms.MenuItem
    Friend WithEvents mm_processcommands As System.Windows.Forms.MenuItem
    Friend WithEvents mm_save_utf8 As System.Windows.Forms.MenuItem
    Friend WithEvents mm_save_ansi As System.Windows.Forms.MenuItem
    Friend WithEvents mm_separator_3 As System.Windows.Forms.MenuItem
    Friend WithEvents mm_includeselections As System.Windows.Forms.MenuItem
    Friend WithEvents mm_settings As System.Windows.Forms.MenuItem
    Friend WithEvents mm_simplemode As System.Windows.Forms.MenuItem
    Friend WithEvents mm_professionalmode As System.Windows.Forms.MenuItem
    Friend WithEvents mm_separator_4 As System.Windows.Forms.MenuItem
    Friend WithEvents mm_sorting_options As System.Windows.Forms.MenuItem
    Friend WithEvents mm_folders_first As System.Windows.Forms.MenuItem
    Friend WithEvents mm_files_first As System.Windows.Forms.MenuItem
    Friend WithEvents mm_folders_files_mixed As System.Windows.Forms.MenuItem
    Friend WithEvents mm_separator_7 As System.Windows.Forms.MenuItem
    Friend WithEvents mm_no_sort_folders As System.Windows.Forms.MenuItem
    Friend WithEvents mm_no_sort_files As System.Windows.Forms.MenuItem
    Friend WithEvents mm_separator_6 As System.Windows.Forms.MenuItem
    Friend WithEvents mm_activatewrite As System.Windows.Forms.MenuItem
    Friend WithEvents mm_recurse As System.Windows.Forms.MenuItem
    Friend WithEvents mm_addsubdirs As System.Windows.Forms.MenuItem
    Friend WithEvents mm_removesubdirs As System.Windows.Forms.MenuItem
    Friend WithEvents mm_clear As System.Windows.Forms.MenuItem
    Friend WithEvents mm_emptyqueue As System.Windows.Forms.MenuItem
    ''' <summary>
    ''' Each dialog is one long-lived field reused for every open or save. Properties such as the
    ''' chosen file name therefore carry over from one use to the next unless code resets them.
    ''' </summary>
    Friend WithEvents ofd_main As System.Windows.Forms.OpenFileDialog
    Friend WithEvents sfd_main As System.Windows.Forms.SaveFileDialog
    ''' <summary>
    ''' A System.Windows.Forms.Timer raises Tick on the UI thread, so its handler can update
    ''' controls such as log_label without Invoke, and it fires only while the form's message loop
    ''' is running.
    ''' </summary>
    Friend WithEvents log_timer As System.Windows.Forms.Timer
    Friend WithEvents mm_debug As System.Windows.Forms.MenuItem
    Friend WithEvents mm_begindebug As System.Windows.Forms.MenuItem
    Friend WithEvents mm_enddebug As System.Windows.Forms.MenuItem
    Friend WithEvents mm_separator_5 As System.Windows.Forms.MenuItem
    Friend WithEvents mm_extraloggingoptions As System.Windows.Forms.MenuItem

#End Region

End Class
