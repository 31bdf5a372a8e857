Imports Mellaria.SAF.SAFTypeLibNET

''' <summary>
''' The logon, its data sources, the database browser and clsSQLManager, through the SQL Server
''' stand-in.
''' </summary>
Public Class LogonTests

    ''' <summary>
    ''' Turns a combo or list box Items collection into strings, so that Assert.Equal can compare it
    ''' with a plain string array; each item goes through ToString.
    ''' </summary>
    Private Shared Function Texts(items As IEnumerable) As List(Of String)
        Return items.Cast(Of Object)().Select(Function(item) item.ToString()).ToList()
    End Function

    ''' <summary>
    ''' Types the three logon fields as a user would; the user is always the shared Login constant,
    ''' and only the source and the password vary between callers.
    ''' </summary>
    Private Shared Sub FillIn(logon As SAFLogon, source As String, userPassword As String)
        logon.DataSource.Text = source
        logon.User.Text = Login
        logon.Password.Text = userPassword
    End Sub

    <Fact>
    Public Sub Start_ShowsLastUserAndHistoryInEstonian_AndCancelEndsTheProgram()
        ' Settings are cleared first, so only the values set below exist; the numbered keys "1"
        ' and "2" are the data source history, listed in that order, and the first one fills the
        ' field.
        ClearSettings()
        SetSetting("SAFSQLManager", "LastUser", "bob")
        SetSetting("SAFSQLManager", "1", "srvA\db1")
        SetSetting("SAFSQLManager", "2", "srvB\db2")
        Run(Sub()
                ' The handler is armed before Main, because Main shows the logon modally and does
                ' not return; the timer finds the visible SAFLogon and acts inside that modal
                ' loop.
                WhenShown(Of SAFLogon)(
                    Sub(logon)
                        Assert.Equal({"&Kasutaja:", "&Parool:", "Ka&tkesta"}, {logon.Label1.Text, logon.Label2.Text, logon.CmdCancel.Text})
                        Assert.Equal("bob", logon.User.Text)
                        Assert.Equal({"srvA\db1", "srvB\db2"}, Texts(logon.DataSource.Items))
                        Assert.Equal("srvA\db1", logon.DataSource.Text)
                        ' Cancel has to end Main so that Run's worker thread finishes; otherwise
                        ' Run throws its timeout after 90 seconds.
                        logon.CmdCancel.PerformClick()
                    End Sub)
                SSMGlobal.Main()
            End Sub)
    End Sub

    <Fact>
    Public Sub Logon_OpensTheQueryWindow_AndRemembersSourceAndUserForTheNextStart()
        ClearSettings()
        SetSetting("SAFSQLManager", "1", "old\db")
        SetSetting("SAFSQLManager", "2", DataSource)
        Dim caption As String = Nothing
        Run(Sub()
                WhenShown(Of SAFLogon)(
                    Sub(logon)
                        FillIn(logon, DataSource, Password)
                        ' This handler is armed inside the logon step, so it only starts looking
                        ' once the logon is up; cmdOK then opens frmSQLManager, whose caption is
                        ' kept, and the window is closed so that Main can return.
                        WhenShown(Of frmSQLManager)(
                            Sub(window)
                                caption = window.Text
                                window.Close()
                            End Sub)
                        logon.cmdOK.PerformClick()
                    End Sub)
                SSMGlobal.Main()
            End Sub)
        ' The caption is "SQL Manager - " followed by the data source, " - " and the user, here
        ' "localhost\demo" and "saf".
        Assert.Equal("SQL Manager - localhost\demo - saf", caption)
        ' Before the logon the history was 1=old\db and 2=localhost\demo; the source just used
        ' moves to the top and its older entry is dropped, not kept twice, so the history becomes
        ' localhost\demo, old\db, and key 3 reads empty.
        Assert.Equal({DataSource, "old\db", ""}, {Setting("SAFSQLManager", "1"), Setting("SAFSQLManager", "2"), Setting("SAFSQLManager", "3")})
        Run(Sub()
                ' A new SAFLogon, in a second Run after the first run's forms were disposed, fills
                ' in the user and source from the settings alone.
                Dim again As New SAFLogon
                Assert.Equal(Login, again.User.Text)
                Assert.Equal(DataSource, again.DataSource.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub DataSources_ServerAndBase_BareBase_Postgres_SafdbFile_AndRefusedPaths()
        Dim safdb As String = Path.Combine(Path.GetTempPath(), "tempdb.safdb")
        ' The .safdb file is read for its [DataBase] Type and Path; its own name plays no part, as
        ' the database it gives is tempdb.
        File.WriteAllText(safdb, "[DataBase]" & vbCrLf & "Type=MSSQL" & vbCrLf & "Path=" & Server & "\tempdb" & vbCrLf)
        Run(Sub()
                Dim logon As New SAFLogon
                Assert.True(logon.Logon(DataSource, Login, Password, True))
                ' "localhost\demo" splits at the backslash into server localhost and database
                ' demo; a plain source runs queries asynchronously, so g_Synchronous_Execute is
                ' False.
                Assert.Equal({Server, Database}, {logon.tCN.DataSource, logon.tCN.Database})
                Assert.False(SSMGlobal.g_Synchronous_Execute)

                ' A name with no backslash is taken as a database on "(local)".
                Assert.True(logon.Logon(Database, Login, Password, True))
                Assert.Equal({"(local)", Database}, {logon.tCN.DataSource, logon.tCN.Database})

                ' The "PG#" prefix leaves the same server and database but turns on synchronous
                ' execution; that flag is global, so the next logon must turn it off again, as the
                ' .safdb case checks.
                Assert.True(logon.Logon("PG#" & DataSource, Login, Password, True))
                Assert.Equal({Server, Database}, {logon.tCN.DataSource, logon.tCN.Database})
                Assert.True(SSMGlobal.g_Synchronous_Execute)

                Assert.True(logon.Logon(safdb, Login, Password, True))
                Assert.Equal("tempdb", logon.tCN.Database)
                Assert.False(SSMGlobal.g_Synchronous_Execute)

                ' An Access database names no SQL server, so it is refused, not joined to the last one.
                Dim access As String = Path.Combine(Path.GetTempPath(), "access.safdb")
                File.WriteAllText(access, "[DataBase]" & vbCrLf & "Type=Access" & vbCrLf & "Path=C:\data\sales.mdb" & vbCrLf)
                ' A bare .mdb name and a .safdb with Type=Access both make Logon return False.
                For Each entry As String In {"sales.mdb", access}
                    Assert.False(logon.Logon(entry, Login, Password, True))
                Next

                Dim refused As New SAFLogon
                ' Local and UNC paths are refused on OK. No AnswerMessage is armed, so these
                ' refusals must not open a message box, or the step would block until Run's
                ' timeout.
                WhenShown(Of SAFLogon)(
                    Sub(dialog)
                        For Each entry As String In {"C:\data\sales", "\\srv\share\sales"}
                            dialog.DataSource.Text = entry
                            dialog.cmdOK.PerformClick()
                            Assert.True(dialog.Visible)
                        Next
                        ' "D:\sales" ends the dialog instead, yet isLogged stays False, so the
                        ' dialog closing does not by itself mean a logon.
                        dialog.DataSource.Text = "D:\sales"
                        dialog.cmdOK.PerformClick()
                    End Sub)
                refused.ShowDialog()
                Assert.False(refused.isLogged)
                Assert.False(refused.Visible)
            End Sub)
    End Sub

    <Fact>
    Public Sub FailedLogon_ShowsTheServersMessage_AndTheDialogStaysForAnotherTry()
        Dim messages As New List(Of String)
        Run(Sub()
                Dim logon As New SAFLogon
                WhenShown(Of SAFLogon)(
                    Sub(dialog)
                        dialog.DataSource.Text = DataSource
                        dialog.User.Text = Login
                        ' Two failures: a wrong password, then the server written as
                        ' "localhost,1", which fails to connect.
                        For Each attempt As String() In {({DataSource, "wrong"}), ({Server & ",1\" & Database, Password})}
                            dialog.DataSource.Text = attempt(0)
                            dialog.Password.Text = attempt(1)
                            ' AnswerMessage is armed again before every click, since each
                            ' WhenShown acts once and then disposes its timer.
                            AnswerMessage("&OK", Sub(box) messages.Add(box.txtPrompt.Text))
                            dialog.cmdOK.PerformClick()
                            Assert.True(dialog.Visible)
                        Next
                        dialog.DataSource.Text = DataSource
                        dialog.Password.Text = Password
                        dialog.cmdOK.PerformClick()
                    End Sub)
                logon.ShowDialog()
                ' The third try, with the real source and password, ends the dialog logged on.
                Assert.True(logon.isLogged)
            End Sub)
        Assert.Equal(2, messages.Count)
        ' The first message shows the server's own login error after a fixed heading and line
        ' break; the second is only checked to say something after the heading, since that error
        ' text depends on the network.
        Assert.StartsWith("Viga SQLi ühendusega" & vbCrLf & "Login failed for user 'saf'.", messages(0))
        Assert.StartsWith("Viga SQLi ühendusega" & vbCrLf, messages(1))
        Assert.True(messages(1).Length > ("Viga SQLi ühendusega" & vbCrLf).Length)
    End Sub

    <Fact>
    Public Sub DatabaseBrowser_ListsTheServersDatabases_PutsTheChoiceBack_AndRemembersTheServer()
        ' With no settings, the browser's server list starts empty, and SRV_1 can only come from
        ' this test.
        ClearSettings()
        Run(Sub()
                Dim first As New SAFLogon
                WhenShown(Of SAFLogon)(
                    Sub(logon)
                        FillIn(logon, DataSource, Password)
                        WhenShown(Of frmSQLdb)(
                            Sub(browser)
                                ' The browser takes its server from the part of the logon's source
                                ' before the backslash, and the user and password from the logon
                                ' fields.
                                Assert.Equal({Server, Login, Password}, {browser.cmbServer.Text, browser.txUser.Text, browser.txPassword.Text})
                                browser.cmdShow.PerformClick()
                                ' Another server name drops the list, which came from the first.
                                browser.cmbServer.Text = "elsewhere"
                                Assert.Empty(browser.DBList.Items)
                                Assert.False(browser.cmdOK.Enabled)
                                browser.cmbServer.Text = Server
                                browser.cmdShow.PerformClick()
                                ' The list from the matching server holds demo, postgres and
                                ' tempdb, in that order.
                                Assert.Equal({Database, "postgres", "tempdb"}, Texts(browser.DBList.Items))
                                browser.DBList.SelectedItem = "tempdb"
                                browser.cmdOK.PerformClick()
                            End Sub)
                        ' cmdBrowse shows frmSQLdb modally, which is why the browser handler was
                        ' armed first; choosing tempdb writes "localhost\tempdb" back into the
                        ' logon's source.
                        logon.cmdBrowse.PerformClick()
                        Assert.Equal(Server & "\tempdb", logon.DataSource.Text)
                        logon.CmdCancel.PerformClick()
                    End Sub)
                first.ShowDialog()
            End Sub)
        ' The browsed server is stored under user "Default", key "SRV_1", from which the next
        ' browser fills its server list.
        Assert.Equal(Server, Setting("Default", "SRV_1"))

        ' The next start offers the server; a failed Show says why, and a double-click chooses.
        Run(Sub()
                Dim second As New SAFLogon
                WhenShown(Of SAFLogon)(
                    Sub(logon)
                        ' The wrong password makes the browser's first Show fail with the server's
                        ' login message.
                        FillIn(logon, Server & "\tempdb", "wrong")
                        WhenShown(Of frmSQLdb)(
                            Sub(browser)
                                Assert.Equal({Server}, Texts(browser.cmbServer.Items))
                                AnswerMessage("&OK", Sub(box) Assert.Contains("Login failed for user 'saf'.", box.txtPrompt.Text))
                                browser.cmdShow.PerformClick()
                                Assert.Empty(browser.DBList.Items)
                                browser.txPassword.Text = Password
                                ' A list that fails after the logon says why and leaves the dialog working.
                                Dim owner As New SAFLogon
                                ' A separate connection drops the dbo.sysdatabases view that the
                                ' listing reads; the Finally recreates it even when an assertion
                                ' fails, so later tests still get a list.
                                Assert.True(owner.Logon(Server & "\tempdb", Login, Password, True))
                                Dim dropped As New SqlClient.SqlCommand("DROP VIEW dbo.sysdatabases", owner.tCN)
                                dropped.ExecuteNonQuery()
                                Try
                                    AnswerMessage("&OK", Sub(box) Assert.Contains("relation ""dbo.sysdatabases"" does not exist", box.txtPrompt.Text))
                                    browser.cmdShow.PerformClick()
                                    Assert.Empty(browser.DBList.Items)
                                    ' After the failure the list stays empty and the cursor is
                                    ' back to Default.
                                    Assert.Equal(Cursors.Default, browser.Cursor)
                                Finally
                                    ' The view gives non-template databases under a column called
                                    ' name.
                                    dropped.CommandText = "CREATE VIEW dbo.sysdatabases AS SELECT datname::text AS name FROM pg_database WHERE NOT datistemplate"
                                    dropped.ExecuteNonQuery()
                                End Try
                                browser.cmdShow.PerformClick()
                                browser.DBList.SelectedItem = Database
                                ' OnDoubleClick is protected, so it is raised by reflection; the
                                ' double-click chooses the selected database as OK does.
                                Raise(browser.DBList, "OnDoubleClick", EventArgs.Empty)
                            End Sub)
                        logon.cmdBrowse.PerformClick()
                        ' The browser's password also comes back, replacing "wrong" in the logon.
                        Assert.Equal({DataSource, Password}, {logon.DataSource.Text, logon.Password.Text})
                        logon.CmdCancel.PerformClick()
                    End Sub)
                second.ShowDialog()
            End Sub)
    End Sub

    <Fact>
    Public Sub SQLManager_LogsOnWithAndWithoutTheDialog_AndReturnsTheRealResult()
        Run(Sub()
                ' Without the dialog, Logon returns the connection's result directly. No
                ' AnswerMessage is armed for the failing call, so it must not open a message box.
                Assert.True(New clsSQLManager().Logon(DataSource, Login, Password))
                Assert.False(New clsSQLManager().Logon(DataSource, Login, "wrong"))

                ' The calling program's own window, which the modal logon disables while it shows.
                Dim caller As New Form
                ' The caller's own form is shown, so the test can check that it is enabled again
                ' after the modal dialog.
                caller.Show()
                ' A failed try in the dialog, then Cancel.
                WhenShown(Of SAFLogon)(
                    Sub(logon)
                        ' The dialog is filled in from Logon's arguments.
                        Assert.Equal({DataSource, Login}, {logon.DataSource.Text, logon.User.Text})
                        AnswerMessage("&OK")
                        logon.cmdOK.PerformClick()
                        logon.CmdCancel.PerformClick()
                    End Sub)
                ' The failed try's message is answered, then Cancel closes the dialog, and Logon
                ' returns False.
                Assert.False(New clsSQLManager().Logon(DataSource, Login, "wrong", ShowDialog:=True))
                Assert.True(caller.Enabled)

                ' The prefilled fields are enough this time, so OK alone logs on.
                WhenShown(Of SAFLogon)(Sub(logon) logon.cmdOK.PerformClick())
                Dim manager As New clsSQLManager
                Assert.True(manager.Logon(DataSource, Login, Password, ShowDialog:=True))
                Assert.True(caller.Enabled)
                manager.Show()
                Dim window As frmSQLManager = Application.OpenForms.OfType(Of frmSQLManager)().Single()
                Assert.Equal("SQL Manager - localhost\demo - saf", window.Text)
                window.Close()
            End Sub)
    End Sub

    <Fact>
    Public Sub Language_FollowsTheSetting_EnglishWhenSet_RussianFallsBackToEnglish()
        ClearSettings()
        Run(Sub()
                For Each language As SAFLanguageEnum In {SAFLanguageEnum.LANGUAGE_Eng_SAF32, SAFLanguageEnum.LANGUAGE_Rus_SAF32}
                    ' The language is stored as the enum's integer value; the Russian value gets
                    ' the same English captions and messages as English.
                    SetSetting("SAFSQLManager", "Language", CInt(language).ToString())
                    Dim logon As New SAFLogon
                    Assert.Equal({"&User:", "&Password:", "&Cancel"}, {logon.Label1.Text, logon.Label2.Text, logon.CmdCancel.Text})
                    AnswerMessage("&OK", Sub(box) Assert.StartsWith("SQL connection failed", box.txtPrompt.Text))
                    ' SAFLogon.Logon with a wrong password shows its message, which is answered
                    ' and checked by the AnswerMessage armed above.
                    Assert.False(logon.Logon(DataSource, Login, "wrong"))
                Next
            End Sub)
    End Sub

End Class
