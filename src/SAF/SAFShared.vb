' SAF shared services: the user's settings store and an INI file reader.

Namespace Global.Mellaria.SAF.SAFShared

    ''' <summary>
    ''' Reads [Section] Key=Value files. Lines starting with ';' are comments; section and key
    ''' names ignore case.
    ''' </summary>
    Public Class clsIniFile

        Public FileName As String = ""

        Public Function Value(ByVal Section As String, ByVal Key As String, Optional ByVal [Default] As String = "") As String
            Dim keys As Dictionary(Of String, String) = Nothing
            Dim found As String = Nothing
            If Load(FileName).TryGetValue(Section, keys) AndAlso keys.TryGetValue(Key, found) Then Return found
            Return [Default]
        End Function

        Friend Shared Function Load(ByVal Path As String) As Dictionary(Of String, Dictionary(Of String, String))
            Dim sections As New Dictionary(Of String, Dictionary(Of String, String))(StringComparer.OrdinalIgnoreCase)
            Dim current As Dictionary(Of String, String) = Nothing
            If Not IO.File.Exists(Path) Then Return sections
            For Each rawLine As String In IO.File.ReadAllLines(Path)
                Dim line As String = rawLine.Trim()
                If line.StartsWith("[") AndAlso line.EndsWith("]") Then
                    Dim name As String = line.Substring(1, line.Length - 2).Trim()
                    If Not sections.TryGetValue(name, current) Then
                        current = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                        sections.Add(name, current)
                    End If
                ElseIf current IsNot Nothing AndAlso line.Contains("=") AndAlso Not line.StartsWith(";") Then
                    Dim pos As Integer = line.IndexOf("="c)
                    current(line.Substring(0, pos).Trim()) = line.Substring(pos + 1).Trim()
                End If
            Next
            Return sections
        End Function

    End Class

    ''' <summary>
    ''' Settings of one settings user (User names the section), kept between runs in SAF.ini in
    ''' the user's application data folder. Every write is saved at once.
    ''' </summary>
    Public Class SAFSettings

        Public User As String = "Default"

        Private ReadOnly Property FilePath() As String
            Get
                Return IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Mellaria", "SAF.ini")
            End Get
        End Property

        ''' <summary>
        ''' Reads the stored text, or Default when the key is not stored.
        ''' </summary>
        Public Property SettingsValue(ByVal Key As String, Optional ByVal [Default] As Object = Nothing) As Object
            Get
                Dim ini As New clsIniFile
                ini.FileName = FilePath
                Return If(ini.Value(User, Key, Nothing), [Default])
            End Get
            Set(ByVal value As Object)
                Dim sections As Dictionary(Of String, Dictionary(Of String, String)) = clsIniFile.Load(FilePath)
                If Not sections.ContainsKey(User) Then sections.Add(User, New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase))
                sections(User)(Key) = Convert.ToString(value)
                Dim text As New Text.StringBuilder
                For Each section As KeyValuePair(Of String, Dictionary(Of String, String)) In sections
                    text.AppendLine("[" & section.Key & "]")
                    For Each entry As KeyValuePair(Of String, String) In section.Value
                        text.AppendLine(entry.Key & "=" & entry.Value)
                    Next
                Next
                IO.Directory.CreateDirectory(IO.Path.GetDirectoryName(FilePath))
                IO.File.WriteAllText(FilePath, text.ToString())
            End Set
        End Property

    End Class

End Namespace
