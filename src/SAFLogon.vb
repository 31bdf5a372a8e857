' Shows a logon dialog that turns the chosen data source and credentials into an open SQL Server
' connection. Clicking OK calls Logon, which uses LoadDB to classify the entry and split it into
' server and database, then builds an encrypted connection string and opens tCN. Every handler
' shares the inAction and dontUnload flags: they block re-entry while a logon runs and make
' FormClosing cancel until the attempt ends. InitBaseList loads a history of up to 30 data sources
' at startup, and CheckBaseList rewrites it after each successful logon with the chosen one first.
' Option Compare Text makes the string = and Like tests below case-insensitive.
Option Compare Text

Imports System
Imports System.Data.SqlClient
Imports Mellaria.SAF.SAFTypeLibNET
Imports Mellaria.SAF.SAFCompNET

Partial Public Class SAFLogon
    Inherits SAFIForm

    ''' <summary>
    ''' Holds the user name picked in Init, which is the LastUser setting or the Admin default, and
    ''' is copied into the User box.
    ''' </summary>
    Private SAFUser As String

    Public isLogged As Boolean
    ''' <summary>
    ''' Stays open after a successful Logon, and each attempt assigns a new SqlConnection here.
    ''' </summary>
    Public tCN As SqlConnection
    ''' <summary>
    ''' True while Logon runs, so FormClosing cancels any close during the attempt.
    ''' </summary>
    Private dontUnload As Boolean
    ''' <summary>
    ''' Re-entry guard: the buttons and Logon return at once while it is True.
    ''' </summary>
    Private inAction As Boolean
    Private mDBType As DBTypeEnum
    Private mBasePath As String
    Private mSQLServer As String
    Private mSQLBase As String
    ''' <summary>
    ''' Counts refused data sources and is compared against maxLogins - 1 in Logon.
    ''' </summary>
    Private loginCount As Integer
    Const maxLogins As Integer = 3
    ''' <summary>
    ''' Upper bound on the numbered history keys "1" to "30" that are read and written in the
    ''' settings.
    ''' </summary>
    Const maxHistory As Integer = 30
    Private tSQLdb As frmSQLdb

    Private Sub CmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
            Handles CmdCancel.Click
        ' Ignored while a logon is running, so the dialog result cannot change in the middle of an
        ' attempt.
        If inAction Then
            Return
        End If
        On Error GoTo ErrorExit
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel

        Return
ErrorExit:
        ErrorHandler("SAFLogon.cmdCancel_Click")
    End Sub

    '--------------------------------------------------------------------------------
    ' cmdOK_Click
    '--------------------------------------------------------------------------------

    Private Sub cmdOK_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) _
            Handles cmdOK.Click
        If inAction Then
            Return
        End If
        On Error GoTo ErrorExit
        ' The caption switches to the in-progress text, and DoEvents lets it repaint before the
        ' blocking connection attempt.
        Me.Text = SStr(safStrings.str_LogonProcess)
        System.Windows.Forms.Application.DoEvents()

        If Logon(DataSource.Text, Trim(User.Text), Trim(Password.Text)) Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        Else
            ' A False result goes to the same ErrorHandler call that raised errors use.
            GoTo ErrorExit
        End If
        Return
