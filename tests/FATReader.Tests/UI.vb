Imports System.Reflection
Imports System.Threading

''' <summary>
''' Runs the program's forms on one UI thread for all tests, as the program runs them on its own,
''' and answers the modal dialogs they open.
''' </summary>
Public Module UI

    Private invoker As Control

    ''' <summary>
    ''' Runs action on the UI thread; its exceptions come back to the caller.
    ''' </summary>
    Public Sub Run(ByVal action As Action)
        If invoker Is Nothing Then
            Dim ready As New ManualResetEvent(False)
            Dim t As New Thread(Sub()
                                    invoker = New Control()
                                    invoker.CreateControl()
                                    ready.Set()
                                    Application.Run()
                                End Sub)
            t.IsBackground = True
            t.SetApartmentState(ApartmentState.STA)
            t.Start()
            ready.WaitOne()
        End If
        Dim failure As Exception = Nothing
        invoker.Invoke(New MethodInvoker(Sub()
                                             Try
                                                 action()
                                             Catch ex As Exception
                                                 failure = ex
                                             End Try
                                         End Sub))
        If failure IsNot Nothing Then Throw New Exception("on the UI thread: " & failure.Message, failure)
    End Sub

    ''' <summary>
    ''' A new main window, shown as the program shows it at start (its default instance).
    ''' </summary>
    Public Function NewMain() As FAT_Reader.form_main
        Dim f As FAT_Reader.form_main = Nothing
        Run(Sub()
                FAT_Reader.My.MyProject.Forms.form_main = Nothing
                f = FAT_Reader.My.MyProject.Forms.form_main
                f.Show()
                Application.DoEvents()
            End Sub)
        Return f
    End Function

    ''' <summary>
    ''' Runs action on the UI thread. Each modal dialog it opens is handed to answer, which must
    ''' close it; a MessageBox is given to answer as its text. Returns what each dialog showed:
    ''' a MessageBox's text, or another dialog's name.
    ''' </summary>
    Public Function Dialogs(ByVal action As Action, ByVal answer As Func(Of Form, String, DialogResult)) As List(Of String)
        Dim shown As New List(Of String)
        Run(Sub()
                Dim handled As New HashSet(Of Form)
                Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
                AddHandler timer.Tick, Sub()
                                           For Each f As Form In Application.OpenForms.Cast(Of Form)().ToList()
                                               If f.Visible AndAlso f.Modal AndAlso Not handled.Contains(f) Then
                                                   handled.Add(f)
                                                   Dim text As String = MessageText(f)
                                                   shown.Add(If(text, f.Name))
                                                   Dim r = answer(f, text)
                                                   If text IsNot Nothing Then f.DialogResult = r
                                               End If
                                           Next
                                       End Sub
                timer.Start()
                Try
                    action()
                Finally
                    timer.Stop()
                    timer.Dispose()
                End Try
            End Sub)
        Return shown
    End Function

    ''' <summary>
    ''' As Dialogs, answering every MessageBox with OK.
    ''' </summary>
    Public Function Messages(ByVal action As Action) As List(Of String)
        Return Dialogs(action, Function(f, text) DialogResult.OK)
    End Function

    ''' <summary>
    ''' As Dialogs: a file dialog gets file typed into it and its Open or Save button pressed, the
    ''' MessageBoxes get replies in turn (then OK), other dialogs are left to close themselves.
    ''' </summary>
    Public Function WithFile(ByVal action As Action, ByVal dialog As FileDialog, ByVal file As String, ParamArray replies() As DialogResult) As List(Of String)
        Dim n As Integer = 0
        Return Dialogs(action, Function(d, text)
                                   If text IsNot Nothing Then
                                       n += 1
                                       Return If(n <= replies.Length, replies(n - 1), DialogResult.OK)
                                   End If
                                   If d Is FileDialogField(dialog, "form") Then
                                       CType(FileDialogField(dialog, "fileNameComboBox"), ComboBox).Text = file
                                       CType(FileDialogField(dialog, "openSaveButton"), Button).PerformClick()
                                   End If
                                   Return DialogResult.None
                               End Function)
    End Function

    Private Function FileDialogField(ByVal dialog As FileDialog, ByVal name As String) As Object
        Return GetType(FileDialog).GetField(name, BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(dialog)
    End Function

    Private Function MessageText(ByVal f As Form) As String
        If f.GetType().Name <> "MessageBoxForm" Then Return Nothing
        Return CStr(f.GetType().GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
    End Function

    ''' <summary>
    ''' Calls a private member of the main window, as the program calls it.
    ''' </summary>
    Public Function CallPrivate(ByVal target As Object, ByVal name As String, ParamArray args() As Object) As Object
        Return target.GetType().InvokeMember(name, BindingFlags.InvokeMethod Or BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance, Nothing, target, args)
    End Function

    Public Function GetPrivate(ByVal target As Object, ByVal name As String) As Object
        Return target.GetType().GetField(name, BindingFlags.NonPublic Or BindingFlags.Public Or BindingFlags.Instance).GetValue(target)
    End Function

End Module
