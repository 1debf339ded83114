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
    ' Named by the engine after END_OF_LANGUAGE, so no language column moves: FRA for the
    ' requests it makes itself, Basque left out of its supported list, NotSet for no display
    ' language (a devices group then shows its key name).
    FRA
    Basque
    NotSet
End Enum
