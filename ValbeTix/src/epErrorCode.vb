''' <summary>
''' System error codes. ErrNONE is 0 and every other member is negative. Most lie between -999977
''' and -1000000, grouped under start and end markers for protocol, com and data.
''' LoadProgressMessage at -1 reports connection progress rather than an error.
''' </summary>
Public Enum eSystemError
    '
    'Protocol Errors
    '
    ErrExecutingRequest = -999977
    ErrControllerLoadFailed = -999980
    ErrControllerNotFound = -999981
    ErrFaildToCreateCommunicationLayer = -999982

    '
    'Command
    '
    ErrEstablisConnection = -999983
    '
    'Protocol
    '
    ErrProtocolStart = -999984
    ErrProtocolTimeout = -999985
    ErrProtocolRange = -999986
    ErrProtocolVersion = -999987
    ErrProtocolGeneral = -999988
    ErrProtocolEnd = -999989
    '
    'Com
    '
    ErrComStart = -999990
    ErrCommGeneral = -999991
    ErrCommPortNotDefined = -999979
    ErrCommPortNotFound = -999992
    ErrCommPortClose = -999993
    ErrCommBaudrate = -999994
    ErrComEnd = -999995

    ''' <summary>
    ''' Unlike its neighbours near -1000000, this code is -22.
    ''' </summary>
    ErrTablesMetadataFileNotFound = -22
    '
    'Data
    '
    ErrDataStart = -999996
    ErrDataBlockFailed = -999997
    ErrDataGeneral = -999998
    ErrProgram = -999999
    ErrDataEnd = -1000000

    '
    'Indicates there is no error
    '
    ErrNONE = 0
    '
    'Notifies about a progress of connection
    '
    LoadProgressMessage = -1

End Enum

''' <summary>
''' Cell validation results: EC_NoError is 0, and the others run from EC_Start at -10000 up to
''' EC_Program at -9995.
''' </summary>
Public Enum eCheckValidErrorCodes
    EC_Start = -10000
    EC_EmptyCell = -9999
    EC_NotNumeric = -9998
    EC_NotInRange = -9997
    EC_Negative = -9996
    EC_Program = -9995
    EC_NoError = 0
End Enum