ErrorExit:
        ErrorHandler("SAFLogon.cmdOK_Click")
    End Sub

    ''' <summary>
    ''' Returns True only when the connection opened. silent suppresses only the connection error
    ''' box, and trimming of the inputs is done by cmdOK_Click, not here.
    ''' </summary>
    Public Function Logon(DataBase As String, UserID As String, PWD As String, Optional silent As Boolean = False) As Boolean
        Dim conString As String
        Dim errMsg As String
        Dim builder As SqlConnectionStringBuilder

        If inAction Then Return False
        isLogged = False
        inAction = True

        SAFUserName = UserID
        SAFUserPWD = PWD
        ' Set before any work so that FormClosing cancels closes until one of the exit paths
        ' clears it.
        dontUnload = True

        ' An Access database sets no SQL server or base, so it is refused like a path.
        If LoadDB(DataBase) AndAlso mDBType <> DBTypeEnum.SAFDBTypeMDB Then
            builder = New SqlConnectionStringBuilder()
            With builder
                .DataSource = mSQLServer
                .ApplicationName = "SAF SQLManager NET"
                .InitialCatalog = mSQLBase
                .AsynchronousProcessing = True
                ' Encryption is required, and because TrustServerCertificate is False the server
                ' certificate must validate.
                .Encrypt = True
                .TrustServerCertificate = False

                ' An empty name, or one containing a backslash such as a domain-qualified account,
                ' switches to Windows authentication and the password is not sent.
                If SAFUserName = "" Or InStr(1, SAFUserName, "\", CompareMethod.Binary) > 0 Then
                    .IntegratedSecurity = True
                Else
                    .UserID = SAFUserName
                    .Password = SAFUserPWD
                End If
                .Pooling = True
                conString = .ConnectionString
            End With

            tCN = New SqlConnection
            Try
                tCN.ConnectionString = conString
                tCN.Open()
            Catch e As Exception
                errMsg = e.Message
                If Not silent Then
                    SAFMsgBox(SStr(UIStrings.safStrings.str_ErrSQLConnectionFailure) & vbCrLf & errMsg, SAFMsgBoxStyle.Exclamation, "", "", 0)
                End If
                ' A failed Open leaves through ErrorExit and returns False without
                ' touching loginCount.
                GoTo ErrorExit
            End Try

            isLogged = True
        End If
        ' Reached when the entry is refused. loginCount goes 0 to 1 to 2, and the third
        ' refusal closes the form.
        If Not isLogged Then
            If loginCount < maxLogins - 1 Then
                loginCount = loginCount + 1
                inAction = False
                dontUnload = False
                DataSource.Focus()
                Me.Text = SStr(safStrings.str_Logon)
            Else
                inAction = False
                dontUnload = False
                ' The flags are cleared first so that FormClosing lets this Close through.
                Me.Close()
            End If
            Return False
        End If

        ' Only a successful logon rewrites the history, and it puts this entry first.
        CheckBaseList(DataSource.Text)

        Settings.SettingsValue("LastUser", Nothing) = SAFUserName
        ' The language is read again after logon, and Estonian is the default when no setting
        ' exists.
        SAFLang = CType(Settings.SettingsValue("Language", SAFLanguageEnum.SAFEstonian), SAFLanguageEnum)

        dontUnload = False
        inAction = False
        Return True


ErrorExit:
        inAction = False
        dontUnload = False
    End Function

    Private Sub SAFLogon_Activated(sender As System.Object, e As System.EventArgs) Handles MyBase.Activated
        ' A Static local keeps its value across activations, so only the first activation gets
        ' past the check.
        Static entered As Boolean
        If entered Then Return
        entered = True
    End Sub

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        dontUnload = False
        ' The strings are loaded before Init because Init builds every caption through SStr.
        LoadSAFStrings()
        Init()
    End Sub

    Private Sub SAFLogon_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Cancels any close while either flag is set; Logon clears both before it returns.
        If dontUnload Or inAction Then
            e.Cancel = True
            Exit Sub
        End If
    End Sub


    '--------------------------------------------------------------------------------
    ' Init
    '
    ' syntax: private Init
    '--------------------------------------------------------------------------------
    Private Shared Function VBIDE() As Boolean
        ' True when a debugger is attached; Init stores the inverse in inEXE.
        Return System.Diagnostics.Debugger.IsAttached
    End Function
    Private Sub Init()
        Dim AutoUser As Boolean
        Dim sDSN As String
        Dim sUser As String
        Dim sBase As String

        Dim sPass As String

        AutoUser = False
        sDSN = ""
        sBase = ""
        sUser = ""
        sPass = ""
        On Error GoTo ErrorExit
        ' The system control colour is stored in OLE form in BackgroundColor and converted back
        ' for this form.
        BackgroundColor = System.Drawing.ColorTranslator.ToOle(System.Drawing.SystemColors.Control)
        Me.BackColor = System.Drawing.ColorTranslator.FromOle(BackgroundColor)

        inEXE = Not VBIDE()

        Settings.User = "SAFSQLManager"

        ' sUser is always empty here, so the LastUser setting is always read. AutoUser is True
        ' only when that setting had a value; otherwise Admin is used.
        If sUser = vbNullString Then
            sUser = Settings.SettingsValue("LastUser", Nothing)
            AutoUser = Not (sUser = vbNullString)
            If sUser = vbNullString Then
                sUser = "Admin"
            End If
        End If

        ' And binds tighter than Or and sDSN is still empty, so only AutoUser decides whether
        ' LastDB is loaded and the User box moves late in the tab order.
        If AutoUser Or sDSN <> vbNullString And sUser <> vbNullString Then
            User.TabIndex = 100
            'do it after DSN list built
            sBase = Settings.SettingsValue("LastDB", Nothing)
        End If

        SAFUser = sUser

        SAFLang = CType(Settings.SettingsValue("Language", SAFLanguageEnum.SAFEstonian), SAFLanguageEnum)

        Me.Text = SStr(safStrings.str_Logon)
        Label1.Text = SStr(safStrings.str_User) + ":"
        Label2.Text = SStr(safStrings.str_Password) + ":"

        cmdOK.Text = SStr(safStrings.str_cmdOK)
        CmdCancel.Text = SStr(safStrings.str_cmdCancel)
        User.Text = SAFUser
        'Select the text in the textbox so that the text will be shown
        If SAFUser <> "" Then
            User.SelectionLength = Len(SAFUser)
        End If
        Password.Text = sPass

        ' Picks the starting data source: LastDB when it was loaded, otherwise the first history
        ' entry, otherwise empty. For example, history X, Y with no LastDB gives X.
        If Not isLogged Then
            InitBaseList()
            If sDSN = "" Then
                If DataSource.Items.Count > 0 Then
                    sDSN = If(sBase = "", DataSource.Items.Item(0).ToString, sBase)
                Else
                    sDSN = sBase
                End If
            End If

            If sDSN = "" Then
            End If

            DataSource.Text = sDSN
        End If
        Return
ErrorExit:
        ErrorHandler("SAFLogon.Form_Load")
    End Sub

    ''' <summary>
    ''' Fills the DataSource list from the keys "1", "2" and onward, and stops at the first empty
    ''' value or after key "30".
    ''' </summary>
    Private Function InitBaseList() As Boolean

        Dim tmp1 As String
        Dim count As Integer

        count = 1
        Do
            tmp1 = Settings.SettingsValue(CStr(count), Nothing)
            If tmp1 = "" Then Exit Do

            DataSource.Items.Add(tmp1)

            count = count + 1
        Loop While count <= maxHistory
    End Function
    ''' <summary>
    ''' Writes newDataSrc as key "1", then writes the list entries from key "2" on, skipping any
    ''' equal to newDataSrc and stopping at key "30". For example, list A, B, C with B chosen gives
    ''' 1=B, 2=A, 3=C.
    ''' </summary>
    Private Function CheckBaseList(ByRef newDataSrc As String) As Boolean

        Dim tmp As String
        Dim idx As Integer
        Dim i As Integer

        Settings.SettingsValue("1", Nothing) = newDataSrc
        idx = 2

        For i = 0 To DataSource.Items.Count - 1
            tmp = DataSource.Items.Item(i).ToString
            If tmp = newDataSrc Then GoTo NextI
            Settings.SettingsValue(CStr(idx), Nothing) = tmp
            If idx < maxHistory Then
                idx = idx + 1
            Else
                Exit For
            End If

NextI:
        Next i
    End Function

    '--------------------------------------------------------------------------------
    ' loadDB
    '--------------------------------------------------------------------------------

    Private Function LoadDB(ByRef safDB As String) As Boolean
        Dim inif As SAFShared.clsIniFile
        Dim pos As Integer
        ' With Resume Next a runtime error moves on to the next statement, so the function can
        ' still reach Return True.
        On Error Resume Next
        g_Synchronous_Execute = False
        ' An .mdb ending in any letter case marks an Access file and skips server parsing.
        If Strings.Right(safDB, 4) = ".mdb" Then
            mBasePath = safDB
            mDBType = DBTypeEnum.SAFDBTypeMDB
            Return True
        End If
        If (Strings.Right(safDB, 6) <> ".safdb") Then
            ' A drive-letter or UNC path that is not a .safdb file returns False, which is the
            ' Boolean default.
            If (safDB Like "?:*") Or (safDB Like "\\*") Then
                Exit Function
            End If
            ' For PG#host\db the three-character prefix is dropped and the type becomes Postgres;
            ' synchronous execution is switched on only on this path.
            If (safDB Like "PG[#]*") Then
                mDBType = DBTypeEnum.SAFDBTypePostgres
                safDB = Mid(safDB, 4)
                g_Synchronous_Execute = True
            Else
                mDBType = DBTypeEnum.SAFDBTypeMSSQL
            End If
            pos = InStrRev(safDB, "\")
            If pos > 0 Then
                mBasePath = safDB
            Else
                mBasePath = safDB
            End If
        Else

            ' A .safdb file is read as an INI file whose DataBase section gives Type and Path. Any
            ' Type other than MSSQL or Postgres is treated as Access.
            inif = New SAFShared.clsIniFile
            inif.FileName = safDB

            Select Case inif.Value("DataBase", "Type", "")
                Case "MSSQL"
                    mDBType = DBTypeEnum.SAFDBTypeMSSQL
                Case "Postgres"
                    mDBType = DBTypeEnum.SAFDBTypePostgres
                Case Else
                    mDBType = DBTypeEnum.SAFDBTypeMDB
            End Select
            mBasePath = inif.Value("DataBase", "Path", "")
        End If
        ' Splits at the last backslash, so SRV\inst\Sales gives server SRV\inst and database
        ' Sales. Without a backslash the whole path is the database on the local machine.
        If mDBType = DBTypeEnum.SAFDBTypeMSSQL Or mDBType = DBTypeEnum.SAFDBTypePostgres Then
            pos = InStrRev(mBasePath, "\")
            If pos > 0 Then
                mSQLServer = Strings.Left(mBasePath, pos - 1)
                mSQLBase = Mid(mBasePath, pos + 1)
            Else
                If mDBType = DBTypeEnum.SAFDBTypePostgres Then
                    mSQLServer = "127.0.0.1"
                Else
                    mSQLServer = "(local)"
                End If
                mSQLBase = mBasePath
            End If
        End If
        Return True
    End Function

    Private Sub cmdBrowse_Click(
                sender As System.Object,
                e As System.EventArgs) _
            Handles cmdBrowse.Click
        Dim tmpDB As String
        Dim pos As Integer

        If inAction Then Return
        On Error GoTo ErrorExit

        tmpDB = Trim(DataSource.Text)
        ' Access files, drive paths and UNC paths are blanked, so they are not handed to the
        ' server dialog as a server or database.
        If tmpDB Like "*.mdb" Or tmpDB Like "?:*" Or tmpDB Like "\\*" Then
            'Avada vormi MDB puhul
            tmpDB = ""
        End If

        pos = InStrRev(tmpDB, "\")

        ' The dialog is created once and reused, so values from an earlier browse stay in it.
        If tSQLdb Is Nothing Then
            tSQLdb = New frmSQLdb
            tSQLdb.HelpContextID = 1071
        End If
        With tSQLdb
            If tmpDB <> "" Then
                If pos > 0 Then
                    ' For SRV\Sales the backslash is at position 4, which gives server SRV and
                    ' database Sales.
                    .SQLServer = tmpDB.Substring(0, pos - 1)
                    .SQLDB = Mid(tmpDB, pos + 1)
                Else
                    .SQLServer = tmpDB
                    .SQLDB = ""
                End If
            End If
            .SQLUser = Trim(User.Text)
            .SQLPass = Trim(Password.Text)
            tSQLdb.ShowDialog()
            If .Result Then
                User.Text = .SQLUser
                Password.Text = .SQLPass
                ' An empty server writes only the database name, and LoadDB later pairs that name
                ' with the local server.
                If .SQLServer = "" Then
                    DataSource.Text = .SQLDB
                Else
                    DataSource.Text = .SQLServer & "\" & .SQLDB
                End If
            End If
        End With

        ' Execution falls through into ErrorExit, so focus is set on both the normal path and the
        ' error path.
        DataSource.Select()
ErrorExit:
        On Error Resume Next
        DataSource.Focus()
    End Sub

End Class
