' Holds the application's process-wide state and its entry point. Main shows a logon dialog and,
' only when that dialog reports a successful logon, passes its connection to a clsSQLManager and
' shows it. SAFMsgBox wraps frmMsgBox and keeps InMessageBox raised while a box is open. Other
' shared fields, such as SAFLang, are read elsewhere, for example by SStr in UIStrings.
Option Strict Off
Option Explicit On

Imports Mellaria.SAF.SAFTypeLibNET


Module SSMGlobal

    Public Settings As New Mellaria.SAF.SAFShared.SAFSettings

#Region "Globals NOT related to SAF abstraction"

    ' Enviroment related globals
    ' --------------------------
    Public inEXE As Boolean

    Public SAFLang As SAFLanguageEnum

    ' Locals
    ' ------
    Public SDGlobals As New Collection

#End Region

#Region "Globals releated to SAF abstraction"

    Public SAFUserName As String
    Public SAFUserPWD As String
    Public SAFServer As ISAFServer

#End Region

#Region "Local functions related to SAF abstraction"

    ''' <summary>
    ''' Nesting counter for SAFMsgBox. It is raised before the form is created and lowered after it
    ''' is disposed, so it stays above zero while any box is showing.
    ''' </summary>
    Public InMessageBox As Integer

#End Region

    Public g_Synchronous_Execute As Boolean

    <STAThread()>
    Sub Main()
        Dim vLogon As SAFLogon
        Application.EnableVisualStyles()
        vLogon = New SAFLogon
        vLogon.ShowDialog()
        ' The manager is built only for a successful logon; a cancelled or failed logon falls
        ' through to closing the form.
        If vLogon.isLogged Then
            Dim vSQLManager As clsSQLManager
            vSQLManager = New clsSQLManager
            vSQLManager.Connection = vLogon.tCN
            vSQLManager.Show(True)
        End If
        vLogon.Close()
        vLogon = Nothing
    End Sub

#Region "Miscellaneous"

    ' Real worker
    Public Function ErrorHandler(Optional ByRef Caller As String = "") As Boolean
        ' Reads the global Err object, so a message appears only when the caller's On Error
        ' handling left an error set; the caller name is appended after the description.
        If Err.Number <> 0 Then
            MsgBox(Err.Description + " ," + Caller)
        End If
    End Function

#End Region

#Region "MsgBox"

    Public Function SAFMsgBox(ByRef Prompt As String, Optional ByVal Buttons As SAFMsgBoxStyle = SAFMsgBoxStyle.SMboxOkOnly, Optional ByRef Title As String = "", Optional ByRef Helpfile As String = "", Optional ByVal Context As Integer = 0) As SAFMsgBoxResult
        Dim vFrmMsgBox As frmMsgBox
        InMessageBox = InMessageBox + 1
        vFrmMsgBox = New Mellaria.SAF.SAFSQLManager.frmMsgBox
        vFrmMsgBox.ShowBox(Prompt, Buttons, Title, Helpfile, Context, Nothing)
        vFrmMsgBox.ShowDialog()
        ' Clicked is read before Dispose, because the form's state is no longer usable after
        ' disposal.
        SAFMsgBox = vFrmMsgBox.Clicked
        vFrmMsgBox.Dispose()
        vFrmMsgBox = Nothing
        InMessageBox = InMessageBox - 1
    End Function

#End Region


End Module
