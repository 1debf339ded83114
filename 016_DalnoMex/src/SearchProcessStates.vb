''' <summary>
''' IDLE 0 through WAIT_FOR_CONTROLLERS_TO_LOAD 4.
''' </summary>
Public Enum SearchProcessStates As Integer
    IDLE
    START
    PING_CONTROLLERS_PROCESS
    OFFLINE_SIMULATE_CONTROLLERS
    WAIT_FOR_CONTROLLERS_TO_LOAD
End Enum
