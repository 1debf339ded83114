' Holds the application's configuration as one object built from setting structures, gives it
' defaults, merges a previously stored configuration into it and writes it back as Config.xml in
' the settings folder. The constructor runs each structure's initializer, so a fresh Config
' already carries defaults. copy_exist_set then overlays a loaded Config, and the structures that
' have their own copy_exist_set decide field by field what to keep. Save serializes the whole
' object with XmlSerializer, so only public instance members reach the file. AutoCollectSetting
' also works out whether a scheduled collection falls within the next minute.
Imports System.Xml.Serialization
Imports System.IO
Imports System.Net.NetworkInformation
Imports DalnoMex
Imports System.IO.Ports
Imports DalnoMex.Utilities
<Serializable()> Public Class Config
    ''' <summary>
    ''' Zero-based store behind the one-based ControllerName property; being private, it is not
    ''' written by XmlSerializer and so never reaches Config.xml.
    ''' </summary>
    Private ControllersName() As String
    ''' <summary>
    ''' Most of these defaults repeat literals used in comm_settings.Initialize and
    ''' comm_settings.copy_exist_set, so changing a default means changing it in each of those
    ''' places.
    ''' </summary>
    Public Const DEFAULT_GUPDATE_INTERVAL As Integer = 10000
    Public Const DEFAULT_BACKGROUND_MENU_READING As Boolean = False
    Public Const DEFAULT_IS_PERFORMANCE_LOGGER_ACTIVE As Boolean = False
    Public Const DEFAULT_BACKGROUND_MENU_INTERVAL As Integer = 3500
    Public Const DEFAULT_SWITCH_CHANGE_FLAG As Integer = -99
    Public Const DEFAULT_TEST_ENVIRONMENT As Boolean = False
    Public Const DEFAULT_MAX_SILO_CAPACITY As Integer = 10000
    Public Const DEFAULT_TABLE_ALIVE_CHECK_INTERVAL As Integer = 5000
    Public Const DEFAULT_TABLE_KEEP_ALIVE_TIME_SECONDS As Integer = 300
    Public Const DEFAULT_DASHBOARD_UPDATE_INTERVAL_SECONDS As Integer = 120
    Public Const DEFAULT_DASHBOARD_REQUESTS_WINDOW_SECONDS As Integer = 20
    Public Const DEFAULT_CONTROLLER_INITIALIZATION_TIMEOUT_SECONDS As Integer = 400
    Public Const DEFAULT_SAVE_TO_OFFLINE As Boolean = False
    Public Const DEFAULT_SITE_TYPE As eHouseType = eHouseType.Birds
    Public Const DEFAULT_XML_CONTROLLERS_COMMANDNAME As String = "VirtualTable"
    Public Const DEFAULT_XML_ROOMS_COMMANDNAME As String = "VirtualTableRooms"
    Public Const DEFAULT_XML_DASHBOARD_COMMANDNAME As String = "DashBoard"
    Public Const DEFAULT_XML_ACTIVEALARMS_COMMANDNAME As String = "ActiveAlarms"
    Public Const DEFAULT_XML_STATUS_COMMANDNAME As String = "SlaveStatus"
    Public Const DEFAULT_BACKGROUND_PING_DELAY As Integer = 10000
    Public Const DEFAULT_PING_DISCONNECTION_SECONDS As Integer = 70
    Public comm_set As comm_settings
    Public global_set As GlobalSettings
    Public AutoCollect_set As AutoCollectSetting 'contains for which files to execute the collect job.
    Public SiteHousesImageForLocalConnection_Set As SiteImage_Setting
    Public SensorsUpload_Set As SensorsUploadSetting
    Public Const DEFAULT_DAYS_TO_ARCHIVE_LOGS As Integer = 4
    Public DebugSet As Debug_Setting
    Public TouchSet As Touch_Setting
    Public DesignSet As Design_Settings
    ''' <summary>
    ''' Initialize runs on the fields themselves, so each structure is set up in place; until its
    ''' initializer runs, a structure field holds only zeroed members.
    ''' </summary>
    Public Sub New()
        comm_set.Initialize()
        SiteHousesImageForLocalConnection_Set.Initialize()
        global_set.Initialize()
        AutoCollect_set.initialize()
        DebugSet.Initialize()
        SensorsUpload_Set.Initialize()
        TouchSet.Initialize()
        DesignSet.Initialize()
    End Sub
    ''' <summary>
    ''' Shared, so there is one value per process, and XmlSerializer leaves it out of Config.xml.
    ''' </summary>
    Public Shared IsPerformance As Boolean

    ''' <summary>
    ''' The nested calls act on this object's structure fields in place, because they are fields of
    ''' a class; the validated sets may reject or adjust individual fields of the stored values.
    ''' </summary>
    Public Sub copy_exist_set(ByVal exist_set As Config)
        Try
            comm_set.copy_exist_set(exist_set.comm_set)
            global_set.copy_exist_set(exist_set.global_set)
            ' Assigned whole, so every field of AutoCollect_set, DebugSet and DesignSet comes from
            ' the stored settings without per-field checks.
            AutoCollect_set = exist_set.AutoCollect_set
            SiteHousesImageForLocalConnection_Set.copy_exist_set(exist_set.SiteHousesImageForLocalConnection_Set)
            DebugSet = exist_set.DebugSet
            SensorsUpload_Set.copy_exist_set(exist_set.SensorsUpload_Set)
            TouchSet.copy_exist_set(exist_set.TouchSet)
            DesignSet = exist_set.DesignSet
        Catch ex As Exception
            ' The exception is logged and not rethrown; sets copied before the failure keep their
            ' new values and later ones keep what they held.
            WriteErrorToFile("clsXML", "Config - copy_exit_set", 0, 0, ex.ToString, 0, False)
        End Try
    End Sub
    ''' <summary>
    ''' One-based index over ControllersName: ControllerID 3 reads and writes element 2. As the
    ''' default property, cfg(3) is shorthand for cfg.ControllerName(3).
    ''' </summary>
    Default Property ControllerName(ByVal ControllerID As Integer) As String
        Get
            ' IDs below 1 read as an empty string instead of indexing the array.
            If ControllerID < 1 Then Return ""
            Return ControllersName(ControllerID - 1)
        End Get
        Set(ByVal Value As String)
            ' Writes are dropped for IDs below 1 and for empty names, so a stored name cannot be
            ' cleared through this setter.
            If ControllerID >= 1 AndAlso Value <> "" Then ControllersName(ControllerID - 1) = Value
        End Set
    End Property

    ''' <summary>
    ''' Failures are logged through WriteErrorToFile and not rethrown, so the caller gets no sign of
    ''' whether the file was written.
    ''' </summary>
    Public Sub Save()
        Dim writer As StreamWriter = Nothing
        Try
            Dim serializer As New XmlSerializer(Me.GetType())
            ' A StreamWriter opened on a path creates the file or overwrites an existing one, so
            ' the previous content is replaced rather than appended to.
            writer = New StreamWriter(modConsts.SettingFolder & "Config.xml")
            serializer.Serialize(writer, Me)
            writer.Close()
            DisposeObject(writer)
        Catch ex As Exception
            WriteErrorToFile("clsXml", "SerializeObjectToXMLFile", 0, 0, "In Saving " & modConsts.SettingFolder & "Config.xml in " & ex.ToString, 0, False)
        Finally
            ' Runs on both the success and the error path; closing a StreamWriter that is already
            ' closed has no effect, so the earlier Close does no harm.
            If writer IsNot Nothing Then writer.Close()
        End Try
    End Sub

