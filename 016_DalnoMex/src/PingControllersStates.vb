''' <summary>
''' IDLE 0 through DONE 6, in declaration order.
''' </summary>
Public Enum PingControllersStates As Integer
    IDLE
    START
    SET_NEXT_CONTROLER_PING_TARGET
    PING_CONTROLLER
    PING_CONTROLLER_OK
    PING_CONTROLLER_FAILED
    DONE
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    CONTROLLER_FOUND = 7
    CONTROLLER_NOT_FOUND = 8
    NOT_IN_USE = 9
    PING_CONTROLLERS_DONE = DONE
    PING_CONTROLLERS_FOUND = 10
    PING_CONTROLLERS_IDLE = IDLE
    PING_CONTROLLERS_IN_PROCESS = 11
    PING_CONTROLLERS_NOT_FOUND = 12
    PING_CONTROLLERS_SEARCH = 13
    SET_NEXT_CONTROLLER_ID = 14
    WORK_DONE = 15
End Enum
