' SAF component library: the form and button bases, the combo item and window placement.

Namespace Global.Mellaria.SAF.SAFCompNET

    Public Class SAFFormBase
        Inherits System.Windows.Forms.Form

        ''' <summary>
        ''' Background colour of SAF forms as an OLE colour; 0 leaves each form's own.
        ''' </summary>
        Public Shared BackgroundColor As Integer
    End Class

    Public Class SAFIForm
        Inherits SAFFormBase

        Public Property HelpContextID As Integer
    End Class

    Public Class SAFIButton
        Inherits System.Windows.Forms.Button
    End Class

    Public Class ComboBoxItem
        Public ReadOnly Text As String
        Public ReadOnly Value As Object

        Public Sub New(ByVal Text As String, ByVal Value As Object)
            Me.Text = Text
            Me.Value = Value
        End Sub

        Public Overrides Function ToString() As String
            Return Text
        End Function
    End Class

    ''' <summary>
    ''' A window's normal bounds and state as "state;left;top;width;height".
    ''' </summary>
    Public Class WindowPlacement

        Public Shared Function GetPlacement(ByVal hWnd As IntPtr) As String
            Dim frm As Form = CType(Control.FromHandle(hWnd), Form)
            Dim bounds As Rectangle = If(frm.WindowState = FormWindowState.Normal, frm.Bounds, frm.RestoreBounds)
            Return String.Join(";", CInt(frm.WindowState), bounds.Left, bounds.Top, bounds.Width, bounds.Height)
        End Function

        ''' <summary>
        ''' Puts back what GetPlacement returned; an empty string leaves the window as it is.
        ''' </summary>
        Public Shared Sub SetPlacement(ByVal hWnd As IntPtr, ByVal s As String)
            If s = "" Then Return
            Dim parts() As String = s.Split(";"c)
            Dim frm As Form = CType(Control.FromHandle(hWnd), Form)
            frm.WindowState = FormWindowState.Normal
            frm.SetBounds(CInt(parts(1)), CInt(parts(2)), CInt(parts(3)), CInt(parts(4)))
            frm.WindowState = CType(CInt(parts(0)), FormWindowState)
        End Sub

    End Class

End Namespace