End Class

<Serializable()> Public Structure AutoCollectSetting
    Public CollectTime As String
    Public TimeIntervals As COLLECT_RESULOTION
    Public AutoCollectActive As Boolean
    ''' <summary>
    ''' Default schedule: once a day at midnight, switched off.
    ''' </summary>
    Public Sub initialize()
        CollectTime = "00:00"
        TimeIntervals = COLLECT_RESULOTION.ONE_DAY
        AutoCollectActive = False
    End Sub
    ''' <summary>
    ''' Returns True only when the next scheduled collection is 1 to 59 seconds away, and passes
    ''' that number of seconds back through TimeToCollectInSeconds; otherwise it returns False and
    ''' sets the argument to -1.
    ''' </summary>
    Public Function TimeToCollect(ByRef TimeToCollectInSeconds As Integer) As Boolean
        Dim TimeInterval As Integer = CInt(DalnoMex.Utilities.ConvertCollectTimeResulotion(TimeIntervals, 2, REFERENCE_TIME.HOURS))
        ' CollectTime must contain a colon, or Split(...)(1) throws; Val reads leading digits, so
        ' "7:5" gives hour 7 and minute 5.
        Dim CollectHours As Integer = CInt(Val(CollectTime.Split(":"c)(0)))
        Dim CollectMinuts As Integer = CInt(Val(CollectTime.Split(":"c)(1)))
        Dim HourTocollect As Date
        Dim dtStartingTime As Date

        ' The daily schedule targets today's date at the configured hour and minute, so once that
        ' time has passed the result is negative until midnight.
        If TimeIntervals = DalnoMex.COLLECT_RESULOTION.ONE_DAY Then
            HourTocollect = New Date(Now.Year, Now.Month, Now.Day, CollectHours, CollectMinuts, 0)
        Else
            dtStartingTime = CDate(DalnoMex.Utilities.ConvertCollectTimeResulotion(TimeIntervals, 3, REFERENCE_TIME.HOURS, , True))
            ' Moves the start forward one interval at a time until it is less than one interval
            ' behind now. With six hours and a start of 00:00, at 13:30 it steps to 06:00 (7 hours
            ' behind), then 12:00 (1 hour behind) and stops, so the target becomes 18:00.
            Do While DateDiff(DateInterval.Hour, dtStartingTime, Now) >= DalnoMex.Utilities.ConvertCollectTimeResulotion(TimeIntervals, 2, REFERENCE_TIME.HOURS)
                dtStartingTime = DateAdd(DateInterval.Hour, TimeInterval, dtStartingTime)
            Loop
            HourTocollect = DateAdd(DateInterval.Hour, TimeInterval, dtStartingTime)

        End If
        TimeToCollectInSeconds = CInt(DateDiff(DateInterval.Second, Now, HourTocollect))
        ' For CollectTime 02:30, at 02:29:20 the difference is 40 and the result is True; at
        ' 02:29:00 it is 60 and the result is False, so a caller polling less than once a minute
        ' can miss the window.
        If TimeToCollectInSeconds < 60 And TimeToCollectInSeconds > 0 Then
            TimeToCollect = True
            Exit Function
        End If
        TimeToCollectInSeconds = -1
        TimeToCollect = False
    End Function

