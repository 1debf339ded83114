''' <summary>
''' IDLE 0 through WAIT_FOR_CONTROLLERS_TO_LOAD 4.
''' </summary>
Public Enum SearchProcessStates As Integer
    IDLE
    START
    PING_CONTROLLERS_PROCESS
    OFFLINE_SIMULATE_CONTROLLERS
    WAIT_FOR_CONTROLLERS_TO_LOAD
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    ENDED = 5
    Initializing = 6
    Initiating = 7
    NotActive = 8
    OfflinePing = 9
    Pinging = 10
    PREPEARE = 11
    READY = 12
End Enum
