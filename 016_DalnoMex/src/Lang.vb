''' <summary>
''' Add new languages before END_OF_LANGUAGE, which stays one past the last (11 now).
''' </summary>
Public Enum Lang As Integer
    KEY
    ENGLISH
    SPANISH
    POLISH
    CHINESE
    HEBREW
    RUSSIAN
    PORTUGUESE
    JAPANESE
    KOREAN
    ROMANIAN
    END_OF_LANGUAGE
End Enum
