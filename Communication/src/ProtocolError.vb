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

    ' Names that the engine (ValbeTix) uses: an alias stands for the member it means (ERR_NACK is the
    ' "Nack Range(H75)" that cControl_PlatinumPro logs; ERR_NO_REPLY_RECEIVED is passed on as the
    ' state READ_ERROR_TIME_OUT, 119); no source numbers the rest, which take the values of the
    ' MainScreenTableReadProcessStates members they stand for, and the RNP acknowledgement (1) for
    ' ACK_OFF.
    NoError = NackNoError
    NO_ERROR = NackNoError
    NO_ERRORS = NackNoError
    NO_ERROR_ACK = NackNoError
    SUCCEEDED = NackNoError
    ERR_TIMEOUT = NackTimeout
    CMD_TIMEOUT = NackTimeout
    ERR_NO_REPLY_RECEIVED = NackTimeout
    ERR_NACK = NackRange
    CMD_NOT_ALLOWED = NackIllegalReq
    ACK_OFF = 1
    MainScreenTimeOutError = 140
    ERR_NO_COMM_AVAILABLE = 142
    SignatureChanged = 160
End Enum
