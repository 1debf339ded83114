''' <summary>
''' Password levels numbered implicitly, from OWNER at 0 through VISITOR at 6.
''' </summary>
Public Enum ePasswordLevel
    OWNER
    USER1
    USER2
    USER3
    USER4
    USER5
    VISITOR
End Enum
