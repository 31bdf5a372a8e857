' VB6 compatibility helpers: twips conversion and VB6's Format.

Namespace Global.Mellaria.SAF.VB6Helper

    Public Class VB6Helper

        ' VB6 screen units: 1440 twips an inch at 96 pixels an inch.
        Private Const TwipsPerPixel As Integer = 15

        Public Shared Function VB6PixelsToTwipsX(ByVal Pixels As Integer) As Integer
            Return Pixels * TwipsPerPixel
        End Function

        Public Shared Function VB6PixelsToTwipsY(ByVal Pixels As Integer) As Integer
            Return Pixels * TwipsPerPixel
        End Function

        Public Shared Function VB6TwipsToPixelsX(ByVal Twips As Integer) As Integer
            Return Twips \ TwipsPerPixel
        End Function

        Public Shared Function VB6TwipsToPixelsY(ByVal Twips As Integer) As Integer
            Return Twips \ TwipsPerPixel
        End Function

        ''' <summary>
        ''' Format with VB6's meaning. VB6 reads h and hh as a 24-hour clock unless the format has
        ''' an AM/PM marker, where .NET's h is always the 12-hour clock.
        ''' </summary>
        Public Shared Function Vb6Format(ByVal Value As Object, ByVal Format As String) As String
            If Format.IndexOf("AM/PM", StringComparison.OrdinalIgnoreCase) < 0 AndAlso Format.IndexOf("A/P", StringComparison.OrdinalIgnoreCase) < 0 Then
                Format = Format.Replace("h", "H")
            End If
            Return Strings.Format(Value, Format)
        End Function

    End Class

End Namespace
