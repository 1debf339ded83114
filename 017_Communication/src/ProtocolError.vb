Public Enum ProtocolError
    NackNoError = 0
    ''' <summary>
    ''' signals MSP to load FLASH with one page of data
    ''' </summary>
    NackShiftOut = 14
    NackUnknown = &H70
    NackAdd = &H74
    NackRange = &H75
    NackBOF = &H76
    NackTimeout = &H77
    NackID = &H78
    NackHardware = &H79
    NackReadOnly = &H7A
    NackPassword = &H7B
    NackVersion = &H7C
    NackBlock = &H7D
    NackHeader = &H7E
    NackBusy = &H7F
    ''' <summary>
    ''' Every member has an explicit value, so declaration order does not matter; NackIllegalReq is
    ''' &amp;H73 even though it follows NackBusy at &amp;H7F.
    ''' </summary>
    NackIllegalReq = &H73
    NackChecksum = &H80

    ''' <summary>
    ''' This is not a MODEM error code.  It is used to fool the high-level
    ''' function to return without 'normal reading routine' so a data block
    ''' is buffered in the MODEM.
    ''' </summary>
    SkipNormalRead = 255
End Enum
