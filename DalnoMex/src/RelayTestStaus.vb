''' <summary>
''' Relay test states coded 0 to 5, with IDLE first as the default.
''' </summary>
Public Enum RelayTestStaus As Integer
    IDLE
    FINISH
    READ_OK
    READ_FAILED
    READ_TABLE
    READ_ERROR
End Enum
