''' <summary>
''' Enums for scanning controllers and testing communication. They cover the message attached to a
''' scan update (NONE at 0 through TIMEOUT at 11), its result (PASSED at 0 through LOADING at 4),
''' and the step it belongs to, from PING through LOAD_CONTROLLER_DATA. The last enum gives the
''' outcome of a com test.
''' </summary>
Public Enum eScanUpdateMessage
    NONE = 0
    UNABLE_TO_READ_CONTROLLER_VERSION = 1
    CONTROLLER_VERSION_IS_NOT_SUPPORTED = 2
    LOADING_PASSWORD_FAILED = 3
    LOADING_CONTROLLERS_CONFIG_FAILED_ON_SUCCEDED = 4
    LOADING_CONTROLLERS_CONFIG_FAILED_ON_DONE = 5
    CONTROLLER_OF_TYPE_IS_NOT_SUPPORTED = 6
    LOADING = 7
    LOADING_CONTROLLER_DATA_FAILED = 8
    GET_VERSION_HAS_FAILED_TRYING_AGAIN = 9
    CONTROLLER_NOT_FOUND = 10
    TIMEOUT = 11
End Enum

Public Enum eScanUpdateResult
    PASSED = 0
    FAILED = 1
    IN_PROGRESS = 2
    NOT_SUPPORTED = 3
    LOADING = 4
End Enum

Public Enum eScanUpdateType
    PING = 0
    ANALYZE = 1
    LOAD_CONTROLLER_CONFIG = 2
    LOAD_CONTROLLER_DATA = 3
End Enum

Public Enum eComTestResult
    OK = 0
    COM_ERROR = 1
    PING_ERROR = 2
End Enum
