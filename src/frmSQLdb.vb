' Dialog that lets the user name a SQL Server instance and credentials, connect, list that
' server's databases and pick one. The public SQLServer, SQLDB, SQLUser and SQLPass fields carry
' values in and out. Load clears the controls, and Init then copies the fields back into them.
' cmdShow_Click sets mLogged when it connects, and EnableBtns uses that flag with the list count
' to enable OK and choose the accept button. On OK the chosen server moves to the head of a server
' history kept under the shared "Default" settings user, which InitServerList reads to fill the
' combo box.
Option Compare Text

Imports System.Data.SqlClient
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.VB6Helper.VB6Helper
Imports Mellaria.SAF.SAFCompNET

Friend Class frmSQLdb
    Inherits SAFIForm

    ''' <summary>
    ''' Set only after a connection opens in cmdShow_Click, and cleared when a listing starts; OK
    ''' can be enabled only while it is True.
    ''' </summary>
    Private mLogged As Boolean
    ''' <summary>
    ''' Dialog outcome read through Result: True only after OK with a non-empty database list, and
    ''' False after Cancel, Ctrl+F4 or a plain close.
    ''' </summary>
    Private bResult As Boolean

    ''' <summary>
    ''' While True, the TextChanged handlers return at once, so code that fills the controls does
    ''' not write back into the public fields or clear the list.
    ''' </summary>
    Private mNoChange As Boolean

    ''' <summary>
    ''' Init copies these four fields into the controls, and cmdShow_Click and cmdOK_Click write
    ''' them back.
    ''' </summary>
    Public SQLServer As String = ""
    Public SQLDB As String = ""
    Public SQLUser As String = ""
    Public SQLPass As String = ""
    Private isInitialized As Boolean

    Private Sub cmbServer_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmbServer.TextChanged
        If isInitialized = False Then Exit Sub
        If mNoChange = True Then Exit Sub
        SQLServer = Trim(cmbServer.Text)
        ' The listed databases came from the server named before, so a new name drops them.
        mLogged = False
        DBList.Items.Clear()
        'Log Button enabling
        EnableBtns()
    End Sub

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        bResult = False
        Me.Close()
    End Sub

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdOK.Click
        ' With an empty list the dialog closes with bResult left False, as Load set it, and SQLDB
        ' unchanged.
        If DBList.Items.Count > 0 Then
            SQLDB = DBList.SelectedItem.ToString()
            'Update of servers combo
            CheckServerList(SQLServer)
            bResult = True
        End If
        Me.Close()
    End Sub

    Private Sub cmdShow_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdShow.Click
        Dim DBName As String = ""
        Dim ConnString As String = ""
        Dim ActiveUserName As String = ""

        Dim DBNames As List(Of String)
        Dim DBCommand As SqlCommand
        Dim DBReader As SqlDataReader

        'String Assignments
        SQLServer = Trim(cmbServer.Text)
        SQLUser = Trim(txUser.Text)
        SQLPass = Trim(txPassword.Text)
        ' Trailing backslashes are stripped, so an instance typed as HOST\SQL\ becomes HOST\SQL
        ' before it goes into the connection string.
        While SQLServer.EndsWith("\")
            SQLServer = SQLServer.Substring(0, SQLServer.Length - 1)
        End While

        'connection
        Dim cnstring As New SqlConnectionStringBuilder()
        With cnstring
            .DataSource = SQLServer
            .ApplicationName = "SAF 7.0"
            ' The connection uses tempdb, so it works before any database is chosen; Encrypt with
            ' TrustServerCertificate False makes the client validate the server certificate.
            .InitialCatalog = "tempdb"
            .Encrypt = True
            .TrustServerCertificate = False
            ' An empty user, or one in DOMAIN\name form, selects Windows authentication and the
            ' typed password is not sent; user sa gives a SQL login. The backslash test is binary,
            ' so Option Compare Text does not apply to it.
            If SQLUser = "" Or InStr(1, SQLUser, "\", CompareMethod.Binary) > 0 Then
                .IntegratedSecurity = True
            Else
                .UserID = SQLUser
                .Password = SQLPass
            End If
            .Pooling = True
            ConnString = .ConnectionString
        End With
        ' Clearing the list and mLogged first means a failed attempt leaves OK disabled rather
        ' than showing databases from an earlier server.
        mLogged = False
        DBList.Items.Clear()
        DBList.BeginUpdate()
        Me.Cursor = System.Windows.Forms.Cursors.WaitCursor


        Using cnSQLConnect As New SqlConnection()
            With cnSQLConnect
                ' A failed Open or a failed query after it is reported, and the list is ended.
                Try
                    .ConnectionString = ConnString
                    .Open()
                    mLogged = True

                    DBCommand = New SqlCommand("", cnSQLConnect)
                    DBNames = New List(Of String)

                    ' With no user name the login runs under Windows credentials, so the server is
                    ' asked for the login name through SUser_SName.
                    If SQLUser = "" Then
                        DBCommand.CommandText = "SELECT SUser_SName() AS Name"
                        ActiveUserName = DBCommand.ExecuteScalar().ToString()
                    Else
                        ActiveUserName = SQLUser
                    End If
                    DBCommand.CommandText = "select name as database_name from master.dbo.sysdatabases order by name"
                    ' Names are read fully into DBNames and the reader is closed before the list
                    ' box is filled; a name that fails to add is skipped without ending the
                    ' listing.
                    DBReader = DBCommand.ExecuteReader()
                    If DBReader.HasRows = True Then
                        While DBReader.Read()
                            DBNames.Add(DBReader("database_name").ToString())
                        End While
                        DBReader.Close()
                        For Each DBName In DBNames
                            Try
                                DBList.Items.Add(DBName)
                            Catch DBEx As Exception
                            End Try
                        Next
                    End If
                Catch SQLEx As Exception
                    SSMGlobal.SAFMsgBox(UIStrings.SStr(UIStrings.safStrings.str_ErrSQLConnectionFailure) & vbCrLf & SQLEx.Message, SAFMsgBoxStyle.vbOKOnly + SAFMsgBoxStyle.vbExclamation, "", "", 0)
                    ' EndUpdate runs here because the jump skips the normal EndUpdate below, which
                    ' keeps it paired with BeginUpdate on both paths.
                    DBList.EndUpdate()
                    GoTo ShowDBDone
                End Try
            End With
            Me.Cursor = System.Windows.Forms.Cursors.Default
            DBList.EndUpdate()

            If DBList.Items.Count > 0 Then
                ' Selecting the first database and focusing the list lets EnableBtns, called next,
                ' see DBList as the active control and set OK as the accept button.
                DBList.SelectedIndex = 0
                DBList.Select()
            End If

ShowDBDone:
            EnableBtns()
            ' This reset also covers the error path, which jumps past the reset above.
            Me.Cursor = System.Windows.Forms.Cursors.Default
        End Using

    End Sub


    Private Sub frmSQLdb_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Settings errors are ignored so closing is not blocked; position and size are stored in
        ' twips, which Load converts back to pixels.
        On Error Resume Next
        SSMGlobal.Settings.SettingsValue("SelectSQLDBTop") = VB6PixelsToTwipsY(Me.Top).ToString()
        SSMGlobal.Settings.SettingsValue("SelectSQLDBLeft") = VB6PixelsToTwipsX(Me.Left).ToString()
        SSMGlobal.Settings.SettingsValue("SelectSQLDBWidth") = VB6PixelsToTwipsX(Me.Width).ToString()
        SSMGlobal.Settings.SettingsValue("SelectSQLDBHeight") = VB6PixelsToTwipsY(Me.Height).ToString()
    End Sub

    Private Sub frmSQLdb_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        Dim KeyCode As Integer = eventArgs.KeyCode
        ' Ctrl+F4 acts like Cancel.
        If eventArgs.Control AndAlso (KeyCode = System.Windows.Forms.Keys.F4) Then
            bResult = False
            Me.Close()
        End If
    End Sub

    Private Sub frmSQLdb_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' A failure while applying captions or the saved layout is skipped, so a non-numeric
        ' stored value leaves that property at its current value.
        On Error Resume Next

        Me.Text = UIStrings.SStr(UIStrings.safStrings.sdb_caption)
        Me.BackColor = System.Drawing.ColorTranslator.FromOle(SAFFormBase.BackgroundColor)

        bResult = False

        cmdOK.Text = UIStrings.SStr(UIStrings.safStrings.str_cmdOK)
        cmdCancel.Text = UIStrings.SStr(UIStrings.safStrings.str_cmdCancel)
        lblServer.Text = UIStrings.SStr(UIStrings.safStrings.sdb_server)
        lblUser.Text = UIStrings.SStr(UIStrings.safStrings.sdb_user)
        lblPassword.Text = UIStrings.SStr(UIStrings.safStrings.sdb_password)

        ' mNoChange keeps this clearing from reaching the TextChanged handlers' writes, so the
        ' public fields survive until Init copies them into the controls.
        mNoChange = True
        cmbServer.Text = ""
        txUser.Text = ""
        txPassword.Text = ""
        mNoChange = False
        cmdShow.Text = UIStrings.SStr(UIStrings.safStrings.sdb_showlist)

        ' Each saved value defaults to the current one, converted to twips and back, so with no
        ' saved layout the form keeps its current position and size.
        Me.Left = VB6TwipsToPixelsX(CInt(SSMGlobal.Settings.SettingsValue("SelectSQLDBLeft", System.Convert.ToString(VB6PixelsToTwipsX(Me.Left)))))
        Me.Top = VB6TwipsToPixelsY(CInt(SSMGlobal.Settings.SettingsValue("SelectSQLDBTop", System.Convert.ToString(VB6PixelsToTwipsY(Me.Top)))))
        Me.Height = VB6TwipsToPixelsY(CInt(SSMGlobal.Settings.SettingsValue("SelectSQLDBHeight", System.Convert.ToString(VB6PixelsToTwipsY(Me.Height)))))
        Me.Width = VB6TwipsToPixelsX(CInt(SSMGlobal.Settings.SettingsValue("SelectSQLDBWidth", System.Convert.ToString(VB6PixelsToTwipsX(Me.Width)))))

        EnableBtns()

        ' Init runs last, so the caller's preset fields replace the cleared control texts.
        Init()
    End Sub

    ''' <summary>
    ''' Fills the server combo from history, then pushes the public fields into the controls under
    ''' mNoChange, so their handlers do not trim and rewrite the fields or clear the list; it always
    ''' returns True.
    ''' </summary>
    Public Function Init() As Boolean

        mNoChange = True

        InitServerList()
        'try to set default text, if exists. (try if default satisfies criteria of active instances list )
        cmbServer.Text = SQLServer

        txUser.Text = SQLUser
        txPassword.Text = SQLPass
        EnableBtns()

        mNoChange = False

        Return True

    End Function

    Public ReadOnly Property Result() As Boolean
        Get
            Return bResult
        End Get
    End Property

    Private Sub DBList_DoubleClick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles DBList.DoubleClick
        ' A double-click confirms only when OK is enabled, so it cannot accept before a database
        ' list is loaded.
        If cmdOK.Enabled Then cmdOK_Click(cmdOK, New System.EventArgs())
    End Sub

    ''' <summary>
    ''' Recomputes whether OK is enabled and which button Enter presses; call it after anything that
    ''' changes mLogged, the list or the credentials.
    ''' </summary>
    Private Sub EnableBtns()
        On Error Resume Next

        'reset acceptButton
        Me.AcceptButton = Nothing
        'Log Button enabling
        cmdOK.Enabled = mLogged And DBList.Items.Count > 0
        ' set acceptButton if needed
        If mLogged And Me.ActiveControl Is DBList And DBList.Items.Count > 0 Then
            ' Exit Sub keeps OK as the default so the Show check below cannot replace it.
            Me.AcceptButton = cmdOK
            Exit Sub
        End If

        ' Enter means Show only while not connected and when user and password are both empty or
        ' both filled; user sa with an empty password leaves no accept button.
        If Not mLogged And ((SQLUser = "" And SQLPass = "") Or (SQLUser <> "" And SQLPass <> "")) Then
            Me.AcceptButton = cmdShow
        End If

    End Sub

    Private Sub txPassword_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txPassword.TextChanged
        If isInitialized = False Then Exit Sub
        If mNoChange = True Then Exit Sub
        SQLPass = Trim(txPassword.Text)
        'Log Button enabling
        EnableBtns()
    End Sub

    Private Sub txPassword_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txPassword.Enter
        ' Selecting the whole text on entry lets typing replace the field instead of adding to it.
        If Len(txPassword.Text) > 0 Then
            txPassword.SelectionStart = 0
            txPassword.SelectionLength = Len(txPassword.Text)
        End If
    End Sub

    Private Sub txUser_TextChanged(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txUser.TextChanged
        If isInitialized = False Then Exit Sub
        If mNoChange = True Then Exit Sub
        SQLUser = Trim(txUser.Text)
        'Log Button enabling
        EnableBtns()
    End Sub

    Private Sub txUser_Enter(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles txUser.Enter
        ' Same whole-text selection as the password box.
        If Len(txUser.Text) > 0 Then
            txUser.SelectionStart = 0
            txUser.SelectionLength = Len(txUser.Text)
        End If
    End Sub

    ''' <summary>
    ''' Reads the history length and the entries SRV_1, SRV_2 and so on under the Default settings
    ''' user, so the list is shared, then restores the caller's settings user.
    ''' </summary>
    Private Sub InitServerList()
        Dim aVal As String
        Dim depth As Integer
        Dim i As Integer
        Dim saveUser As String = ""
        aVal = ""
        saveUser = SSMGlobal.Settings.User
        SSMGlobal.Settings.User = "Default"
        ' Placed after the user switch, so an error in the reads resumes onward and the user is
        ' still restored.
        On Error Resume Next

        If IsNumeric(SSMGlobal.Settings.SettingsValue("HistoryLen", "10")) Then
            depth = CInt(SSMGlobal.Settings.SettingsValue("HistoryLen", "10"))
        Else
            depth = 10
        End If
        ' initialize combo box
        cmbServer.Items.Clear()
        ' A length of 0 falls back to 10 and anything above 100 is cut to 100, which bounds the
        ' number of reads.
        If depth = 0 Then depth = 10
        If depth > 100 Then depth = 100

        For i = 1 To depth
            'server
            aVal = SSMGlobal.Settings.SettingsValue("SRV_" + Convert.ToString(i))
            ' The first empty entry ends the list, so entries after a gap are not shown.
            If aVal = "" Then Exit For
            cmbServer.Items.Add(New ComboBoxItem(aVal, Nothing))
        Next
        SSMGlobal.Settings.User = saveUser
    End Sub

    ''' <summary>
    ''' Writes newServer as SRV_1 and the other combo entries, in order, into SRV_2 onward until
    ''' depth slots are used, which moves a reused server to the front. With depth 3, combo entries
    ''' A, B, C and new server B, the result is SRV_1=B, SRV_2=A and SRV_3=C.
    ''' </summary>
    Private Sub CheckServerList(ByVal newServer As String)
        Dim aVal As String
        Dim depth As Integer
        Dim i As Integer
        Dim saveUser As String = ""
        aVal = ""
        saveUser = SSMGlobal.Settings.User
        SSMGlobal.Settings.User = "Default"
        ' As in InitServerList, a value that is not a number gives 10.
        If IsNumeric(SSMGlobal.Settings.SettingsValue("HistoryLen", "10")) Then depth = SSMGlobal.Settings.SettingsValue("HistoryLen", "10")
        If depth = 0 Then depth = 10
        'save the new
        SSMGlobal.Settings.SettingsValue("SRV_1") = newServer
        ' backup everything
        Dim j As Integer = 2
        For i = 0 To cmbServer.Items.Count - 1
            aVal = cmbServer.Items(i).ToString()

            ' Under Option Compare Text a difference only in case counts as equal, so HOST and
            ' host are kept once.
            If aVal <> newServer Then
                'save
                SSMGlobal.Settings.SettingsValue("SRV_" + Convert.ToString(j)) = aVal

                ' j stops at depth, so at most depth entries are written, counting SRV_1.
                If j < depth Then
                    j = j + 1
                Else
                    Exit For
                End If
            End If
        Next

        SSMGlobal.Settings.User = saveUser
    End Sub
End Class
