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
    ' The engine's (ValbeTix) names for these steps: the next house is set (again after each answer),
    ' pinged, found or not found, until done; idle (not in use) ends the ping loop.
    CONTROLLER_FOUND = PING_CONTROLLER_OK
    CONTROLLER_NOT_FOUND = PING_CONTROLLER_FAILED
    NOT_IN_USE = IDLE
    PING_CONTROLLERS_DONE = DONE
    PING_CONTROLLERS_FOUND = PING_CONTROLLER_OK
    PING_CONTROLLERS_IDLE = IDLE
    PING_CONTROLLERS_IN_PROCESS = SET_NEXT_CONTROLER_PING_TARGET
    PING_CONTROLLERS_NOT_FOUND = PING_CONTROLLER_FAILED
    PING_CONTROLLERS_SEARCH = PING_CONTROLLER
    SET_NEXT_CONTROLLER_ID = SET_NEXT_CONTROLER_PING_TARGET
    WORK_DONE = DONE
End Enum