End Structure

''' <summary>
''' Communication, timing and request-name settings, with defaults from Initialize and validation on
''' merge in copy_exist_set.
''' </summary>
<Serializable()> Public Structure comm_settings
    Public baud_rate As Integer
    Public port_name As String

    Public modem_name As String
    Public conn_type As Utilities.TransportDevices
    Public block_size As Integer

    Public LocalDeviceDelayTime As Integer
    Public ModemDeviceDelayTime As Integer
    Public InternetDeviceDelayTime As Integer
    Public SpecialTableDelayTime As Integer

    Public modem_handshake As System.IO.Ports.Handshake
    Public modem_hi_speed_connection As Boolean
    Public ReloadProtocolConfig As Boolean
    Public WaitTimeToDisconnect As Integer 'seconds
    Public UpdateTimeAndGDayCycle As Integer 'mili seconds
    Public IsTestEnvironment As Boolean
    Public MaxSiloCapacity As Integer
    Public IntervalToCheckTablesAliveMilliseconds As Integer
    Public TimeToKeepTableAliveSeconds As Integer
    Public DashboardUpdateDelayTimeSeconds As Integer
    Public DashboardRequestsWindowTimeSeconds As Integer
    Public RuntimeMode As Utilities.RuntimeMode
    Public InitializeControllerTimeoutSeconds As Integer
    Public IsSaveToOffline As Boolean
    Public SiteType As eHouseType
    Public XMLControllersRequestName As String
    Public XMLRoomsRequestName As String
    Public XMLDashboardRequestName As String
    Public XMLActiveAlarmsRequestName As String
    Public XMLStatusRequestName As String
    Public BackgroundPingCycleDelayTime As Integer
    Public PingDisconnectionInSeconds As Integer
    Public IsPerformanceLoggerActive As Boolean
    Public DaysToArchiveLogs As Integer


    ''' <summary>
    ''' baud_rate, port_name, modem_name, modem_handshake and modem_hi_speed_connection are not set
    ''' here, so they keep whatever value the structure already holds.
    ''' </summary>
    Public Sub Initialize()
        LocalDeviceDelayTime = 2500 'default is 2500
        ModemDeviceDelayTime = 3500 'default is 3500
        InternetDeviceDelayTime = 6500 'default is 6500
        SpecialTableDelayTime = 10000 'default is 10000
        ReloadProtocolConfig = False
        block_size = 255
        conn_type = TransportDevices.LAN
        WaitTimeToDisconnect = 120
        UpdateTimeAndGDayCycle = 10000
        IsPerformanceLoggerActive = False
        DaysToArchiveLogs = 4
        IsTestEnvironment = False
        MaxSiloCapacity = 10000
        IntervalToCheckTablesAliveMilliseconds = 5000
        TimeToKeepTableAliveSeconds = 300
        DashboardUpdateDelayTimeSeconds = 120
        DashboardRequestsWindowTimeSeconds = 20
        RuntimeMode = Utilities.RuntimeMode.Normal
        InitializeControllerTimeoutSeconds = 400
        IsSaveToOffline = False
        SiteType = eHouseType.Birds
        XMLControllersRequestName = "VirtualTable"
        XMLRoomsRequestName = "VirtualTableRooms"
        XMLDashboardRequestName = "DashBoard"
        XMLActiveAlarmsRequestName = "ActiveAlarms"
        XMLStatusRequestName = "SlaveStatus"
        BackgroundPingCycleDelayTime = 10000
        PingDisconnectionInSeconds = 70
    End Sub
    ''' <summary>
    ''' Each stored field is copied only when has_valid_value accepts it; otherwise the value left
    ''' by Initialize stays.
    ''' </summary>
    Public Sub copy_exist_set(ByVal exist_set As comm_settings)
        Try
            ' Resetting first means a rejected field falls back to its default, except for the
            ' fields Initialize does not touch, which keep this instance's current value.
            Initialize()
            If has_valid_value(exist_set.baud_rate, 0, 9600) Then baud_rate = exist_set.baud_rate
            If has_valid_value(exist_set.block_size, 0, 255) Then block_size = exist_set.block_size
            If has_valid_value(exist_set.conn_type, , conn_type) Then conn_type = exist_set.conn_type
            If has_valid_value(exist_set.RuntimeMode, , RuntimeMode) Then RuntimeMode = exist_set.RuntimeMode

            If has_valid_value(exist_set.LocalDeviceDelayTime, , LocalDeviceDelayTime) Then LocalDeviceDelayTime = exist_set.LocalDeviceDelayTime
            If has_valid_value(exist_set.modem_handshake, , modem_handshake) Then modem_handshake = exist_set.modem_handshake
            If has_valid_value(exist_set.modem_name, , modem_name) Then modem_name = exist_set.modem_name
            If has_valid_value(exist_set.ModemDeviceDelayTime, , ModemDeviceDelayTime) Then ModemDeviceDelayTime = exist_set.ModemDeviceDelayTime
            If has_valid_value(exist_set.InternetDeviceDelayTime, , InternetDeviceDelayTime) Then InternetDeviceDelayTime = exist_set.InternetDeviceDelayTime
            If has_valid_value(exist_set.SpecialTableDelayTime, , SpecialTableDelayTime) Then SpecialTableDelayTime = exist_set.SpecialTableDelayTime

            If has_valid_value(exist_set.port_name, , port_name) Then port_name = exist_set.port_name
            If has_valid_value(exist_set.modem_hi_speed_connection, , modem_hi_speed_connection) Then modem_hi_speed_connection = exist_set.modem_hi_speed_connection
            If has_valid_value(exist_set.ReloadProtocolConfig, , ReloadProtocolConfig) Then ReloadProtocolConfig = exist_set.ReloadProtocolConfig
            ' Clamping runs after the copy, so a stored block size of 16 or 300 becomes 255, while
            ' 128 is kept if it was accepted.
            If block_size > 255 Or block_size < 24 Then block_size = 255
            If has_valid_value(exist_set.WaitTimeToDisconnect, , 120) Then WaitTimeToDisconnect = exist_set.WaitTimeToDisconnect
            ' A stored value of 10 ends up as 30.
            If WaitTimeToDisconnect < 30 Then WaitTimeToDisconnect = 30
            If has_valid_value(exist_set.UpdateTimeAndGDayCycle, 0, 10000) Then UpdateTimeAndGDayCycle = exist_set.UpdateTimeAndGDayCycle
            If has_valid_value(exist_set.IsTestEnvironment, 0, False) Then IsTestEnvironment = exist_set.IsTestEnvironment

            If has_valid_value(exist_set.MaxSiloCapacity, 0, 10000) Then MaxSiloCapacity = exist_set.MaxSiloCapacity
            If has_valid_value(exist_set.IntervalToCheckTablesAliveMilliseconds, 0, 5000) Then IntervalToCheckTablesAliveMilliseconds = exist_set.IntervalToCheckTablesAliveMilliseconds
            If has_valid_value(exist_set.TimeToKeepTableAliveSeconds, 0, 300) Then TimeToKeepTableAliveSeconds = exist_set.TimeToKeepTableAliveSeconds
            If has_valid_value(exist_set.DashboardUpdateDelayTimeSeconds, 0, 120) Then DashboardUpdateDelayTimeSeconds = exist_set.DashboardUpdateDelayTimeSeconds
            If has_valid_value(exist_set.DashboardRequestsWindowTimeSeconds, 0, 20) Then DashboardRequestsWindowTimeSeconds = exist_set.DashboardRequestsWindowTimeSeconds
            If has_valid_value(exist_set.InitializeControllerTimeoutSeconds, 0, 400) Then InitializeControllerTimeoutSeconds = exist_set.InitializeControllerTimeoutSeconds
            If has_valid_value(exist_set.IsSaveToOffline, 0, False) Then IsSaveToOffline = exist_set.IsSaveToOffline
            If has_valid_value(exist_set.SiteType, 0, eHouseType.Birds) Then SiteType = exist_set.SiteType
            If has_valid_value(exist_set.XMLControllersRequestName, String.Empty, "VirtualTable") Then XMLControllersRequestName = exist_set.XMLControllersRequestName
            If has_valid_value(exist_set.XMLRoomsRequestName, String.Empty, "VirtualTableRooms") Then XMLRoomsRequestName = exist_set.XMLRoomsRequestName
            If has_valid_value(exist_set.XMLDashboardRequestName, String.Empty, "DashBoard") Then XMLDashboardRequestName = exist_set.XMLDashboardRequestName
            If has_valid_value(exist_set.XMLActiveAlarmsRequestName, String.Empty, "ActiveAlarms") Then XMLActiveAlarmsRequestName = exist_set.XMLActiveAlarmsRequestName
            ' Set unconditionally, so a stored status request name never replaces this one.
            XMLStatusRequestName = "SlaveStatus"

            If has_valid_value(exist_set.BackgroundPingCycleDelayTime, 0, 10000) Then BackgroundPingCycleDelayTime = exist_set.BackgroundPingCycleDelayTime
            If has_valid_value(exist_set.PingDisconnectionInSeconds, 0, 70) Then PingDisconnectionInSeconds = exist_set.PingDisconnectionInSeconds
            If has_valid_value(exist_set.IsPerformanceLoggerActive, 0, False) Then IsPerformanceLoggerActive = exist_set.IsPerformanceLoggerActive
            If has_valid_value(exist_set.DaysToArchiveLogs, 0, 4) Then DaysToArchiveLogs = exist_set.DaysToArchiveLogs

        Catch ex As Exception
            ' The exception is logged and swallowed; fields handled before the failure hold copied
            ' values and later ones keep their defaults.
            WriteErrorToFile("clsXML", "comm_settings - copy_exit_set", 0, 0, ex.ToString, 0, False)
        End Try
    End Sub
End Structure
