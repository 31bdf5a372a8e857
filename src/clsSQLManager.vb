' Gets a SQL Server connection through a SAFLogon form, either shown to the user or run silently,
' then hands it to a frmSQLManager form. Call Logon or set Connection before Show, since Show
' passes on whatever connection is held, which may still be Nothing.
Option Compare Text

Imports System.Data.SqlClient

Public Class clsSQLManager
Private mConnection As SqlConnection

Friend WriteOnly Property Connection() As SqlConnection
Set(ByVal Value As SqlConnection)
mConnection = Value
End Set
End Property

Public Function Logon(ByVal DataBase As String, ByVal UserID As String, ByVal PWD As String, Optional ByVal ShowDialog As Boolean = False) As Boolean
Dim frmLogon As New SAFLogon
Dim bRet As Boolean
If ShowDialog = True Then
' Skips the add when the list already holds the name, so no duplicate entry appears.
If frmLogon.DataSource.Items.Contains(DataBase) = False Then frmLogon.DataSource.Items.Add(DataBase)
frmLogon.DataSource.Text = DataBase
frmLogon.User.Text = UserID
frmLogon.Password.Text = PWD
frmLogon.ShowDialog()
mConnection = frmLogon.tCN
' A failed try leaves a connection that never opened, so the logon's own flag tells success.
bRet = frmLogon.isLogged
Else
bRet = frmLogon.Logon(DataBase, UserID, PWD, True)
mConnection = frmLogon.tCN
End If
frmLogon.Close()
Return bRet
End Function

Public Function Show(Optional ByVal fromMain As Boolean = False) As Boolean
Dim frmSQLM As New frmSQLManager
frmSQLM.Connection = mConnection
If fromMain = False Then
frmSQLM.Show()
Else
' Application.Run blocks until the form closes and makes it the main form; the other branch
' returns at once.
System.Windows.Forms.Application.Run(frmSQLM)
End If
Return True
End Function

End Class
