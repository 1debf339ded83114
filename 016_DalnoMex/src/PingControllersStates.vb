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
End Enum
