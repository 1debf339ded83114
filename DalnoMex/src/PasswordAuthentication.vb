''' <summary>
''' Ordered opposite to PasswordLevel: here VISITOR is 1 and OWNER is 7. A direct cast between
''' the two gives the wrong level.
''' </summary>
Public Enum PasswordAuthentication As Byte
    UNKNOWN = 0
    VISITOR
    USER1
    USER2
    USER3
    USER4
    USER5
    OWNER
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    E_CUSTOMER = 8
End Enum
