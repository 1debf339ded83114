''' <summary>
''' IDLE is 0, so an uninitialised state variable reads as IDLE.
''' </summary>
Public Enum InitControllerProcessStates As Integer
    IDLE = 0
    START
    GET_VERSION
    READ_SIGNATURE
    READ_SYSTEM_PROPERTY
    INITIALIZE_CONTROLLER
    CHECK_PASSWORD
    ASK_PASSWORD_FROM_USER
    LOAD_CONTROLLER_CONFIGURATION
    LOAD_CONTROLLER_SUCCEDD
    LOAD_CONTROLLER_FAILED
    DONE
    ' The engine's (ValbeTix) names for these steps: the version read leads to the signature, a failed
    ' read to another try; the controller's info read leads to its configuration; notified, done.
    Controller_Info_Fail_Cause_No_Version_read = LOAD_CONTROLLER_FAILED
    Controller_Info_Succeded = LOAD_CONTROLLER_CONFIGURATION
    Controller_Load_Notify_Gateway_Controller_Is_Ready = DONE
    Controller_Version_Read = READ_SIGNATURE
    FAILED_TO_LOAD_CONTROLLER = LOAD_CONTROLLER_FAILED
    Get_Controller_Version_Fail = GET_VERSION
    GET_SIGNATURE = READ_SIGNATURE
    INIT_CONTROLLER = INITIALIZE_CONTROLLER
    INIT_OBJECTS = START
    LOADED_CONTROLLER_SUCCEDED = LOAD_CONTROLLER_SUCCEDD
    VERIFY_CONTROLLER_PASSWORD = CHECK_PASSWORD
End Enum

Public Enum LoadControllerConfigurationStates As Integer
    IDLE = 0
    LOAD_HARDWARE_SETUP
    LOAD_DEVICES_GROUPS_DEFINITION
    LOAD_DEVICE_MAP
    LOAD_INSTALL
    DONE
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    DONE_SUCCESSFULLY = 6
    eStartLoading = 7
    LOAD_CONTROLLER_NEW_INSTALL_DATA = 8
    LOAD_DEVICES_GROUP_DEFINITION = 9
    LOAD_DEVICES_MAP = 10
    LOAD_SYSTEM_CONFIG = 11
    NONE = 12
End Enum

''' <summary>
''' Members take consecutive values. The blank lines only group them and don't change numbering.
''' </summary>
Public Enum FastMainScreenTableReadProcessStates As Integer
    IDLE = 0

    SET_NEXT_CONTROLLER_TO_READ

    PREPARE_READ
    READ_MAIN_SCREEN
    READ_OK

    RELOAD_CONTROLLER_DATA
    CHECK_ALARM_SIRAN
    TRY_RECONNECT
    RECONNECTING
    RECONNECT_OK
    RECONNECT_FAILED
    READING
    READ_ERROR

    PARSING_MAIN_SCREEN_DATA_ERROR

    UNKNOWN_CONTROLLER_VERSION

    CHECK_FOR_READ_TABLE_REQUEST 'IN READ NEW TABLE MODE

    DONE

    CONTINUE_PROCESS
    STOP_READ
    SAVE_LOAD_IN_PROCESS
    UNKNOWN_ERROR

    SWITCH_CHANGE
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    ACK_ALARM = 22
    ActiveAlarmsTable_Start = 23
    ALARM_MESSAGE = 24
    ALARM_SENT_TO_CONTROLLER = 25
    CHECK_IN_SYNC_ACTIONS = 26
    DONE_SUCCESSFULLY = 27
    eIdle = IDLE
    ERROR_DONE = 28
    PREPARE_TO_READ_ALARM = 29
    PREPARE_TO_READ_FAST_MAIN_SCREEN_TABLE = 30
    ' The state a fast main-screen request starts its read loop in.
    MainTableReadIdle = PREPARE_TO_READ_FAST_MAIN_SCREEN_TABLE
    READ_ALARM_OK = 31
    READ_FAST_MAIN_SCREEN_TABLE_DONE = 32
    READ_MAIN_SCREEN_TABLE_DONE = 33
    READ_MAIN_SCREEN_TABLE_ERROR = 34
    READ_SWITCH_CHANGE = 35
    WAIT_FOR_ALARM = 36
    WAIT_FOR_FAST_MAIN_SCREEN_TABLE = 37
    WAIT_FOR_SAVE_SETTING_TO_FINISH = 38
End Enum
