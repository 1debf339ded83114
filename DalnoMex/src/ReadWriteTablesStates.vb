''' <summary>
''' State codes for table read and write loops, counted in declared order from IDLE at 0. History
''' reads, other table reads and table transmits each sit between a START and an END marker member,
''' so a value between two markers belongs to that group. Send-to, connection and user-abort states
''' follow the last marker, and the named aliases continue from 67 to 83 without gaps. Inserting a
''' member anywhere before the aliases shifts every later implicit value.
''' </summary>
Public Enum ReadWriteTablesStates As Integer
    IDLE
    ABORT
    ' History tables read states.
    HISTORY_TABLES_READ_STATES_START
    ''' <summary>
    ''' With the marker at 2, history read states take values 3 through 13, and the END marker takes
    ''' 14.
    ''' </summary>
    START_READ_CONTROLLER_DB_PROPERTY
    READING_CONTROLLER_DB_PROPERTY
    READING_CONTROLLER_DB_PROPERTY_DONE
    START_READ_CONTROLLER_HISTORY_RELATED_TABLE
    READING_CONTROLLER_HISTORY_RELATED_TABLE
    READING_CONTROLLER_HISTORY_RELATED_TABLE_DONE
    START_READ_CONTROLLER_HISTORY_TABLE
    READING_CONTROLLER_HISTORY_TABLE
    READING_CONTROLLER_HISTORY_TABLE_DONE
    READING_CONTROLLER_HISTORY_TABLE_FAILED
    ABORT_HISTORY_READ_PROCESS
    HISTORY_TABLE_READ_STATES_END

    ' None history tables read states.
    NONE_HISTORY_TABLES_READ_STATES_START
    ''' <summary>
    ''' Other table read states take 16 through 31, between markers 15 and 32.
    ''' </summary>
    READ_DATA_GET_REQUESTED_TABLE_ID
    READ_DATA_SET_REFERENCE_TO_TABLE_OBJECT
    READ_DATA_CHECK_TABLE_AVAILABLE
    READ_DATA_START_READ_TABLE
    READ_DATA_READ_TABLE_SIZE
    READING_DATA
    READ_DATA_READ_TABLE_DONE
    READ_DATA_READ_TABLE_RELAYTED
    READ_DATA_CHECK_SIGNATURE
    READ_DATA_CHECK_SIGNATURE_IN_PROCESS
    READ_DATA_RELOAD_CONFIGURATION
    READ_DATA_RELOAD_CONFIGURATION_IN_PROCESS
    READ_DATA_READ_TABLE_PROCESS_DONE
    READ_DATA_REFRESH_TABLE
    READING_DATA_FAILED
    READ_DATA_CONVERT_BUFFER_DATA_TO_DATA_TABLE_FAILED
    NONE_HISTORY_TABLES_READ_STATES_END

    ' None history table write states.
    NONE_SET_TABLES_TRANSMIT_STATES_START
    ''' <summary>
    ''' Transmit states take 34 through 46, between markers 33 and 47.
    ''' </summary>
    TRANSMITING_DATA
    TRANSMITING_DATA_UPDATE_DATA_FOR_TRANSMIT
    TRANSMITING_DATA_CONVERT_DATATABLE_TO_DATA_STRUCT
    TRANSMITING_DATA_READ_TABLE_SIZE
    TRANSMITING_DATA_DONE
    TRANSMITING_DATA_CHECK_SIGNATURE
    TRANSMITING_DATA_CHECK_SIGNATURE_IN_PROCESS
    TRANSMITING_DATA_RELOAD_CONFIGURATION
    TRANSMITING_DATA_RELOAD_CONFIGURATION_IN_PROCESS
    TRANSMITING_DATA_DONE_MESSAGE
    TRANSMITING_DATA_DONE_REFRESH_MESSAGE
    TRANSMITING_DATA_UPDATE_VARIABLES
    TRANSMITING_DATA_FAILED
    NONE_SET_TABLES_TRANSMIT_STATES_END


    ''' <summary>
    ''' No markers bracket the send-to and connection states, which run from 48 to 66.
    ''' </summary>
    SENDTO_INITIALIZE
    SENDTO_TRANSMIT_DATA
    SENDTO_TRANSMIT_TO_ALL
    SENDTO_TRANSMIT_OK
    SENDTO_TRANSMIT_FAILED
    SENDTO_REALYS_TABLE
    SENDTO_TRANSMIT_DONE
    SENDTO_FINISH_TRANSMIT
    SENDTO_TRANSMITING
    REQUEST_TO_DISCONNECT
    DISCONNECTED
    REDIAL
    NETWORK_ERROR
    COMMUNICATION_ERROR
    NETWORK_RECOVERED
    COMM_N_SENSE_CALIBRATION_PROCESS_START
    COMM_N_SENSE_CALIBRATION_PROCESS_DONE
    ABORT_BY_USER
    HANGUP_BY_USER
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    Check_If_Object_Is_Table = 67
    Check_Need_Sync = 68
    Convert_Buffer_To_DataTable = 69
    Create_New_Object = 70
    DoneSuccessfuly = 71
    Failure_to_read_table_from_controller = 72
    Failure_To_Start_Reading_Buffer = 73
    Get_Table_Command_Size = 74
    illegal_command = 75
    INVALID_TABLE_NAME = 76
    Nodata = 77
    Read_Last_Table_After_SYNC = 78
    Read_Related_Tables = 79
    Read_Related_Tables_Main_Cont = 80
    Read_Table = 81
    ReadRefreshMenu = 82
    Stop_Reading = 83
    ' What the engine's (ValbeTix) SetReferenceToRequestedControllerMenu gives: a table object made goes on
    ' to the sync check, a menu that makes none fails the read.
    TransmitFailWrongInputData = Failure_To_Start_Reading_Buffer
    ''' <summary>
    ''' Holds 68, the same value as Check_Need_Sync, so a Select Case on either name matches both.
    ''' </summary>
    TransmitSuccess = Check_Need_Sync
End Enum
