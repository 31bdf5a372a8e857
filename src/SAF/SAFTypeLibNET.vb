' SAF type library: the maker's shared enums and interfaces, as far as this program uses them.

Namespace Global.Mellaria.SAF.SAFTypeLibNET

    ''' <summary>
    ''' Interface language; the value is the column of UIStrings.strArray that SStr reads.
    ''' </summary>
    Public Enum SAFLanguageEnum
        LANGUAGE_Eng_SAF32 = 0
        LANGUAGE_Est_SAF32 = 1
        LANGUAGE_Rus_SAF32 = 2
        SAFEstonian = LANGUAGE_Est_SAF32
    End Enum

    ''' <summary>
    ''' MsgBox style bits as frmMsgBox.ShowBox decodes them: the low 3 bits the buttons, &amp;HF0
    ''' the icon, &amp;H300 the default button.
    ''' </summary>
    Public Enum SAFMsgBoxStyle
        SMboxOkOnly = 0
        vbOKOnly = 0
        Exclamation = 48
        vbExclamation = 48
    End Enum

    ''' <summary>
    ''' The pressed button's Tag, as frmMsgBox sets it.
    ''' </summary>
    Public Enum SAFMsgBoxResult
        vbSAFMsgBoxResultYes = 6
    End Enum

    Public Enum DBTypeEnum
        SAFDBTypeMDB
        SAFDBTypeMSSQL
        SAFDBTypePostgres
    End Enum

    Public Interface ISAFServer
    End Interface

End Namespace
