' SAF parameter bag and its accessor, as frmMsgBox reads and writes them.

Namespace Global.Mellaria.SAF.SAFParamsTypeLib

    Public Interface ISAFParams
        Function Exists(ByVal Key As String) As Boolean
        Default Property Item(ByVal Key As String) As Object
    End Interface

End Namespace

Namespace Global.Mellaria.SAF.ServFunctions

    Public Class SAFServFunctions

        ''' <summary>
        ''' The value under Key, or with SubKey the value under SubKey of the params stored under
        ''' Key. A missing key reads as Nothing.
        ''' </summary>
        Public Shared Property ParamsValue(ByVal Params As SAFParamsTypeLib.ISAFParams, ByVal Key As String, Optional ByVal SubKey As String = "") As Object
            Get
                If Not Params.Exists(Key) Then Return Nothing
                If SubKey = "" Then Return Params(Key)
                Dim inner As SAFParamsTypeLib.ISAFParams = TryCast(Params(Key), SAFParamsTypeLib.ISAFParams)
                If inner Is Nothing OrElse Not inner.Exists(SubKey) Then Return Nothing
                Return inner(SubKey)
            End Get
            Set(ByVal value As Object)
                If SubKey = "" Then
                    Params(Key) = value
                Else
                    CType(Params(Key), SAFParamsTypeLib.ISAFParams)(SubKey) = value
                End If
            End Set
        End Property

    End Class

End Namespace
