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
End Enum
