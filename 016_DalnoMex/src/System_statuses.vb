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
End Enum

Public Enum LoadControllerConfigurationStates As Integer
    IDLE = 0
    LOAD_HARDWARE_SETUP
    LOAD_DEVICES_GROUPS_DEFINITION
    LOAD_DEVICE_MAP
    LOAD_INSTALL
    DONE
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
End Enum
