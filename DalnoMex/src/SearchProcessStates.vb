''' <summary>
''' IDLE 0 through WAIT_FOR_CONTROLLERS_TO_LOAD 4.
''' </summary>
Public Enum SearchProcessStates As Integer
    IDLE
    START
    PING_CONTROLLERS_PROCESS
    OFFLINE_SIMULATE_CONTROLLERS
    WAIT_FOR_CONTROLLERS_TO_LOAD
    ' The engine's (ValbeTix) names for these steps: prepared, it starts; the ping ended, it waits for the
    ' found controllers to load; ready, the search is idle again.
    ENDED = WAIT_FOR_CONTROLLERS_TO_LOAD
    Initializing = WAIT_FOR_CONTROLLERS_TO_LOAD
    Initiating = START
    NotActive = IDLE
    OfflinePing = OFFLINE_SIMULATE_CONTROLLERS
    Pinging = PING_CONTROLLERS_PROCESS
    PREPEARE = START
    READY = IDLE
End Enum
