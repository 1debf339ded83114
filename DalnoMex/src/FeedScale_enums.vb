''' <summary>
''' Stored as a Byte with values 0 to 4, and EraseLine is last.
''' </summary>
Public Enum FeedType As Byte
    LangKey_FeedNoActive
    F
    M
    LangKey_Both_FM
    EraseLine
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Auto_Controller_Decision = 5
    FEED = 6
    Feed_Medication = 7
    MEDICATION = 8
    NoFeed = 9
End Enum

Public Enum FeedScale As Byte
    NO
    YES
End Enum
