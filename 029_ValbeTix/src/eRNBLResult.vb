''' <summary>
''' Values are spaced apart and 0 is API_NULL_RESULT, so an unset result never reads as success.
''' </summary>
Public Enum eRNBLResult
    API_NULL_RESULT = 0
    API_ACCESS_DENIED = 5
    API_ERROR = 10
    API_SUCCESS = 20
    API_CANCEL = 25
    AccessDenied = API_ACCESS_DENIED
    Failed = API_ERROR
    OK_Res = API_SUCCESS
    ErrorInResult = 30
    FailedGettingStatus = 31
    MenuNotAvailable = 32
    GotMainScreen = 33
    UpdateMainScreen = 34
    TRANSMIT_DATA_SEND_SUCCESS = 35
    TRANSMIT_DATA_SEND_FAIL = 36
End Enum

Public Enum eRequestTypes As Byte
    RT_NONE = 0
    RT_GET = 1
    RT_UPDATE = 2
End Enum

Public Enum eNotificationType
    NT_Message = 0
    NT_Error = 1
    NT_Warning = 2
    ColdStart = 3
    DisconnectionComplete = 4
    KeepAliveSignal = 5
End Enum

Public Enum eEventConfirmation
    SwitchesChangesConfirmation = 0
End Enum
