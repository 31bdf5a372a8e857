''' <summary>
''' The query window's jobs, in a window opened as a calling program opens it: clsSQLManager's
''' Logon, then Show.
''' </summary>
Public Class QueryWindowTests

    ''' <summary>
    ''' Opens the window as a calling program does, with Logon and then Show. Single picks the one
    ''' visible window that is not disposed, so a window closed earlier in the same test is not
    ''' taken. Activate and DoEvents let it finish showing before keys are sent.
    ''' </summary>
    Private Shared Function OpenWindow(Optional source As String = DataSource) As frmSQLManager
        Dim manager As New clsSQLManager
        Assert.True(manager.Logon(source, Login, Password))
        manager.Show()
        Dim window As frmSQLManager = Application.OpenForms.OfType(Of frmSQLManager)().Single(Function(f) Not f.IsDisposed AndAlso f.Visible)
        window.Activate()
        Application.DoEvents()
        Return window
    End Function

    ''' <summary>
    ''' The checks after each call read the result at once, so the Run click returns only when the
    ''' query has ended, also in asynchronous mode; meanwhile timers still fire, which the Break
    ''' test relies on.
    ''' </summary>
    Private Shared Sub RunQuery(window As frmSQLManager, sql As String)
        window.txQuery.Text = sql
        Click(window.Run)
    End Sub

    ''' <summary>
    ''' Each call makes a new folder named by a GUID, so file names can repeat across tests without
    ''' meeting old files.
    ''' </summary>
    Private Shared Function TempFile(name As String) As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "sqlmanager-tests", Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return Path.Combine(folder, name)
    End Function

    Private Shared Sub AssertRunsQueries(window As frmSQLManager)
        ' One row holds a value of each type and the second holds nulls, so every column's type is
        ' set by the first row alone.
        RunQuery(window, "select 1 as i, 2.5::numeric as n, 'x'::text as t, '2026-01-02'::date as d, true as b, 1.5::float8 as f, '\x01'::bytea as bin union all select 2, null, null, null, null, null, null")
        Assert.True(window.dgResult.Visible)
        Assert.Equal(2, window.dgResult.RowCount)
        Assert.Equal("  Records: 2", window.records.Text)
        ' Only six columns are visible; the bytea column bin is not, which is also why the type
        ' check takes just the first six.
        Assert.Equal({"i", "n", "t", "d", "b", "f"},
                     window.dgResult.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).Select(Function(c) c.Name))
        ' int4, numeric, text, date, bool and float8 map to Integer, Decimal, String, Date,
        ' Boolean and Double.
        Assert.Equal({GetType(Integer), GetType(Decimal), GetType(String), GetType(Date), GetType(Boolean), GetType(Double)},
                     window.dgResult.Columns.Cast(Of DataGridViewColumn)().Take(6).Select(Function(c) c.ValueType))

        ' A failing query switches the result to the text box, which starts with the server's
        ' error.
        RunQuery(window, "select * from nosuchtable")
        Assert.True(window.txResult.Visible)
        Assert.StartsWith("relation ""nosuchtable"" does not exist", window.txResult.Text)
    End Sub

    <Fact>
    Public Sub Run_Asynchronously_Grid_RowCounts_Errors_Selection_GoBatches_AndServerMessages()
        Run(Sub()
                Dim window As frmSQLManager = OpenWindow()
                AssertRunsQueries(window)

                RunQuery(window, "create temp table runs(a int)")
                ' A statement with no rows shows a completion message in the text result.
                Assert.Equal("Command completed succesfully", window.txResult.Text)
                RunQuery(window, "insert into runs values (1), (2), (3)")
                ' For an insert, the records label counts affected rows: three values give "
                ' Records: 3".
                Assert.Equal("  Records: 3", window.records.Text)

                window.txQuery.Text = "select 1 as first" & vbCrLf & "select 42 as answer"
                ' Only the selected text runs, so the grid's first column is "answer", not
                ' "first".
                window.txQuery.Select(window.txQuery.Text.IndexOf("select 42"), "select 42 as answer".Length)
                Click(window.Run)
                Assert.Equal("answer", window.dgResult.Columns(0).Name)

                Dim noticeRowCount As String = "DO $$ BEGIN RAISE NOTICE 'rows: %', (SELECT count(*) FROM runs); END $$"
                ' Only a line of its own ends a batch, not a line whose last word ends in GO.
                RunQuery(window, "insert into runs select a + 3 from runs ALGO" & vbCrLf & "where ALGO.a = 1" & vbCrLf & "GO" & vbCrLf & vbCrLf & "GO" & vbCrLf &
                                 noticeRowCount & vbCrLf & "GO" & vbCrLf)
                Assert.True(window.txResult.Visible)
                Assert.StartsWith("rows: 4", window.txResult.Text)
                ' The text starts and ends with the same notice line, "rows: 4" and a line break.
                Assert.EndsWith("rows: 4" & vbCrLf, window.txResult.Text)

                ' Lines that end in LF alone, as Enter types them under Mono, split the same way.
                RunQuery(window, "insert into runs values (5)" & vbLf & "GO" & vbLf &
                                 noticeRowCount & vbLf & "GO" & vbLf)
                Assert.True(window.txResult.Visible)
                Assert.StartsWith("rows: 5", window.txResult.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub Run_Synchronously_ForAPostgresDataSource()
        Run(Sub()
                ' A "PG#" source turns synchronous execution on, and the same query checks must
                ' hold.
                Dim window As frmSQLManager = OpenWindow("PG#" & DataSource)
                Assert.True(SSMGlobal.g_Synchronous_Execute)
                AssertRunsQueries(window)
            End Sub)
    End Sub

    <Fact>
    Public Sub Break_CancelsTheRunningQuery_FromTheButtonAndFromCtrlQ()
        Run(Sub()
                Dim window As frmSQLManager = OpenWindow()
                For Each fromKey As Boolean In {False, True}
                    Dim started As Date = Now
                    ' Armed before RunQuery, because RunQuery does not return until the query
                    ' ends. Break becomes enabled once the query is running, while Run is disabled
                    ' and the duration counts from zero.
                    WhenReady(Function() window.Break.Enabled,
                              Sub()
                                  Assert.False(window.Run.Enabled)
                                  Assert.StartsWith("00:00:0", window.durations.Text)
                                  If fromKey Then Press(window.txQuery, Keys.Control Or Keys.Q) Else Click(window.Break)
                              End Sub)
                    RunQuery(window, "select pg_sleep(30)")
                    ' The 30-second sleep has to stop within 15 seconds, from the button and from
                    ' Ctrl+Q alike.
                    Assert.True((Now - started).TotalSeconds < 15)
                    Assert.StartsWith("Operation cancelled by user.", window.txResult.Text)
                    Assert.True(window.Run.Enabled)
                Next
            End Sub)
    End Sub

    <Fact>
    Public Sub Open_ReadsASqlOrTextFileIntoTheQuery()
        Run(Sub()
                Dim window As frmSQLManager = OpenWindow()
                Dim script As String = TempFile("script.sql")
                File.WriteAllText(script, "select 'from a file' as source")
                ' Answer is armed before the key, because the file dialog is modal; it types into
                ' the last TextBox or ComboBox of a form whose type is not one of the program's
                ' own.
                Answer(script)
                Press(window.txQuery, Keys.Control Or Keys.O)
                Assert.Equal("select 'from a file' as source", window.txQuery.Text)

                Dim text As String = TempFile("notes.txt")
                File.WriteAllText(text, "select 2")
                Answer(text)
                ' The Open button reads a .txt file the same way as Ctrl+O reads a .sql file.
                Click(window.Open)
                Assert.Equal("select 2", window.txQuery.Text)
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveSQL_CtrlSAsksOnceThenWrites_SaveButtonAsksAndConfirmsOverwriting()
        ' Without settings, no file name is remembered, so the first Ctrl+S has to ask.
        ClearSettings()
        Dim script As String = TempFile("script.sql")
        Run(Sub()
                Dim window As frmSQLManager = OpenWindow()
                window.txQuery.Focus()
                window.txQuery.Text = "select 1"
                Answer(script)
                Press(window.txQuery, Keys.Control Or Keys.S)
                Assert.Equal("select 1", File.ReadAllText(script))
                window.txQuery.Text = "select 2"
                ' No Answer is armed here, so the second Ctrl+S writes to the remembered file
                ' without asking.
                Press(window.txQuery, Keys.Control Or Keys.S)
                Assert.Equal("select 2", File.ReadAllText(script))

                window.txQuery.Text = "select 3"
                ' The Save button always asks for a name, and since the file exists it asks before
                ' overwriting: "&Ei" leaves "select 2" in the file, while "&Jah" writes "select
                ' 3".
                For Each answer As String In {"&Ei", "&Jah"}
                    UI.Answer(script)
                    AnswerMessage(answer, Sub(box) Assert.Equal("Fail on olemas - kas kirjutada üle?", box.lblPrompt.Text))
                    Click(window.Save)
                    Assert.Equal(If(answer = "&Ei", "select 2", "select 3"), File.ReadAllText(script))
                    Assert.True(window.Enabled)
                Next

                ' A file that can't be written is said so, from Ctrl+S and from the Save button.
                File.Delete(script)
                ' A folder with the script's name makes the write fail; Ctrl+S still uses the
                ' remembered name, and its message names that path.
                Directory.CreateDirectory(script)
                Dim told As New List(Of String)
                AnswerMessage("&OK", Sub(box) told.Add(box.txtPrompt.Text))
                Press(window.txQuery, Keys.Control Or Keys.S)
                ' The Save button is given a 300-character name, which fails too, so two messages
                ' are shown in all.
                UI.Answer(Path.Combine(Path.GetDirectoryName(script), New String("x"c, 300) & ".sql"))
                AnswerMessage("&OK", Sub(box) told.Add(box.txtPrompt.Text))
                Click(window.Save)
                Assert.Equal(2, told.Count)
                Assert.Contains(script, told(0))
            End Sub)
    End Sub

    <Fact>
    Public Sub SaveResults_WritesHeaderAndRows_OnlyTheSelectedRowsWhenSelected()
        ClearSettings()
        Dim results As String = TempFile("results.txt")
        ' Dates are written in the current culture's short date form, so the expected line is
        ' built the same way.
        Dim day As String = New Date(2026, 1, 2).ToShortDateString()
        Run(Sub()
                Dim window As frmSQLManager = OpenWindow()
                RunQuery(window, "select 1 as i, 'He said ""hi""; bye' as s, 2.50::numeric as n, '2026-01-02'::date as d " &
                                 "union all select 2, null, 0.125, null order by 1")
                window.dgResult.Focus()
                window.dgResult.ClearSelection()
                Answer(results)
                ' With nothing selected, every row is written under a header. Fields are separated
                ' by ";", text that has a ";" or a quote is quoted with its inner quotes doubled,
                ' numeric 2.50 is written as 2.5, and nulls are left empty.
                Press(window.dgResult, Keys.Control Or Keys.S)
                Assert.Equal({"i;s;n;d", "1;""He said """"hi""""; bye"";2.5;" & day, "2;;0.125;"}, File.ReadAllLines(results))

                ' With row 1 selected, only that row follows the header; the file exists already,
                ' so the overwrite question is answered.
                window.dgResult.Rows(1).Selected = True
                Answer(results)
                AnswerMessage("&Jah")
                Click(window.Save)
                Assert.Equal({"i;s;n;d", "2;;0.125;"}, File.ReadAllLines(results))
                Assert.True(window.Enabled)

                ' A file that can't be written is said so.
                Dim told As String = Nothing
                ' A 300-character name can't be written, and a message says so.
                Answer(Path.Combine(Path.GetDirectoryName(results), New String("x"c, 300) & ".txt"))
                AnswerMessage("&OK", Sub(box) told = box.txtPrompt.Text)
                Click(window.Save)
                Assert.NotNull(told)
            End Sub)
    End Sub

    <Fact>
    Public Sub Search_InTheQueryAndTheGrid_WithKeysAndToolbar_AndSaysWhenNothingMoreIsFound()
        Run(Sub()
                Dim window As frmSQLManager = OpenWindow()
                ' ORDER BY 1 puts 'abc', 'xabc' and 'zzz' in grid rows 0, 1 and 2.
                Dim sql As String = "select 'abc' as v union all select 'xabc' union all select 'zzz' order by 1"
                window.txQuery.Text = sql
                window.txQuery.Focus()
                Answer("abc")
                ' Ctrl+F asks for the text and selects its first match; F3 then moves to the "abc"
                ' inside "xabc", one character past where "xabc" starts.
                Press(window.txQuery, Keys.Control Or Keys.F)
                Assert.Equal(sql.IndexOf("abc"), window.txQuery.SelectionStart)
                Press(window.txQuery, Keys.F3)
                Assert.Equal(sql.IndexOf("xabc") + 1, window.txQuery.SelectionStart)
                AnswerMessage("&OK", Sub(box) Assert.Equal("No more matching results", box.txtPrompt.Text))
                ' A third search finds nothing more and says so.
                Press(window.txQuery, Keys.F3)
                window.txQuery.Select(0, 0)
                ' FindNext reuses the remembered text without asking and searches from the caret,
                ' here the start.
                Click(window.FindNext)
                Assert.Equal(sql.IndexOf("abc"), window.txQuery.SelectionStart)
                Answer("zzz")
                ' Find asks for new text each time.
                Click(window.Find)
                Assert.Equal(sql.IndexOf("zzz"), window.txQuery.SelectionStart)

                window.txQuery.Select(0, 0)
                Click(window.Run)
                window.dgResult.Focus()
                ' The grid's Ctrl+F lands on row 0 although the current cell is on row 2; F3 moves
                ' on to row 1.
                window.dgResult.CurrentCell = window.dgResult.Rows(2).Cells(0)
                Answer("abc")
                Press(window.dgResult, Keys.Control Or Keys.F)
                Assert.Equal(0, window.dgResult.CurrentCell.RowIndex)
                Press(window.dgResult, Keys.F3)
                Assert.Equal(1, window.dgResult.CurrentCell.RowIndex)
                AnswerMessage("&OK", Sub(box) Assert.Equal("No more records found", box.txtPrompt.Text))
                Press(window.dgResult, Keys.F3)
                window.dgResult.CurrentCell = window.dgResult.Rows(0).Cells(0)
                ' FindNext searches after the current row, so from row 0 it stops on row 1, and
                ' "zz" matches part of "zzz".
                Click(window.FindNext)
                Assert.Equal(1, window.dgResult.CurrentCell.RowIndex)
                Answer("zz")
                Click(window.Find)
                Assert.Equal(2, window.dgResult.CurrentCell.RowIndex)
            End Sub)
    End Sub

    <Fact>
    Public Sub CtrlR_ShowsAndHidesTheResults_CtrlTab_MovesBetweenQueryAndResults()
        Run(Sub()
                Dim window As frmSQLManager = OpenWindow()
                RunQuery(window, "select 1 as one")
                Assert.False(window.splitSQL.Panel2Collapsed)
                ' Ctrl+R toggles whether the results panel is collapsed.
                Press(window.txQuery, Keys.Control Or Keys.R)
                Assert.True(window.splitSQL.Panel2Collapsed)
                Press(window.txQuery, Keys.Control Or Keys.R)
                Assert.False(window.splitSQL.Panel2Collapsed)

                window.txQuery.Focus()
                ' Ctrl+Tab moves focus from the query to the grid and back.
                Press(window.txQuery, Keys.Control Or Keys.Tab)
                Assert.True(window.dgResult.Focused)
                Press(window.dgResult, Keys.Control Or Keys.Tab)
                Assert.True(window.txQuery.Focused)
            End Sub)
    End Sub

    <Fact>
    Public Sub Placement_IsSavedOnClosing_AndRestoredAtTheNextStart()
        ' Cleared first, so the bounds read at the next start can only be the ones saved on
        ' closing here.
        ClearSettings()
        Run(Sub()
                Dim window As frmSQLManager = OpenWindow()
                window.SetBounds(50, 60, 640, 480)
                window.Close()
                Dim again As frmSQLManager = OpenWindow()
                ' The second window opens at exactly the bounds the first had when it closed.
                Assert.Equal(New Drawing.Rectangle(50, 60, 640, 480), again.Bounds)
            End Sub)
    End Sub

End Class
