' Keeps a table of UI strings with one row per safStrings id and one column per SAFLanguageEnum
' value. LoadSAFStrings fills the table through Map_Str, which stores English text and copies it
' into the Estonian and Russian columns when no translation is given. SStr then picks the column
' for the global SAFLang, falls back to English, and substitutes %1, %2 and later placeholders
' with its arguments. LoadSAFStrings has to run before SStr, or every lookup finds an empty cell
' and returns an empty string.
Option Compare Text

Imports Mellaria.SAF.SAFTypeLibNET

#Region "Not Related to SAF abstraction"

Friend Module UIStrings

    ''' <summary>
    ''' Members take implicit values from zero and double as strArray row indexes. str_First and
    ''' str_Last are sentinels that SStr rejects, so real ids belong strictly between them.
    ''' </summary>
    Public Enum safStrings
        str_First
        str_cmdOK
        str_cmdCancel
        str_cmdAdd
        str_cmdDel
        str_cmdNext
        str_cmdBack
        str_cmdImport
        str_cmdExport

        strmboxAbort
        strmboxCancel
        strmboxHelp
        strmboxIgnore
        strmboxNo
        strmboxOK
        strmboxRetry
        strmboxYes
        strmboxReport
        strmboxDontDisplay

        str_Logon
        str_User
        str_Password
        str_LogonProcess

        str_LicDocsFull
        str_LicDocsNearlyFull

        str_ErrOldDatabaseStructure
        str_ErrOldSAFClient
        str_ErrTooManyUsers
        str_ErrDuplicateUsers
        str_ErrInvalidSystemDB
        str_ErrInvalidUserOrPassword
        str_ErrAccessForbiddenByLicense
        str_ErrUseSAFAdmin

        sdb_caption
        sdb_server
        sdb_user
        sdb_password
        sdb_showlist
        str_ErrSQLConnectionFailure

        str_Last
    End Enum

    ''' <summary>
    ''' The first bound is str_Last, the highest enum member, so it grows with each new id. The
    ''' second bound must cover every SAFLanguageEnum value used as a column.
    ''' </summary>
    Private strArray(safStrings.str_Last, 5) As String

    ''' <summary>
    ''' Each call to this sub is passed only English and Estonian text, so the Russian column always
    ''' receives the English text. Running the sub again rewrites the same values.
    ''' </summary>
    Public Sub LoadSAFStrings()

        Dim sID As safStrings

        sID = safStrings.str_cmdOK
        Map_Str(sID, "&OK", "&OK")
        sID = safStrings.str_cmdCancel
        Map_Str(sID, "&Cancel", "Ka&tkesta")
        sID = safStrings.str_cmdAdd
        Map_Str(sID, "&Add >>", "&Lisa >>")
        sID = safStrings.str_cmdDel
        Map_Str(sID, "<< &Remove", "<< Ee&malda")
        sID = safStrings.str_cmdNext
        Map_Str(sID, "&Next>", "&Next>")
        sID = safStrings.str_cmdBack
        Map_Str(sID, "<&Back", "<&Back")
        sID = safStrings.str_cmdImport
        Map_Str(sID, "&Import", "&Import")
        sID = safStrings.str_cmdExport
        Map_Str(sID, "E&xport", "E&xport")

        sID = safStrings.str_Logon
        Map_Str(sID, "SQL Manager - Logon", "SQL Manager - Logon")
        sID = safStrings.str_User
        Map_Str(sID, "&User", "&Kasutaja")
        sID = safStrings.str_Password
        Map_Str(sID, "&Password", "&Parool")
        sID = safStrings.str_LogonProcess
        Map_Str(sID, "SQL Manager - Logon ...", "SQL Manager - Logon ...")

        sID = safStrings.str_LicDocsFull
        Map_Str(sID, "Licenced document count has been exceeded", "Litsentsiga lubatud dokumentide arv on ületatud")
        sID = safStrings.str_LicDocsNearlyFull
        Map_Str(sID, "Document count is close to licence value", "Dokumentide arv läheneb litsentsiga lubatule")

        sID = safStrings.strmboxOK
        Map_Str(sID, "&OK", "&OK")
        sID = safStrings.strmboxAbort
        Map_Str(sID, "&Abort", "K&atkesta")
        sID = safStrings.strmboxCancel
        Map_Str(sID, "&Cancel", "Ka&tkesta")
        sID = safStrings.strmboxIgnore
        Map_Str(sID, "&Ignore", "&Ignoreeri")
        sID = safStrings.strmboxHelp
        Map_Str(sID, "&Help", "A&bi")
        sID = safStrings.strmboxNo
        Map_Str(sID, "&No", "&Ei")
        sID = safStrings.strmboxRetry
        Map_Str(sID, "&Retry", "P&roovi veel")
        sID = safStrings.strmboxYes
        Map_Str(sID, "&Yes", "&Jah")
        sID = safStrings.strmboxReport
        Map_Str(sID, "Re&port...", "Re&port...")
        sID = safStrings.strmboxDontDisplay
        Map_Str(sID, "&Don't display this dialog", "Ära seda dialoogi enam &näita")

        sID = safStrings.str_ErrOldDatabaseStructure
        Map_Str(sID, "Database structure is out of date", "Andmebaasi struktuur vajab uuendamist")
        sID = safStrings.str_ErrOldSAFClient
        Map_Str(sID, "SAF client software is out of date", "Programm vajab uuendamist")

        sID = safStrings.str_ErrTooManyUsers
        Map_Str(sID, "Too many concurrent users", "Kasutajate arv ületab litsentsiga määratut")
        sID = safStrings.str_ErrDuplicateUsers
        Map_Str(sID, "Duplicate users", "Kasutajanimi on juba kasutusel")
        sID = safStrings.str_ErrInvalidSystemDB
        Map_Str(sID, "Invalid system database", "Vigane süsteemi andmebaas")
        sID = safStrings.str_ErrInvalidUserOrPassword
        Map_Str(sID, "Invalid user or password", "Vale kasutaja nimi või salasõna")
        sID = safStrings.str_ErrAccessForbiddenByLicense
        Map_Str(sID, "Access denied by licence", "Andmebaasi kasutamine on litsentsiga keelatud")
        sID = safStrings.str_ErrUseSAFAdmin
        Map_Str(sID, "Use SAF Administrator to create new database", "Uue andmebaasi tekitamiseks käivitage 'SAF Administraator'")


        sID = safStrings.sdb_caption
        Map_Str(sID, "SQL database browser", "SQL andmebaaside valik")
        sID = safStrings.sdb_server
        Map_Str(sID, "&SQL server", "&SQL server")
        sID = safStrings.sdb_user
        Map_Str(sID, "&User", "&Kasutaja")
        sID = safStrings.sdb_password
        Map_Str(sID, "&Password", "&Parool")
        sID = safStrings.sdb_showlist
        Map_Str(sID, "Sho&w", "&Näita")
        sID = safStrings.str_ErrSQLConnectionFailure
        Map_Str(sID, "SQL connection failed", "Viga SQLi ühendusega")

    End Sub

    ' Special purpose workers
    Private Sub Map_Str(ByRef sID As safStrings, ByRef s_Eng As String, ByRef s_Est As String, Optional ByRef s_Rus As String = "")
        ' An empty translation falls back to English. For example, Map_Str(id, "&OK", "&OK")
        ' leaves s_Rus at its default "", so the Russian cell also becomes "&OK".
        strArray(sID, SAFLanguageEnum.LANGUAGE_Eng_SAF32) = s_Eng
        strArray(sID, SAFLanguageEnum.LANGUAGE_Est_SAF32) = If(Len(s_Est) > 0, s_Est, s_Eng)
        strArray(sID, SAFLanguageEnum.LANGUAGE_Rus_SAF32) = If(Len(s_Rus) > 0, s_Rus, s_Eng)
    End Sub

    ' Main Entries
    ' ------------
    Public Function SStr(ByVal sID As safStrings, ByVal ParamArray aTokens() As Object) As String
        ' The sentinel ids, and any id outside them, yield "". A SAFLang outside the English to
        ' Russian range, or an empty cell, falls back to the English column. For example, with
        ' Russian selected, str_cmdCancel returns "&Cancel".
        Dim sString As String
        sString = ""
        ' Any runtime error jumps to L0, which ends the function without assigning SStr, so the
        ' caller gets Nothing instead of partly substituted text.
        On Error GoTo L0
1:      If sID > safStrings.str_First And sID < safStrings.str_Last Then
2:          If SAFLang >= SAFLanguageEnum.LANGUAGE_Eng_SAF32 And SAFLang <= SAFLanguageEnum.LANGUAGE_Rus_SAF32 Then
3:              sString = strArray(sID, SAFLang)
4:          End If
5:          If Len(sString) = 0 Then
6:              sString = strArray(sID, SAFLanguageEnum.LANGUAGE_Eng_SAF32)
7:          End If
8:          If Not IsNothing(aTokens) Then

                ' Token i fills "%" followed by i+1, matched without regard to case. The loop runs
                ' from the last token down so that, with eleven tokens, "%10" is replaced before
                ' "%1" could eat its first two characters. A call with no extra arguments gives a
                ' zero-length array, and the loop body does not run.
                Dim iToken As Integer
9:              For iToken = UBound(aTokens) To LBound(aTokens) Step -1
10:                 sString = Replace(sString, "%" & iToken + 1, CStr(aTokens(iToken)), , , CompareMethod.Text)
11:             Next iToken

12:         End If
13:     Else
14:         sString = ""
15:     End If
16:     SStr = sString
        Exit Function
L0:
    End Function

End Module

#End Region
