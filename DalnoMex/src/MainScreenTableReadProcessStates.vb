Public Enum MainScreenTableReadProcessStates As Integer
    IDLE
    SET_NEXT_CONTROLLER_TO_READ
    PREPARE_READ
    READ_MAIN_SCREEN
    READ_NEXT_BLOCK
    READ_OK
    RELOAD_CONTROLLER_DATA
    AUTO_COLLECT_CHECK
    COLLECT_MAIN_SCREEN
    RECONNECT_OK
    RECONNECT_FAILED
    READING
    READ_ERROR
    PARSING_MAIN_SCREEN_DATA_ERROR
    DONE
    CONTINUE_PROCESS
    STOP_READ
    UNKNOWN_ERROR
    SWITCH_CHANGE
    ''' <summary>
    ''' Set to 119, well apart from the implicit run that ends with SWITCH_CHANGE at 18.
    ''' </summary>
    READ_ERROR_TIME_OUT = 119
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    AcceptNewDataFromController = READ_OK
    ACK_ALARM = 121
    ALARM_MESSAGE = 122
    ' A changed signature reloads the controller's data.
    BL_RETURN = RELOAD_CONTROLLER_DATA
    CHECK_IN_SYNC_ACTIONS = 124
    DATA_FILL_FAULT = READ_ERROR
    ' What a controller's main-screen read returns is the state the read loop handles next.
    DATA_READ_SUCCESS = READ_OK
    DisplayAllData = READ_OK
    DisplayFailed = READ_ERROR
    DisplayOldData = READ_MAIN_SCREEN_TABLE_DONE
    DONE_SUCCESSFULLY = 130
    eIdle = IDLE
    ERR_TIMEOUT = READ_ERROR_TIME_OUT
    ERROR_IN_PREPARING_MAIN_SCREEN_DATA = READ_ERROR
    ERROR_IN_READ_MAIN_TABLE = READ_ERROR
    FAIL_READ = READ_ERROR
    FAIL_TRANSLATE = READ_ERROR
    FAST_DATA_READ_SUCCESS = 136
    FORCE_MAIN_SCREEN_DISPLAY = 137
    MainScreenTableReadProcess_BackgroundCommandsValidation = READ_OK
    MainScreenTableReadProcess_Error = READ_ERROR
    MainScreenTimeOutError = READ_ERROR_TIME_OUT
    NetworkError = READ_ERROR_TIME_OUT
    NO_COMMUNICATION_AVAILABLE = READ_ERROR_TIME_OUT
    NO_TABLE_READ_NEEDED = READ_MAIN_SCREEN_TABLE_DONE
    NobodyHome = READ_ERROR_HOUSE_IS_NOT_ACTIVE
    NotDisplay = READ_ERROR
    OK = READ_OK
    PREPARE_TO_READ_ALARM = 147
    ' The read loop steps from the prepare state to the next value, the wait state.
    PREPARE_TO_READ_MAIN_SCREEN_TABLE = 162
    ' The state a main-screen request starts its read loop in.
    MainTableReadIdle = PREPARE_TO_READ_MAIN_SCREEN_TABLE
    PROCESS_COMPLETED = READ_OK
    PROCESS_FAILED = READ_ERROR
    ProcessSucceeded = 151
    READ_ERROR_HOUSE_IS_NOT_ACTIVE = 152
    READ_MAIN_SCREEN_TABLE_DONE = 153
    READ_MAIN_SCREEN_TABLE_ERROR = 154
    Readed = READ_OK
    ReadedFailed = READ_ERROR
    ReadedStatuses = 157
    ReadSucceeded = READ_OK
    SET_NEXT_CONTROLLER = 159
    SignatureChanged = RELOAD_CONTROLLER_DATA
    TABLERELOADED_COMPLETE = READ_OK
    UnKnownError = READ_ERROR
    WAIT_FOR_ALARM = 148
    WAIT_FOR_MAIN_SCREEN_TABLE = 163
    WAIT_FOR_MAIN_SCREEN_TABLE_TRY_AGAIN = 164
End Enum
