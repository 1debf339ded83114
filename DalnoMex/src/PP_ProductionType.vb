''' <summary>
''' Two production kinds stored as bytes: broiler 0 and breeder 1.
''' </summary>
Public Enum PP_ProductionType As Byte
    PP_BROILER
    PP_BREEDER
End Enum
