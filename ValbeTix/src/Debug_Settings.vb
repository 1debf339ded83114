' Defines two serializable settings structures that the XML serializer can read and write through
' their public fields. Debug_Setting holds switches for logging, hex display, remote debugging and
' silo event collection. Its Initialize turns most of those switches off and sets the silo event
' defaults. Design_Settings describes the controller used when a new design image is produced, and
' its Initialize fills fixed values. Neither structure checks its fields, so they hold whatever
' was last assigned or read.
Imports System.Xml.Serialization
Imports DalnoMex

#Region "Debug settings" ' the actual values which are saved
<Serializable()> _
Public Structure Debug_Setting
#Region "Fields"
    ''' <summary>
    ''' Initialize does not set this field or the six that follow it, so after Initialize they keep
    ''' their previous values. In a new structure the Booleans are False and the two strings are
    ''' Nothing.
    ''' </summary>
    Public show_hex As Boolean
    Public show_main_screen_data_transportion_in_logger As Boolean
    Public save_controller_buffer As Boolean
    Public keep_saving_main_screen As Boolean
    Public internet_debug_mode As Boolean
    ''' <summary>
    ''' Both the address and the port are kept as strings, and nothing here checks their format.
    ''' </summary>
    Public internet_debug_IP As String
    Public internet_debug_Port As String
    Public delete_logger_file_at_app_startup As Boolean
    Public show_serial_comm_event_handler_in_logger As Boolean

    Public log_application_start_sequence As Boolean
    Public log_device_scan As Boolean
    Public log_modem_test As Boolean
    '----------------------------------------
    '---Name Logger setings--
    Public LogStandardTableRead As Boolean
    Public LogMainScreenThread As Boolean
    Public LogScanProcess As Boolean
    Public LogRequestResponse As Boolean
    Public LogQueueManagment As Boolean
    Public ShowProtocolErrors As Boolean

    Public log_fast_history_loading_and_validating As Boolean
    Public logHistoryReadProcess As Boolean
    Public ShowAviSetting As Boolean
    Public ShowZORTECH As Boolean
    Public StartScanWithImage As Boolean
    Public LogUploadProcess As Boolean
    Public LogAlarmProcess As Boolean

    Public EneableSiloEvents As Boolean

    Public CollectSiloEvents As Boolean

    ''' <summary>
    ''' Holds controller version strings in the exact text form given; Initialize fills it with two
    ''' entries.
    ''' </summary>
    Public CollectSiloEventsSupportingControllersVersion As List(Of String)

    Public SiloEventsCollectResolution As COLLECT_RESULOTION

    Public LogMenuParsingProcess As Boolean

    Public LogRequestsHandling As Boolean

    Public ActivateLogger As Boolean
    '----------------------------------------
#End Region

#Region "Initialize"

    ''' <summary>
    ''' Turns the logging and silo switches off, sets OncePerNumbers as the collection resolution
    ''' and builds a new version list. Calling it again therefore replaces any list that was read
    ''' from a file.
    ''' </summary>
    Public Sub Initialize()

        delete_logger_file_at_app_startup = False
        show_serial_comm_event_handler_in_logger = False
        logHistoryReadProcess = False
        log_application_start_sequence = False
        log_device_scan = False
        log_modem_test = False
        LogMainScreenThread = False
        LogScanProcess = False
        LogRequestResponse = False
        LogQueueManagment = False
        ShowProtocolErrors = False
        log_fast_history_loading_and_validating = False
        ShowAviSetting = False
        ShowZORTECH = False
        StartScanWithImage = False
        LogStandardTableRead = False
        LogUploadProcess = False
        LogAlarmProcess = False
        EneableSiloEvents = False
        CollectSiloEvents = False
        SiloEventsCollectResolution = COLLECT_RESULOTION.OncePerNumbers
        CollectSiloEventsSupportingControllersVersion = New List(Of String)({"4.07r10", "4.07r12"})
        LogMenuParsingProcess = False
        LogRequestsHandling = False
        ActivateLogger = False
    End Sub
#End Region

End Structure
#End Region

#Region "Design Controller settings" ' the user design Settings
''' <summary>
''' this is used only when the UI need to produce an image with new design
''' </summary>
''' <remarks></remarks>
<Serializable()> _
Public Structure Design_Settings
#Region "Properties"
    Public ControllerTypeName As String
    Public ControllerTypeFamily As ControllerTypeFamily
    Public ControllerVentilationType As eVentType
    Public ControllerMemoryVersion As Integer
    Public ControllerMajorVersion As Integer
    Public ControllerMinorVersion As Integer
    Public ControllerLevelControl As LevelControl
#End Region

#Region "Initialize"
    ''' <summary>
    ''' Fills every field with a fixed design controller: broiler family, ventilation type, memory
    ''' version 13, version 5.10 and Level5 level control.
    ''' </summary>
    Public Sub Initialize()
        ControllerTypeName = "DESIGN_CONTROLLER"
        ControllerTypeFamily = ControllerTypeFamily.Broiler
        ControllerVentilationType = eVentType.Ventilation
        ControllerMemoryVersion = 13
        ControllerMajorVersion = 5
        ControllerMinorVersion = 10
        ControllerLevelControl = LevelControl.Level5
    End Sub
#End Region

End Structure
#End Region
