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
    AcceptNewDataFromController = 120
    ACK_ALARM = 121
    ALARM_MESSAGE = 122
    BL_RETURN = 123
    CHECK_IN_SYNC_ACTIONS = 124
    DATA_FILL_FAULT = 125
    DATA_READ_SUCCESS = 126
    DisplayAllData = 127
    DisplayFailed = 128
    DisplayOldData = 129
    DONE_SUCCESSFULLY = 130
    eIdle = IDLE
    ERR_TIMEOUT = 131
    ERROR_IN_PREPARING_MAIN_SCREEN_DATA = 132
    ERROR_IN_READ_MAIN_TABLE = 133
    FAIL_READ = 134
    FAIL_TRANSLATE = 135
    FAST_DATA_READ_SUCCESS = 136
    FORCE_MAIN_SCREEN_DISPLAY = 137
    MainScreenTableReadProcess_BackgroundCommandsValidation = 138
    MainScreenTableReadProcess_Error = 139
    MainScreenTimeOutError = 140
    MainTableReadIdle = IDLE
    NetworkError = 141
    NO_COMMUNICATION_AVAILABLE = 142
    NO_TABLE_READ_NEEDED = 143
    NobodyHome = 144
    NotDisplay = 145
    OK = 146
    PREPARE_TO_READ_ALARM = 147
    PREPARE_TO_READ_MAIN_SCREEN_TABLE = 148
    PROCESS_COMPLETED = 149
    PROCESS_FAILED = 150
    ProcessSucceeded = 151
    READ_ERROR_HOUSE_IS_NOT_ACTIVE = 152
    READ_MAIN_SCREEN_TABLE_DONE = 153
    READ_MAIN_SCREEN_TABLE_ERROR = 154
    Readed = 155
    ReadedFailed = 156
    ReadedStatuses = 157
    ReadSucceeded = 158
    SET_NEXT_CONTROLLER = 159
    SignatureChanged = 160
    TABLERELOADED_COMPLETE = 161
    UnKnownError = UNKNOWN_ERROR
    WAIT_FOR_ALARM = 162
    WAIT_FOR_MAIN_SCREEN_TABLE = 163
    WAIT_FOR_MAIN_SCREEN_TABLE_TRY_AGAIN = 164
End Enum
