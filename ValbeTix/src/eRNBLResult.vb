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
    ' The results the controller managers report, as the host (RNBLEngine, VelvonoInterfaces's eRNBLResult) reads them: a
    ' table read (also of a menu the controller lacks), a main screen and a sent table are a success.
    ErrorInResult = API_ERROR
    FailedGettingStatus = API_ERROR
    MenuNotAvailable = API_SUCCESS
    GotMainScreen = API_SUCCESS
    UpdateMainScreen = API_SUCCESS
    TRANSMIT_DATA_SEND_SUCCESS = API_SUCCESS
    TRANSMIT_DATA_SEND_FAIL = API_ERROR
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
