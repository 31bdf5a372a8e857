Imports System.Reflection

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Drives the program's windows as a user does: the test body runs on a UI thread of its own, and
''' a window that opens modally is answered from a timer that finds it among the open forms.
''' </summary>
Friend Module UI

    Public Const Server As String = "localhost"
    Public Const Database As String = "demo"
    Public Const Login As String = "saf"
    Public Const Password As String = "saf"
    Public Const DataSource As String = Server & "\" & Database

    Private mStepFailure As Exception

    Public Sub Run(body As Action)
        Dim failure As Exception = Nothing
        mStepFailure = Nothing
        Dim worker As New Threading.Thread(
            Sub()
                Try
                    body()
                Catch ex As Exception
                    failure = ex
                End Try
                For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                    open.Dispose()
                Next
            End Sub)
        worker.IsBackground = True
        worker.SetApartmentState(Threading.ApartmentState.STA)
        worker.Start()
        If Not worker.Join(90000) Then Throw New TimeoutException("The windows did not close.")
        failure = If(mStepFailure, failure)
        If failure IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(failure).Throw()
    End Sub

    ''' <summary>
    ''' Once a visible form that fits shows, act on it.
    ''' </summary>
    Public Sub WhenShown(Of T As Form)(act As Action(Of T), Optional fits As Func(Of T, Boolean) = Nothing)
        Dim found As T = Nothing
        WhenReady(Function()
                      found = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso (fits Is Nothing OrElse fits(f)))
                      Return found IsNot Nothing
                  End Function,
                  Sub() act(found))
    End Sub

    ''' <summary>
    ''' Acts once ready says so, from a timer of the UI thread. A failing step hides every open
    ''' form, so that the modal loops end and Run reports the failure.
    ''' </summary>
    Public Sub WhenReady(ready As Func(Of Boolean), act As Action)
        Dim timer As New Timer With {.Interval = 100}
        AddHandler timer.Tick,
            Sub()
                If Not ready() Then Return
                timer.Dispose()
                Try
                    act()
                Catch ex As Exception
                    If mStepFailure Is Nothing Then mStepFailure = ex
                    For Each open As Form In Application.OpenForms.Cast(Of Form).ToList()
                        open.Hide()
                    Next
                End Try
            End Sub
        timer.Start()
    End Sub

    ''' <summary>
    ''' Answers the next message box with the button whose caption is given, after checking it.
    ''' </summary>
    Public Sub AnswerMessage(button As String, Optional check As Action(Of frmMsgBox) = Nothing)
        WhenShown(Of frmMsgBox)(
            Sub(box)
                check?.Invoke(box)
                box.Controls.OfType(Of Button)().First(Function(b) b.Visible AndAlso b.Text = button).PerformClick()
            End Sub)
    End Sub

    ''' <summary>
    ''' Answers the next file dialog or input box: types text into its name field and accepts.
    ''' </summary>
    Public Sub Answer(text As String)
        WhenShown(Of Form)(
            Sub(dialog)
                dialog.Controls.Cast(Of Control)().Last(Function(c) c.GetType() Is GetType(TextBox) OrElse c.GetType() Is GetType(ComboBox)).Text = text
                CType(dialog.AcceptButton, Button).PerformClick()
            End Sub, Function(f) Not f.GetType().FullName.StartsWith("Mellaria"))
    End Sub

    ''' <summary>
    ''' A key pressed in target: the form sees it first where it previews keys, then the control.
    ''' Ctrl with a letter also types that letter's control character, as Windows does.
    ''' </summary>
    Public Sub Press(target As Control, keyData As Keys)
        Dim receivers As New List(Of Control)
        If target.FindForm().KeyPreview AndAlso Not TypeOf target Is Form Then receivers.Add(target.FindForm())
        receivers.Add(target)
        Dim down As New KeyEventArgs(keyData)
        For Each receiver As Control In receivers
            If Not down.Handled Then Raise(receiver, "OnKeyDown", down)
        Next
        Dim key As Keys = keyData And Keys.KeyCode
        If (keyData And Keys.Control) <> 0 AndAlso key >= Keys.A AndAlso key <= Keys.Z Then
            Dim typed As New KeyPressEventArgs(ChrW(key - Keys.A + 1))
            For Each receiver As Control In receivers
                If Not typed.Handled Then Raise(receiver, "OnKeyPress", typed)
            Next
        End If
    End Sub

    ''' <summary>
    ''' A toolbar button clicked: its tool strip raises ItemClicked, as a mouse click makes it do.
    ''' </summary>
    Public Sub Click(item As ToolStripItem)
        Raise(item.Owner, "OnItemClicked", New ToolStripItemClickedEventArgs(item))
    End Sub

    Public Sub Raise(receiver As Control, method As String, args As EventArgs)
        receiver.GetType().GetMethod(method, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(receiver, {args})
    End Sub

    ''' <summary>
    ''' A value from the settings file, read as the program reads it.
    ''' </summary>
    Public Function Setting(user As String, key As String) As String
        Dim store As New Mellaria.SAF.SAFShared.SAFSettings With {.User = user}
        Return store.SettingsValue(key, "")
    End Function

    Public Sub SetSetting(user As String, key As String, value As String)
        Dim store As New Mellaria.SAF.SAFShared.SAFSettings With {.User = user}
        store.SettingsValue(key) = value
    End Sub

    ''' <summary>
    ''' Starts from no settings at all, as on a new machine.
    ''' </summary>
    Public Sub ClearSettings()
        Dim file As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Mellaria", "SAF.ini")
        If IO.File.Exists(file) Then IO.File.Delete(file)
    End Sub

End Module
