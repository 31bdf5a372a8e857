' Lets the user edit or load T-SQL, run it over a SqlConnection given through Connection, and see
' the outcome either as a grid of rows or as text built from server messages and errors. F5 or the
' Run button goes to RunSQL, which splits the script on GO lines and runs each batch, or runs a
' single batch synchronously or asynchronously and hands the reader to ReadData to fill the grid.
' While an asynchronous run is waiting, isRunning is set by StartTimer and cleared by StopTimer;
' Set_Buttons and the key handlers read it to lock Open and Run and unlock Break. mFileName links
' loading and saving the script, and one search string per pane links Ctrl+F to F3. Window bounds
' and placement are read from settings on load and written back on closing.
Option Compare Text
Option Explicit On
Imports System.Data.SqlClient
Imports Mellaria.SAF.SAFTypeLibNET

Friend Class frmSQLManager
    ''' <summary>
    ''' Declared WithEvents so that SQLCon_InfoMessage receives server messages from whatever
    ''' connection is assigned through Connection.
    ''' </summary>
    Private WithEvents SQLCon As SqlConnection
    ''' <summary>
    ''' Reader from the last single-batch run; ReadData closes it after loading, and RunSQL closes
    ''' any leftover one before it starts a new run.
    ''' </summary>
    Private WithEvents SQLReader As SqlDataReader
    ''' <summary>
    ''' Last command created by RunSQL; Break and Ctrl+Q call Cancel on it while isRunning is True.
    ''' </summary>
    Private WithEvents tSQLCMD As SqlCommand
    ''' <summary>
    ''' Script path shared by LoadSQL, SaveSQL and SaveSQLAs; while it is empty, SaveSQL asks for a
    ''' name.
    ''' </summary>
    Private mFileName As String
    ''' <summary>
    ''' True only between StartTimer and StopTimer, which happens only on RunSQL's asynchronous
    ''' path; a synchronous run never sets it.
    ''' </summary>
    Private isRunning As Boolean
    ''' <summary>
    ''' Set by StartTimer and read on each tmrDuration tick to work out the elapsed time.
    ''' </summary>
    Private mStartTime As Date
    ''' <summary>
    ''' Last text searched for in the grid; F3 repeats it, and dgResult_Enter shows it in the status
    ''' bar.
    ''' </summary>
    Private tGridSearchString As String
    ''' <summary>
    ''' Last text searched for in the query box, used the same way by txQuery's F3 and Enter
    ''' handlers.
    ''' </summary>
    Private tQuerySearchString As String

    Public Property Connection() As SqlConnection
        Get
            Return SQLCon
        End Get
        Set(ByVal value As SqlConnection)
            ' Only the caption can fail after the assignment, so the connection is stored even if
            ' the caption cannot be built; assigning Nothing leaves the caption as it was.
            On Error Resume Next
            SQLCon = value
            If SQLCon IsNot Nothing Then
                ' The builder parses the connection string to get the user name; with no User ID
                ' in the string the caption ends in " - ".
                Dim objConnectionInfo As New SqlConnectionStringBuilder(SQLCon.ConnectionString)
                Me.Text = "SQL Manager - " + SQLCon.DataSource + "\" + SQLCon.Database + " - " + objConnectionInfo.UserID
            End If
        End Set
    End Property

    ''' <summary>
    ''' Has no error guard and needs SQLCon set; its only caller is ReadData, which is reached only
    ''' after RunSQL has checked SQLCon.
    ''' </summary>
    Private Sub SetCaption()
        Dim objConnectionInfo As New SqlConnectionStringBuilder(SQLCon.ConnectionString)

        Me.Text = "SQL Manager - " + SQLCon.DataSource + "\" + SQLCon.Database + " - " + objConnectionInfo.UserID
    End Sub

    ''' <summary>
    ''' Called by RunSQL only on the single-batch path, once SQLReader holds the result. Under
    ''' Resume Next, a step that fails is skipped and the rest still runs.
    ''' </summary>
    Private Sub ReadData()
        ' ------------------------------------------------------------------
        On Error Resume Next
        '
        ' Read query result and fill the grid
        '
        Dim fld As DataGridViewColumn
        Dim rs As New DataTable
        Application.DoEvents()

        ' Clears isRunning and restores the cursor; after a synchronous run the timer was never
        ' started, so this only makes the state consistent.
        StopTimer()

        ' Values of zero or less clear the records panel; for a command without rows this is the
        ' count still shown after the Else branch below.
        Status_R(SQLReader.RecordsAffected)
        Set_Buttons()
        ' Loads the rows into the table; a command that returns no result set leaves the table
        ' with no columns.
        rs.Load(SQLReader)
        SQLReader.Close()
        dgResult.AutoGenerateColumns = True
        dgResult.DataSource = rs
        For Each fld In dgResult.Columns
            If fld.CellType Is GetType(DataGridViewImageCell) Then
                fld.Visible = False
            End If
        Next
        dgResult.Refresh()
        splitSQL.Panel2Collapsed = False
        ' Columns decide which pane is shown: a SELECT giving 12 rows shows the grid and "Records:
        ' 12", while an UPDATE gives no columns and shows the text pane.
        If dgResult.ColumnCount > 0 Then
            Status_R(rs.Rows.Count)
            txResult.Visible = False
            dgResult.Visible = True
        Else
            txResult.Visible = True
            dgResult.Visible = False
            ' This replaces, and does not append to, any text that SQLCon_InfoMessage added during
            ' the run.
            txResult.Text = "Command completed succesfully"
        End If

        SetCaption()
    End Sub


    ''' <summary>
    ''' Appends each server message to the text pane; RunSQL empties the pane before every run, so
    ''' the text covers only the current run.
    ''' </summary>
    Private Sub SQLCon_InfoMessage(ByVal sender As Object, ByVal e As SqlInfoMessageEventArgs) Handles SQLCon.InfoMessage
        ' ------------------------------------------------------------------------------------
        If e.Errors.Count > 0 Then
            txResult.Text = txResult.Text & e.Message & vbCrLf
        End If
    End Sub

    Private Sub frmSQLManager_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        '--------------------------------------------------------------------------------------------
    End Sub


    Private Sub frmSQLManager_KeyDown(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        ' ----------------------------------------------------------------------------------------
        Dim KeyCode As Integer = eventArgs.KeyCode
        ' Modifier flags sit above the key code (Shift &H10000, Control &H20000, Alt &H40000), so
        ' the quotient is zero only when no modifier is held; Ctrl+Tab (&H20009) gives 2.
        Dim Shift As Integer = eventArgs.KeyData \ &H10000

        Select Case Shift
            Case 0

                Select Case KeyCode
                    Case System.Windows.Forms.Keys.F5
                        ' F5 is ignored while an asynchronous query is still waiting.
                        If Not isRunning Then
                            KeyCode = 0
                            RunSQL()
                        End If
                End Select
            Case Else

                ' Any combination that includes Shift does nothing here; only Control without
                ' Shift reaches the Tab switch.
                If eventArgs.Shift Then
                ElseIf eventArgs.Control Then
                    Select Case KeyCode
                        Case System.Windows.Forms.Keys.Tab
                            ' Focus in a pane makes the split container the form's ActiveControl.
                            If Me.ActiveControl.Name = "splitSQL" AndAlso splitSQL.ActiveControl.Name = "txQuery" Then
                                ' Ctrl+Tab from the query jumps to whichever result pane is
                                ' visible; from anywhere else it goes back to the query.
                                If dgResult.Visible Then
                                    KeyCode = 0
                                    dgResult.Focus()
                                ElseIf txResult.Visible Then
                                    KeyCode = 0
                                    txResult.Focus()
                                End If
                            Else
                                KeyCode = 0
                                txQuery.Focus()
                            End If
                    End Select
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Ctrl+letter combinations arrive here as control characters (15, 17, 18, 19), which is why
    ''' the cases test numbers and not letters.
    ''' </summary>
    Private Sub frmSQLManager_KeyPress(ByVal eventSender As System.Object, ByVal eventArgs As System.Windows.Forms.KeyPressEventArgs) Handles Me.KeyPress
        ' ------------------------------------------------------------------------------------------
        Dim KeyAscii As Integer = Asc(eventArgs.KeyChar)
        On Error Resume Next

        Select Case KeyAscii
            Case 15 ' Ctrl+O
                If Not isRunning Then
                    LoadSQL()
                    KeyAscii = 0
                End If
            Case 17  ' Ctrl+Q
                If isRunning Then
                    ' Cancels the waiting command and clears isRunning at once; RunSQL's wait loop
                    ' then ends when the cancelled call completes.
                    tSQLCMD.Cancel()
                    StopTimer()
                    KeyAscii = 0
                End If
            Case 18  'Ctrl+R -- switch results display window
                splitSQL.Panel2Collapsed = Not splitSQL.Panel2Collapsed
                KeyAscii = 0
            Case 19  'Ctrl + S -- save SQL
                ' Ctrl+S writes to the current script file through SaveSQL and asks for a name
                ' only if there is none, whereas the toolbar Save always asks.
                If Me.ActiveControl.Name = "splitSQL" Then
                    Select Case splitSQL.ActiveControl.Name
                        Case Is = "dgResult"
                            SaveResult()
                        Case Else
                            SaveSQL(False)
                    End Select
                Else
                    SaveSQL(False)
                End If
                KeyAscii = 0
        End Select

        ' Consumed keys are turned into Chr(0) and marked handled so the control character is not
        ' passed on to the focused control.
        eventArgs.KeyChar = Chr(KeyAscii)
        If KeyAscii = 0 Then
            eventArgs.Handled = True
        End If
    End Sub

    ''' <summary>
    ''' Restores bounds stored in twips, using the current bounds as defaults, and clamps them to
    ''' the primary screen. After that it applies the saved placement string, which takes over from
    ''' these bounds.
    ''' </summary>
    Private Sub frmSQLManager_Load(ByVal eventSender As Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' ----------------------------------------------------------------------------------------------
        Dim sett_name As String
        Dim l As Integer
        Dim t As Integer
        Dim h As Integer
        Dim w As Integer
        Dim savedSplit As Integer

        l = SSMGlobal.Settings.SettingsValue("SAFSQLMgr.Left", VB6Helper.VB6Helper.VB6PixelsToTwipsX(Me.Left))
        t = SSMGlobal.Settings.SettingsValue("SAFSQLMgr.Top", VB6Helper.VB6Helper.VB6PixelsToTwipsY(Me.Top))
        h = SSMGlobal.Settings.SettingsValue("SAFSQLMgr.Height", VB6Helper.VB6Helper.VB6PixelsToTwipsY(Me.Height))
        w = SSMGlobal.Settings.SettingsValue("SAFSQLMgr.Width", VB6Helper.VB6Helper.VB6PixelsToTwipsX(Me.Width))
        savedSplit = SSMGlobal.Settings.SettingsValue("SAFSQLMgrNET.Split", 200)

        ' Minimum size is 200 twips each way; a stored Height of 150 becomes 200.
        If h < 200 Then h = 200
        If w < 200 Then w = 200

        If l < 0 Then l = 0
        If t < 0 Then t = 0

        ' Keeps at least 200 twips of the window's left edge inside the primary screen's width;
        ' the Top check below does the same for the height.
        If l > VB6Helper.VB6Helper.VB6PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - 200 Then
            l = VB6Helper.VB6Helper.VB6PixelsToTwipsX(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Width) - 200
        End If
        If t > VB6Helper.VB6Helper.VB6PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - 200 Then
            t = VB6Helper.VB6Helper.VB6PixelsToTwipsY(System.Windows.Forms.Screen.PrimaryScreen.Bounds.Height) - 200
        End If
        Me.SetBounds(VB6Helper.VB6Helper.VB6TwipsToPixelsX(l), VB6Helper.VB6Helper.VB6TwipsToPixelsY(t), VB6Helper.VB6Helper.VB6TwipsToPixelsX(w), VB6Helper.VB6Helper.VB6TwipsToPixelsY(h))

        If savedSplit < 5 Then savedSplit = 5
        If savedSplit > 95 Then savedSplit = 95

        ' The result pane starts collapsed; the first run or Ctrl+R opens it.
        Me.splitSQL.Panel2Collapsed = True
        Me.txQuery.Text = ""
        Me.txResult.Text = ""

        Set_Buttons()

        Status()

        ' The key is "Dialog." plus the form name, the same key that FormClosing writes the
        ' placement string to.
        sett_name = "Dialog." & Me.Name
        Dim dialogSettings As String = SSMGlobal.Settings.SettingsValue(sett_name, "")
        Dim dialogFormBorderStyle As System.Windows.Forms.FormBorderStyle
        dialogFormBorderStyle = Me.FormBorderStyle
        ' Tool-window border styles are swapped for their normal counterparts while the placement
        ' is applied, and the original style is restored straight after.
        Select Case dialogFormBorderStyle
            Case System.Windows.Forms.FormBorderStyle.FixedToolWindow
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
            Case System.Windows.Forms.FormBorderStyle.SizableToolWindow
                Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.Sizable
        End Select


        SAFCompNET.WindowPlacement.SetPlacement(Me.Handle, dialogSettings)
        Me.FormBorderStyle = dialogFormBorderStyle
    End Sub

    Private Sub frmSQLManager_Resize(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Resize
        ' --------------------------------------------------------------------------------------------------

    End Sub

    Private Sub frmSQLManager_FormClosed(ByVal eventSender As Object, ByVal eventArgs As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed
        ' ----------------------------------------------------------------------------------------------
        On Error Resume Next

        ' Position is stored only for a normal window, so the bounds of a maximized or minimized
        ' window are not saved; the splitter distance is stored in every case.
        If SQLCon IsNot Nothing And isRunning Then
        End If

        ' The connection is only released from the form here, not closed.
        SQLCon = Nothing

        If Me.WindowState = System.Windows.Forms.FormWindowState.Normal Then
            SSMGlobal.Settings.SettingsValue("SAFSQLMgr.Left") = VB6Helper.VB6Helper.VB6PixelsToTwipsX(Me.Left)
            SSMGlobal.Settings.SettingsValue("SAFSQLMgr.Top") = VB6Helper.VB6Helper.VB6PixelsToTwipsY(Me.Top)
            SSMGlobal.Settings.SettingsValue("SAFSQLMgr.Height") = VB6Helper.VB6Helper.VB6PixelsToTwipsY(Me.Height)
            SSMGlobal.Settings.SettingsValue("SAFSQLMgr.Width") = VB6Helper.VB6Helper.VB6PixelsToTwipsX(Me.Width)
        End If
        Dim savedSplit As Integer = splitSQL.SplitterDistance
        SSMGlobal.Settings.SettingsValue("SAFSQLMgrNET.Split") = savedSplit
    End Sub


    ''' <summary>
    ''' Returns True when the SQL ran without an error reaching Err_Execute, and False when it
    ''' refused, failed or nothing ran.
    ''' </summary>
    Private Function RunSQL() As Boolean
        Dim i As Integer
        Dim tResult As IAsyncResult
        Dim mQuery As String

        ' Also stops re-entry from the Run button or F5 while the asynchronous wait loop is
        ' handling window messages.
        If isRunning OrElse SQLCon Is Nothing Then Exit Function

        On Error GoTo Err_Execute

        ' check if any text is selected
        If txQuery.SelectionLength > 0 Then
            ' With a selection, only the selected text runs, so one statement can be run out of a
            ' longer script.
            mQuery = Trim(txQuery.SelectedText)
        Else
            mQuery = Trim(txQuery.Text)
        End If

        txResult.Text = ""
        ' A SqlConnection allows only one open reader without MARS, so any earlier reader is
        ' closed first, and errors while closing are ignored.
        If SQLReader IsNot Nothing Then
            On Error Resume Next
            SQLReader.Close()
            SQLReader = Nothing
            On Error GoTo Err_Execute
        End If


        Dim results() As String
        ' The delimiter is a line of its own that holds GO followed by CRLF or LF alone, matched
        ' case-sensitively. Because mQuery was trimmed, a final GO with no line after it stays
        ' inside the last batch.
        results = System.Text.RegularExpressions.Regex.Split(mQuery, "^GO\r?\n", System.Text.RegularExpressions.RegexOptions.Multiline)
        ' More than one part means at least one GO line. Each non-blank batch then runs in order
        ' with ExecuteNonQuery, so rows are discarded and the grid is not filled; the first batch
        ' that fails jumps to Err_Execute and the later ones do not run. "SELECT 1" GO "SELECT 2"
        ' gives two batches.
        If UBound(results) > 0 Then
            ' There are "GO" statemets in SQL text - iterate through sections

            For i = 0 To UBound(results)
                ' A batch made only of CRLFs and spaces, such as the text between two GO lines in
                ' a row, is skipped.
                If Len(Trim(Replace(results(i), vbCrLf, ""))) > 0 Then
                    tSQLCMD = SQLCon.CreateCommand
                    tSQLCMD.CommandText = results(i)
                    tSQLCMD.ExecuteNonQuery()
                End If
            Next
        Else
            ' No Multiple sections - ru as usual
            tSQLCMD = SQLCon.CreateCommand

            tSQLCMD.CommandText = mQuery
            ' The global flag picks the mode; a synchronous run blocks the UI, and because
            ' StartTimer is not called, Break stays disabled.
            If g_Synchronous_Execute Then
                ' Sunchronous execution mode
                SQLReader = tSQLCMD.ExecuteReader
            Else
                ' Asynchronous mode
                tResult = tSQLCMD.BeginExecuteReader()
                ' Sets isRunning, so Set_Buttons disables Open and Run and enables Break.
                StartTimer()
                Set_Buttons()

                ' Window messages are handled while waiting, so Break, Ctrl+Q and the duration
                ' timer are reached while the query runs.
                While Not tResult.IsCompleted
                    System.Threading.Thread.Sleep(100)
                    Application.DoEvents()
                End While

                ' Reached once the command completes, fails or is cancelled; a failure or
                ' cancellation is raised by EndExecuteReader below and goes to Err_Execute.
                StopTimer()
                Set_Buttons()

                SQLReader = tSQLCMD.EndExecuteReader(tResult)
            End If

            ReadData()
            RunSQL = True
            Exit Function
        End If


        ' Reached only after all GO batches ran. The result pane is shown through End_Execute only
        ' when g_Synchronous_Execute is False; otherwise the panes stay as they were.
        RunSQL = True

        If g_Synchronous_Execute Then
            Exit Function
        End If
        GoTo End_Execute
' A SqlException adds its message to the text already gathered from InfoMessage, while any other
' exception replaces the text with its full ToString output.
Err_Execute:
        If Err.Number Then
            If TypeOf (Err.GetException()) Is SqlException Then
                If Err.GetException.Message = "" Then
                    txResult.Text = txResult.Text & "Unspecified error" & vbCrLf
                Else
                    txResult.Text = txResult.Text & Err.GetException.Message & vbCrLf
                End If
            Else
                txResult.Text = Err.GetException.ToString
            End If
            txResult.Visible = True
            dgResult.Visible = False
            splitSQL.Panel2Collapsed = False
            ' The reader is still Nothing when the error came before a reader was returned, so
            ' Status clears all panels.
            If SQLReader IsNot Nothing Then
                Status_R(SQLReader.RecordsAffected)
            Else
                Status()
            End If
        End If
' Also reached by falling through from Err_Execute, so every error and every GO run ends with the
' text pane visible.
End_Execute:
        On Error Resume Next
        txResult.Visible = True
        dgResult.Visible = False
        splitSQL.Panel2Collapsed = False

    End Function

    ''' <summary>
    ''' Returns True only after the file replaces the query text. Loading is refused while a query
    ''' runs or when no connection is set, and any error ends the function quietly with False.
    ''' </summary>
    Private Function LoadSQL() As Boolean
        ' -------------------------------------------------------------------------------
        '   Load SQL from file
        '
        Dim F As IO.StreamReader
        If isRunning Or SQLCon Is Nothing Then Exit Function
        On Error GoTo Err_LOADSQL
        With FileDlgOpen
            ' The dialog opens on the last script file, and the chosen name becomes mFileName for
            ' later saves.
            .FileName = mFileName
            .Filter = "SQL Query File (*.sql,*.txt)|*.sql;*.txt"
            .FilterIndex = 1
            If .ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Function
            mFileName = .FileName
        End With

        If mFileName = "" Then Exit Function
        ' True makes the reader detect the encoding from a byte order mark when the file has one.
        F = New IO.StreamReader(mFileName, True)
        txQuery.Text = F.ReadToEnd
        F.Close()
        LoadSQL = True


Err_LOADSQL:

    End Function

    ''' <summary>
    ''' With a known file name it overwrites that file without asking; otherwise OverWrite is passed
    ''' on to SaveSQLAs.
    ''' </summary>
    Private Function SaveSQL(Optional ByRef OverWrite As Boolean = False) As Boolean
        ' --------------------------------------------------------------
        '   Save SQL script into file
        '   if no file assigned then
        '       ask for file and then save
        On Error GoTo Err_SaveSQL
        Dim F As IO.StreamWriter
        If mFileName = "" Then
            SaveSQL = SaveSQLAs(OverWrite)
        Else
            ' The append flag False truncates the file, so the file holds exactly the query text.
            F = New IO.StreamWriter(mFileName, False)
            F.Write(txQuery.Text)
            F.Close()
            SaveSQL = True
        End If
        Exit Function

Err_SaveSQL:
        ' The failure is shown, and a writer that a failed write left open is closed.
        SAFMsgBox(Err.Description, SAFMsgBoxStyle.Exclamation, "SAF SQL Manager")
        ' GoTo -1 resets the active error, without which the Resume Next below would not apply
        ' inside this handler.
        On Error GoTo -1
        On Error Resume Next
        If F IsNot Nothing Then F.Close()
    End Function

    ''' <summary>
    ''' The dialog's own overwrite prompt is turned off because the overwrite question below takes
    ''' its place, and OverWrite True skips that question.
    ''' </summary>
    Private Function SaveSQLAs(Optional ByRef OverWrite As Boolean = False) As Boolean
        ' ----------------------------------------------------------------------------------------
        '   Ask file name and save SQL into file
        '
        '   OverWrite
        '       if set to TRUE then allways overwrite
        '       if FALSE usual behaviour
        '
        On Error GoTo Err_SaveSQLAs
        Dim mSQLWriter As IO.StreamWriter
        With FileDlgSave
            .FileName = mFileName
            .CheckFileExists = False
            .OverwritePrompt = False
            .Filter = "SQL Query File (*.sql,*.txt)|*.sql;*.txt"
            .FilterIndex = 1

            If .ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then Exit Function
            ' mFileName takes the new name before the overwrite question, so it stays set even
            ' when the user then declines.
            mFileName = .FileName
        End With
        If OverWrite = False Then
            If IO.File.Exists(mFileName) Then
                ' Any answer other than Yes returns False and writes nothing.
                If SAFMsgBox("Fail on olemas - kas kirjutada üle?", CType(292, SAFMsgBoxStyle), "SAF SQL Manager") <> SAFMsgBoxResult.vbSAFMsgBoxResultYes Then Exit Function
            End If
        End If
        mSQLWriter = New IO.StreamWriter(mFileName, False)
        mSQLWriter.Write(txQuery.Text)
        mSQLWriter.Close()
        SaveSQLAs = True

        Exit Function
Err_SaveSQLAs:
        ' The failure is shown, and a writer that a failed write left open is closed.
        SAFMsgBox(Err.Description, SAFMsgBoxStyle.Exclamation, "SAF SQL Manager")
        On Error GoTo -1
        On Error Resume Next
        If mSQLWriter IsNot Nothing Then mSQLWriter.Close()
    End Function

    ''' <summary>
    ''' Writes a header line and then either the whole-row selection or, when none is selected,
    ''' every grid row, each line built by GetLine. The Static name is remembered between calls,
    ''' apart from the script's mFileName.
    ''' </summary>
    Private Function SaveResult() As Boolean
        ' -------------------------------------------------------------------
        '   Save result grid into txt file
        '
        Static mResultFileName As String
        Dim x As String
        Dim F As IO.StreamWriter
        Dim DG As DataGridView
        Dim rw As DataGridViewRow
        Dim dr As DataRow

        On Error GoTo e_Save_result
        ' Take Datagride object into DG
        ' -----------------------------------------------------------
        DG = dgResult
        With FileDlgSave
            .FileName = mResultFileName
            .CheckFileExists = False
            .OverwritePrompt = False
            .Filter = "Text file, separated by ';' (*.txt)|*.txt"
            .FilterIndex = 1
            If .ShowDialog() = System.Windows.Forms.DialogResult.Cancel Then
                Exit Function
            Else
                mResultFileName = .FileName
            End If
        End With
        If IO.File.Exists(mResultFileName) Then
            If SAFMsgBox("Selline fail on juba olemas - kas kirjutada üle?", CType(292, SAFMsgBoxStyle), "SAF SQL Manager") <> SAFMsgBoxResult.vbSAFMsgBoxResultYes Then Exit Function
        End If
        F = New IO.StreamWriter(mResultFileName, False)

        ' From here on, a failing row is skipped and the rest are still written.
        On Error Resume Next

        x = Trim(GetLine(DG, Nothing))
        If x <> "" Then F.WriteLine(x)

        ' SelectedRows counts only rows selected as whole rows, so a selection of separate cells
        ' falls back to all rows.
        If DG.SelectedRows.Count > 0 Then
            For Each rw In DG.SelectedRows
                ' The grid row leads back to the DataRow so that GetLine reads the typed value and
                ' not the displayed text.
                dr = CType(rw.DataBoundItem, DataRowView).Row
                ' convert DataGridView lne to text line
                x = Trim(GetLine(DG, dr))
                If x <> "" Then F.WriteLine(x)
            Next
        Else
            For Each rw In DG.Rows
                dr = CType(rw.DataBoundItem, DataRowView).Row
                ' convert DataGridView lne to text line
                x = Trim(GetLine(DG, dr))
                If x <> "" Then F.WriteLine(x)
            Next
        End If
        F.Close()
        SaveResult = True
        Exit Function
e_Save_result:
        ' The failure is shown; no writer is open yet when an error gets here.
        SAFMsgBox(Err.Description, SAFMsgBoxStyle.Exclamation, "SAF SQL Manager")
    End Function

    ''' <summary>
    ''' With RS Nothing it returns the column names; otherwise it returns the row's values,
    ''' formatted by their runtime type, joined with ";".
    ''' </summary>
    Private Function GetLine(ByRef DG As DataGridView, Optional ByRef RS As DataRow = Nothing) As String
        ' -------------------------------------------------------------------
        '   Convert supplied data-grid row into text line
        '
        Const Q As String = """"
        Dim FieldValue As Object
        Dim Line As String = ""
        Dim i As Integer
        Dim col As DataGridViewColumn

        On Error GoTo E_GetLine

        For i = 0 To DG.ColumnCount - 1
            ' for every grid field
            col = DG.Columns(i)
            If RS Is Nothing Then
                ' here we have an title line
                FieldValue = col.Name
            Else
                FieldValue = RS.Item(col.Name)

                ' TypeName gives VB names, so an Int64 value is "Long" and an Int32 value is
                ' "Integer".
                Select Case TypeName(FieldValue)
                    Case Is = "Decimal"
                        FieldValue = VB6Helper.VB6Helper.Vb6Format(FieldValue, "0.####")
                    Case Is = "Currency"
                        FieldValue = VB6Helper.VB6Helper.Vb6Format(FieldValue, "Fixed")
                    Case Is = "Long", "Integer", "Byte"
                        FieldValue = VB6Helper.VB6Helper.Vb6Format(FieldValue, "0")
                    Case Is = "Date"
                        Dim d As Date = CDate(FieldValue)
                        ' Dates whose OLE Automation value is zero or negative, the default Date
                        ' among them, are written as empty fields.
                        If d.ToOADate <= 0 Then FieldValue = "" Else FieldValue = VB6Helper.VB6Helper.Vb6Format(FieldValue, "Short Date")
                    Case Is = "String"
                        ' Strings are trimmed and put in quotes, with inner quotes doubled: ab"c
                        ' is written as "ab""c".
                        FieldValue = Q & Replace(Trim(Convert.ToString(FieldValue)), Q, Q + Q) & Q
                    Case Is = "Null"
                        FieldValue = ""
                    Case Else
                        FieldValue = Convert.ToString(FieldValue)
                End Select
            End If
            ' The first field has no separator, so three columns give a;b;c.
            Line = Line & If(i = 0, "", ";") & Convert.ToString(FieldValue)
        Next
        GetLine = Line
        Exit Function
' An error returns an empty line, which SaveResult then leaves out because its trimmed text is
' empty.
E_GetLine:
    End Function

    ''' <summary>
    ''' Save, Find and the rest are left as they are; only the run-related buttons follow isRunning.
    ''' </summary>
    Private Sub Set_Buttons()
        ' The keys are the items' names as written: Mono's ToolStripItemCollection matches case.
        tlbTools.Items("Open").Enabled = Not isRunning
        tlbTools.Items("Run").Enabled = Not isRunning
        tlbTools.Items("Break").Enabled = isRunning
    End Sub

    ''' <summary>
    ''' With no arguments it empties all three status panels, which is how RunSQL resets them after
    ''' an error that left no reader.
    ''' </summary>
    Private Sub Status(Optional ByRef Msg As String = "", Optional ByRef Recs As Integer = 0, Optional ByRef Duration As Date = Nothing)
        '-------------------------------------------------------------------------
        '   Status panel update
        '-------------------------------------------------------------------------
        message.Text = Msg
        ' A count of zero leaves the records panel empty.
        records.Text = If(Recs = 0, "", "  Records:" & CStr(Recs))
        ' ToOADate gives 0 for the default Nothing as well as for the OLE base date.
        durations.Text = If(Duration.ToOADate() = 0, "", VB6Helper.VB6Helper.Vb6Format(Duration, "hh:mm:ss"))
    End Sub

    Private Sub Status_D(ByRef Duration As Date)
        '-------------------------------------------------------------------------
        '   Set the current duration
        '-------------------------------------------------------------------------
        durations.Text = VB6Helper.VB6Helper.Vb6Format(Duration, "hh:mm:ss")
    End Sub

    Private Sub Status_M(ByRef Msg As String)
        '-------------------------------------------------------------------------
        '   Set the message status panel
        '-------------------------------------------------------------------------
        message.Text = Msg
    End Sub

    ''' <summary>
    ''' RecordsAffected is -1 for a SELECT, so such a result leaves this panel empty until ReadData
    ''' writes the row count.
    ''' </summary>
    Private Sub Status_R(ByRef Recs As Integer)
        '-------------------------------------------------------------------------
        '   Set the number of imported rows into status
        '-------------------------------------------------------------------------
        records.Text = If(Recs <= 0, "", "  Records: " & CStr(Recs))
    End Sub

    ''' <summary>
    ''' The difference of the two OLE values is in days, so 90 seconds is about 0.00104; FromOADate
    ''' turns it back into a time that is shown as hh:mm:ss.
    ''' </summary>
    Private Sub tmrDuration_Tick(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles tmrDuration.Tick
        ' ------------------------------------------------------------------------------------------
        Status_D(Date.FromOADate(Now.ToOADate() - mStartTime.ToOADate()))
    End Sub

    ''' <summary>
    ''' Called only by RunSQL before its wait loop; it shows a zero duration, sets isRunning and
    ''' shows the busy cursor.
    ''' </summary>
    Private Sub StartTimer()
        '-------------------------------------------------------------------------------
        '   Start timer
        '-------------------------------------------------------------------------------
        mStartTime = Now
        tmrDuration.Enabled = True
        Status_D(Date.FromOADate(0))
        isRunning = True

        Me.Cursor = System.Windows.Forms.Cursors.AppStarting

    End Sub

    ''' <summary>
    ''' The duration panel keeps its last value so the total time of the finished run stays visible.
    ''' </summary>
    Private Sub StopTimer()
        '------------------------------------------------------------------------------
        tmrDuration.Enabled = False

        ' !! do not clear the message status here, it would clear the date import warning message from status line !!!
        isRunning = False
        Me.Cursor = System.Windows.Forms.Cursors.Default
    End Sub
    ''' <summary>
    ''' Runs under Resume Next, so a failing action is skipped and Set_Buttons at the end still
    ''' updates the buttons.
    ''' </summary>
    Private Sub tlbTools_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles tlbTools.ItemClicked
        ' -------------------------------------------------------------------------------------------------------
        On Error Resume Next

        Select Case e.ClickedItem.Name
            Case Is = "Open"
                LoadSQL()
            Case Is = "Save"
                If Me.ActiveControl.Name = "splitSQL" Then
                    Select Case splitSQL.ActiveControl.Name
                        Case Is = "dgResult"
                            SaveResult()
                        Case Else
                            ' The toolbar Save always asks for a file name, unlike Ctrl+S.
                            SaveSQLAs()
                    End Select
                Else
                    SaveSQLAs()
                End If
            Case Is = "Run"
                RunSQL()
            Case Is = "Break"
                If isRunning Then
                    ' Only on the asynchronous path is isRunning True, so Break has an effect only
                    ' there.
                    tSQLCMD.Cancel()
                    StopTimer()
                End If
            Case Is = "Find", "FindNext"
                ' The same searches as Ctrl+F and F3 in the focused pane.
                Dim searchKey As New KeyEventArgs(If(e.ClickedItem.Name = "Find", Keys.Control Or Keys.F, Keys.F3))
                If Me.ActiveControl.Name = "splitSQL" AndAlso splitSQL.ActiveControl.Name = "dgResult" Then
                    dgResult_KeyDown(dgResult, searchKey)
                Else
                    txQuery_KeyDown(txQuery, searchKey)
                End If
        End Select
        ' A toolbar click during an asynchronous run arrives through RunSQL's DoEvents loop, so
        ' this shows the state at the moment of the click.
        Set_Buttons()

    End Sub

    Private Sub dgResult_CellValueChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles dgResult.CellValueChanged

    End Sub

    Private Sub dgResult_DataError(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles dgResult.DataError
        ' Cancelling stops the grid from raising its default error dialog for values it cannot
        ' show.
        e.Cancel = True
    End Sub

    Private Sub dgResult_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles dgResult.Enter
        '------------------------------------------------------------------------
        If tGridSearchString <> "" Then
            Status_M("Searching for:'" & tGridSearchString & "'")
        Else
            Status_M("")
        End If
    End Sub

    ''' <summary>
    ''' Runs under Resume Next, so F3 on an empty grid, which has no current cell, does nothing.
    ''' </summary>
    Private Sub dgResult_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles dgResult.KeyDown
        ' -------------------------------------------------------------------------------------------
        ' Handle search feature in grid
        ' ------------------------------------------------------------------------------------------
        On Error Resume Next
        If e.Control Then
            Select Case e.KeyCode
                Case Is = Keys.Tab
                    e.Handled = True
                    txQuery.Focus()
                Case Is = Keys.F
                    SearchWithDialog(True)
            End Select
        Else
            Select Case e.KeyCode
                Case Is = Keys.F3
                    If tGridSearchString = "" Then
                        SearchWithDialog(True)
                    Else
                        ' F3 goes on from the row below the current cell; with the cell on row 4
                        ' the search starts at row 5.
                        SearchInGrid(tGridSearchString, dgResult.CurrentCell.RowIndex + 1)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Stores the entered text as the pane's search string and searches from the top: row 0 in the
    ''' grid or position 1 in the query. An empty answer empties the stored string, so the next F3
    ''' asks again.
    ''' </summary>
    Private Function SearchWithDialog(ByVal pSearchInGrid As Boolean) As Boolean
        ' ------------------------------------------------------------------------------------
        On Error Resume Next
        Dim tSearchString As String = InputBox("Find for...", "Search")

        If pSearchInGrid Then
            tGridSearchString = tSearchString
        Else
            tQuerySearchString = tSearchString
        End If
        Status_M("Search for :'" & tSearchString & "'")
        If pSearchInGrid Then
            SearchWithDialog = SearchInGrid(tGridSearchString, 0)
        Else
            SearchWithDialog = SearchInText(tQuerySearchString, 1)
        End If
    End Function

    Private Function SearchInText(ByVal pSearch As String, Optional ByVal pFromPos As Integer = 1) As Boolean
        ' ------------------------------------------------------------------------------
        On Error Resume Next
        ' InStr is 1-based and compares text without regard to case; a match at 5 gives
        ' SelectionStart 4.
        Dim i As Integer = InStr(pFromPos, txQuery.Text, pSearch, CompareMethod.Text)
        If i > 0 Then
            txQuery.SelectionStart = i - 1
            txQuery.SelectionLength = Len(pSearch)
            txQuery.ScrollToCaret()
        Else
            SAFMsgBox("No more matching results", SAFMsgBoxStyle.Exclamation, "")
        End If
    End Function

    ''' <summary>
    ''' Searches only the current cell's column, from pFromRow down without wrapping around, and
    ''' moves the current cell to the first match. Like with Option Compare Text ignores case, and
    ''' ?, # and [ in the search text act as Like wildcards, so "ab?" matches "abc".
    ''' </summary>
    Private Function SearchInGrid(ByVal pSearch As String, Optional pFromRow As Integer = 0) As Boolean
        '-------------------------------------------------------------------------------------------------
        Dim found As Boolean = False
        Dim i As Integer
        On Error Resume Next

        ' A start row past the last row goes straight to the "no more records" message.
        If pSearch <> "" AndAlso pFromRow < dgResult.RowCount Then
            Dim row As DataGridViewRow

            For i = pFromRow To dgResult.RowCount - 1
                row = dgResult.Rows(i)
                If Convert.ToString(row.Cells(dgResult.CurrentCell.ColumnIndex).Value) Like "*" & pSearch & "*" Then
                    dgResult.CurrentCell = row.Cells(dgResult.CurrentCell.ColumnIndex)
                    found = True
                    Exit For
                End If
            Next
        End If
        If found = False Then
            SAFMsgBox("No more records found", SAFMsgBoxStyle.Exclamation, "")
        End If
        SearchInGrid = found
    End Function

    Private Sub Save_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Save.Click

    End Sub

    ''' <summary>
    ''' Shows the query box's own search text, since each pane keeps a separate search string.
    ''' </summary>
    Private Sub txQuery_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles txQuery.Enter
        ' ------------------------------------------------------------------------------------------
        If tQuerySearchString <> "" Then
            Status_M("Searching for:'" & tQuerySearchString & "'")
        Else
            Status_M("")
        End If
    End Sub

    Private Sub txQuery_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txQuery.KeyDown
        ' --------------------------------------------------------------------------------
        If e.Control Then
            Select Case e.KeyCode
                Case Is = Keys.A
                    ' Ctrl+A is handled here so that it selects the whole query.
                    txQuery.SelectAll()
                Case Is = Keys.F
                    SearchWithDialog(False)
            End Select
        Else
            Select Case e.KeyCode
                Case Is = Keys.F3
                    ' find next
                    If tQuerySearchString = "" Then
                        SearchWithDialog(False)
                    Else
                        ' The search goes on from the 1-based position just after the selection.
                        ' For example, a 3-character match at SelectionStart 4 gives 8.
                        SearchInText(tQuerySearchString, txQuery.SelectionStart + txQuery.SelectionLength + 1)
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Writes the placement string that frmSQLManager_Load reads back under the same key; it is
    ''' skipped when the window handle was never created, and any error is ignored so closing goes
    ''' on.
    ''' </summary>
    Private Sub frmSQLManager_FormClosing(sender As System.Object, e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' ------------------------------------------------------------------------------
        ' Form closing - save position
        '
        Dim dialogSettings As String
        Try
            If IsHandleCreated Then
                Dim sett_name = "Dialog." & Me.Name
                dialogSettings = SAFCompNET.WindowPlacement.GetPlacement(Me.Handle)
                SSMGlobal.Settings.SettingsValue(sett_name) = dialogSettings
            End If
        Catch
        End Try
    End Sub
End Class
