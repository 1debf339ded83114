''' <summary>
''' OWNER is 0 and VISITOR is 6. PasswordLevel.USER1 (1) has the same value as
''' PasswordAuthentication.VISITOR.
''' </summary>
Public Enum PasswordLevel As Byte
    OWNER
    USER1
    USER2
    USER3
    USER4
    USER5
    VISITOR
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Hidden_mode = 7
    User = 9
End Enum
