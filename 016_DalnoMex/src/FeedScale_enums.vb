''' <summary>
''' Stored as a Byte with values 0 to 4, and EraseLine is last.
''' </summary>
Public Enum FeedType As Byte
    LangKey_FeedNoActive
    F
    M
    LangKey_Both_FM
    EraseLine
End Enum

Public Enum FeedScale As Byte
    NO
    YES
End Enum
