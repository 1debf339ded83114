' Holds the per-controller state of one controller manager and builds it in two constructor
' stages. The protected constructor creates the request queue, the tables manager and an "Errors"
' table, then subscribes to global save/load, alarm, queue and table-edit events, and creates the
' locks and the two cancellation sources. The public constructor chains to it, stores the
' controller number, device preferences, communication manager and interface configuration, then
' starts the main-screen watchdog timer. It also creates the history updater around this instance.
' Most members are either lazily created status objects or plain accessors over these fields.
Imports System.Threading
Imports DalnoMex
Imports DalnoMex.modConsts
Imports DalnoMex.RNBL_ERRORS_CODES
Imports SolnoLio.TablesMetaData
Imports SolnoLio.GeneralTable
Imports DalnoMex.TimeSettingsTableEnums
Imports SolnoLio
Imports DalnoMex.SourcingTables
Imports PlatinumPro
Imports Communication

Partial Public Class clsControllerManager
    Implements IDisposable
    Private Const BACKGROUND_READ_PROPERTY_ID As Integer = -997799

    Private Const RNBL_TOKENID As String = "RNBL_TOKEN"

    ''' <summary>
    ''' These flags are Shared, so every controller manager in the process reads and writes the same
    ''' values. The underscore fields back the shared IsColdStart and IsSwitchRelay properties.
    ''' </summary>
    Public Shared IsInScanProcess As Boolean
    Public Shared _IsColdStart As Boolean
    Public Shared _IsSwitchRelay As Boolean = False

    Protected m_intControllerNumber As Integer
    Protected m_objCommunication As CommunicationManager

    Private m_objSyncLockObject As New Object

    ''' <summary>
    ''' Among these process states, only the load-configuration state gets an explicit start value,
    ''' eStartLoading. The others begin at their enum's zero member.
    ''' </summary>
    Private m_enumReadingTableProcessState As ReadWriteTablesStates
    Private m_enumTransmingTableProcessState As TransmitingTableProcessStates
    Private m_enumLoadControllerConfigState As LoadControllerConfigurationStates = LoadControllerConfigurationStates.eStartLoading
    Protected m_enumInterfaceConfiguration As eInterfaceConfiguration
    Private m_enumInitControllerProcessState As InitControllerProcessStates

    ''' <summary>
    ''' m_backCurrentTableObj is the single slot that TableObj uses whenever IsBackground is True,
    ''' whatever token or table ID is passed.
    ''' </summary>
    Private m_backCurrentMenuIndex As Integer = 0
    Private m_backCurrentTableObj As cTable
    Private m_backCurrentMenuID As Integer = 0

    Private m_mainRequestTask As Task


    Private m_objController As cController
    Protected m_objRequestReturn As Object

    Private m_enumSettingModeState As SettingModeState
    Private m_structAlarm As cNetAlarm

    Private m_structActiveAlarm As ActiveAlarm

    Private m_intMenuInProcess As Integer = 0

    Private m_dtTableToTransmit As DataTable
    Private m_dtDataForGUI As DataTable
    Private m_dtMainScreenDataForGUI As DataTable
    Private m_dtFastMainScreenDataForGUI As DataTable

    Private m_dtErrorsForGUI As DataTable
    Private m_dsDataForGUI As DataSet
    ''' <summary>
    ''' The constructor turns each name into a column of the "Errors" table, in this order, giving
    ''' six string columns.
    ''' </summary>
    Private m_listStrReturnErrorTableColumn As New List(Of String)({"ErrorCode", "DateTime", "ErrorDescription", "ErrorDescriptionLang", "ErrorMessage", "ErrorMessageLang"})

    Private m_boolReloadConfig As Boolean = False
    Protected m_boolSuccessfulyLoadedController As Boolean = False

    Private m_objRequestQueue As clsRequestQueueManager

    Private m_boolSaveLoadSettingInProcess As Boolean = False

    Private m_boolShowAlarm As Boolean

    Private m_objMainScreenParametersManager As clsMainScreenParametersManager

    Private m_objThread As Thread
    Private m_objTask As Task

    Private m_objMainScreenTask As Task
    Private m_objFastMainScreenTask As Task

    ''' <summary>
    ''' There are two separate sources, so the cache task can be cancelled without cancelling the
    ''' main token, and the reverse. Each token is read from its source once, in the constructor; a
    ''' replaced source needs its token field refreshed as well.
    ''' </summary>
    Private m_tokenSource As CancellationTokenSource
    Private m_cancellationToken As CancellationToken

    Private m_objControllerInfo As ControllerInfo
    Private m_boolIsSavedSuccessful As Boolean

    Private m_objWEBDashboardRequest As WEBDashboardRequest

    ''' <summary>
    ''' Manager responsible for updating and holding the different Tables, and responsible for updating this tables in the DB.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_objTablesManager As clsTablesManager

    Protected m_boolIsLocked As Boolean = False
    Private m_objUpdateCacheTask As Task

    Private m_cacheTokenSource As CancellationTokenSource
    Private m_cacheCancellationToken As CancellationToken

    Private SwitchLock As Object
    Private m_objHistoryTablesUpdateLock As Object
    Private m_boolIsHistoryUpdateInProcess As Boolean

    Private m_objTablesSignatures As TablesSignatures

    Private m_objCurrentRequestInProcess As clsRNBLEngine.RNBLRequest

    Protected m_objMainScreenLock As Object

    ''' <summary>
    ''' Both the timer and its lock are created only when the interface configuration is eCommOn;
    ''' otherwise they stay Nothing.
    ''' </summary>
    Private m_objMainScreenWatchDogTimer As System.Timers.Timer
    Private m_objMainScreenWatchDogTimerLock As Object

    Private m_disposed As Boolean = False

    Private m_objAlarmsLock As Object
    Private m_boolIsSwitchesChangeEventCanBeRaised As Boolean
    Private propToSendToAll As Integer
    Private propHelperList As New List(Of Integer)
    Private numberOfHouses As Integer
    ''' <summary>
    ''' Both main-screen read processes start in eIdle.
    ''' </summary>
    Protected m_enumMainScreenProcessState As MainScreenTableReadProcessStates = MainScreenTableReadProcessStates.eIdle
    Private m_enumFastMainScreenProcessState As FastMainScreenTableReadProcessStates = FastMainScreenTableReadProcessStates.eIdle

    Protected m_lstUsers As New List(Of clsUser)

    ''' <summary>
    ''' Base setup shared by every construction path; the public constructor calls it first through
    ''' Me.New().
    ''' </summary>
    Protected Sub New()
        m_objRequestQueue = New clsRequestQueueManager
        m_objTablesManager = New clsTablesManager
        m_dtErrorsForGUI = New DataTable("Errors")
        For Each strColumnName As String In m_listStrReturnErrorTableColumn
            m_dtErrorsForGUI.Columns.Add(strColumnName)
        Next
        ' RegisterForEvents must run after the request queue and tables manager exist, because it
        ' attaches handlers to events on both objects.
        RegisterForEvents()
        m_objMainScreenLock = New Object
        SwitchLock = New Object
        m_boolIsHistoryUpdateInProcess = False
        m_objHistoryTablesUpdateLock = New Object
        m_tokenSource = New CancellationTokenSource
        m_cancellationToken = m_tokenSource.Token
        m_cacheTokenSource = New CancellationTokenSource
        m_cacheCancellationToken = m_cacheTokenSource.Token
        ' Field initializers have already created this list, so the four table names can be added
        ' here.
        m_listOfRelevantTablesForUpdate.Add("General")
        m_listOfRelevantTablesForUpdate.Add("AvgWeight")
        m_listOfRelevantTablesForUpdate.Add("Consumption")
        m_listOfRelevantTablesForUpdate.Add("AnalogOut")
        ' Created with a name only; no columns are added at this point.
        m_dtMainScreenDataForGUI = New DataTable("Main Screen")
        m_objAlarmsLock = New Object
        m_boolIsSwitchesChangeEventCanBeRaised = False
    End Sub

    ''' <summary>
    ''' The communication argument is cast with CType to CommunicationManager, so an object of
    ''' another type raises an InvalidCastException here.
    ''' </summary>
    Public Sub New(ByVal ControllerNumber As Integer, ByRef CommincationMessageAssembly As Object, ByVal DeviceInfo As DeviceProtocolPreferences, ByVal InterfaceConfiguration As eInterfaceConfiguration, ByVal HistoryTablesUpdateIntervalInMinutes As Integer)
        Me.New()
        m_intControllerNumber = ControllerNumber
        m_structDeviceProtocolInfo = DeviceInfo
        m_objCommunication = CType(CommincationMessageAssembly, CommunicationManager)
        m_enumInterfaceConfiguration = InterfaceConfiguration
        ' The interface configuration is stored just above, before this call, because the timer is
        ' created only for eCommOn.
        InitMainScreenWatchDogTimer()
        m_structActiveAlarm = New ActiveAlarm
        ' The controller number is set before this line, and the first access to Status builds the
        ' house status from it.
        Status.ConnectionStatus = eConnectionStatus.Connected
        ' The history updater receives this instance, so it is built last, once the other fields
        ' are set.
        historyUpdateMngObj = New clsMngIns_HistoryDataUpdater(Me)
    End Sub

    Private Sub InitMainScreenWatchDogTimer()
        If m_enumInterfaceConfiguration = eInterfaceConfiguration.eCommOn Then
            Try
                m_objMainScreenWatchDogTimerLock = New Object
                ' The interval is the idle refresh period multiplied by the watchdog multiplier;
                ' for example, 1000 ms times 3 gives an Elapsed event every 3000 ms.
                m_objMainScreenWatchDogTimer = New System.Timers.Timer(IdleMainScreenRefreshIntervalInMs * RNblControllerWatchDogMultiplier)
                AddHandler m_objMainScreenWatchDogTimer.Elapsed, AddressOf RaiseColdStartEventDueNoMainScreenRequests

                ' With AutoReset on, the handler fires again after each interval until the timer
                ' is stopped, not just once.
                m_objMainScreenWatchDogTimer.AutoReset = True
                m_objMainScreenWatchDogTimer.Enabled = True
            Catch ex As Exception
                ' A failure is only written to the error file and is not rethrown, so construction
                ' goes on without a working watchdog.
                WriteErrorToFile("clsControllerManager", "InitMainScreenWatchDogTimer", m_intControllerNumber, 0, "Failed to InitMainScreenWatchDogTimer: " & ex.ToString)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Shared property over _IsColdStart; a value set through any instance is visible to all of
    ''' them.
    ''' </summary>
    Public Shared Property IsColdStart As Boolean
        Get
            Return _IsColdStart
        End Get
        Set(value As Boolean)
            _IsColdStart = value
        End Set
    End Property


    Public Shared Property IsSwitchRelay As Boolean
        Get
            Return _IsSwitchRelay
        End Get
        Set(value As Boolean)
            _IsSwitchRelay = value
        End Set
    End Property



    Public Property SaveLoadSettingInProcess As Boolean
        Get
            Return m_boolSaveLoadSettingInProcess
        End Get
        Set(value As Boolean)
            ' The setter locks on the instance itself, so it can contend with any other SyncLock
            ' Me in this class.
            SyncLock Me
                m_boolSaveLoadSettingInProcess = value
            End SyncLock
        End Set
    End Property

    ''' <summary>
    ''' Default indexer: IsBackground picks the background slot, which ignores both keys; otherwise
    ''' the table manager is used. Get looks up by TokenID only, while Set passes TokenID and
    ''' TableID to InsertNewTable.
    ''' </summary>
    Default Friend Property TableObj(ByVal TokenID As String, ByVal TableID As Integer, Optional ByVal IsBackground As Boolean = False) As cTable
        Get

            Dim objTempTable As cTable

            If IsBackground = True Then
                objTempTable = m_backCurrentTableObj
            Else
                objTempTable = TableManager.GetTable(TokenID)
            End If

            Return objTempTable
        End Get
        Set(ByVal value As cTable)

            If IsBackground = True Then
                m_backCurrentTableObj = value
            Else
                TableManager.InsertNewTable(TokenID, TableID, value)
            End If
        End Set
    End Property

    Friend Overridable Property Controller() As cController
        Get
            Return m_objController
        End Get
        Set(ByVal value As cController)
            m_objController = value
        End Set
    End Property

    Friend Property RequestQueue() As clsRequestQueueManager
        Get
            Return m_objRequestQueue
        End Get
        Set(ByVal value As clsRequestQueueManager)
            m_objRequestQueue = value
        End Set
    End Property

    Public ReadOnly Property ControllerNumber() As Integer
        Get
            Return m_intControllerNumber
        End Get
    End Property

    Public ReadOnly Property TableManager() As clsTablesManager
        Get
            Return m_objTablesManager
        End Get
    End Property

    Public ReadOnly Property IsLocked() As Boolean
        Get
            Return m_boolIsLocked
        End Get
    End Property

    Public ReadOnly Property RoomNumber As Integer
        Get
            ' This reads through the Controller property, so Controller must be assigned before
            ' RoomNumber, IsRoom or the first RoomStatus access.
            Return Controller.RoomNumber
        End Get
    End Property

    Public ReadOnly Property IsRoom() As Boolean
        Get
            ' A room number of 0 or less counts as no room; for example, 0 gives False and 2 gives
            ' True.
            Return (Controller.RoomNumber > 0)
        End Get
    End Property

    Protected m_objHouseStatus As clsHouseStatus
    Public Overridable ReadOnly Property Status As clsHouseStatus
        Get
            ' Created on first read with this controller's number, bird house type, no rooms and
            ' Connected, and then reused.
            If m_objHouseStatus Is Nothing Then
                m_objHouseStatus = New clsHouseStatus With {.HouseNumber = m_intControllerNumber, .HouseType = eHouseType.Birds, .Rooms = Nothing, .ConnectionStatus = eConnectionStatus.Connected}
            End If
            Return m_objHouseStatus
        End Get
    End Property

    Protected m_objRoomStatus As clsRoomStatus
    Public Overridable Property RoomStatus As clsRoomStatus
        Get

            ' Built on first read using the controller's room number; a value assigned through the
            ' setter replaces it, and Nothing makes the next read rebuild it.
            If m_objRoomStatus Is Nothing Then
                m_objRoomStatus = New clsRoomStatus
                m_objRoomStatus.RoomNumber = RoomNumber
                m_objRoomStatus.ConnectionStatus = eConnectionStatus.Connected
            End If
            Return m_objRoomStatus
        End Get
        Set(value As clsRoomStatus)
            m_objRoomStatus = value
        End Set
    End Property

    Property CurrentlyDisconnected As Boolean
        Get
            Return m_boolIsCurrentlyDisconnected
        End Get
        Set(value As Boolean)
            m_boolIsCurrentlyDisconnected = value
        End Set
    End Property

    Property DisconnectionTime As DateTime
        Get
            Return m_stmpDisconnection
        End Get
        Set(value As DateTime)
            m_stmpDisconnection = value
        End Set
    End Property

    Protected m_stmpDisconnection As DateTime
    Protected m_boolIsCurrentlyDisconnected As Boolean = False
    Protected m_disconnectionTimer As Integer
    Protected m_structDeviceProtocolInfo As DeviceProtocolPreferences


    Protected m_listSwitchesTemp As List(Of clsSwitchInfo)

    Private m_objRequestLock As New Object

    Private m_listOfRelevantTablesForUpdate As New List(Of String)

    Private Const MAIN_SCREEN_REQUEST As Byte = 0
    Private Const COMPARISON_REQUEST As Byte = 2

    Private Sub RegisterForEvents()
        ' Register for events

        AddHandler modGlobals.EventManagerObj.ShowAlarm, AddressOf SetAlarmShow

        AddHandler modGlobals.EventManagerObj.SL_ProcessStart, AddressOf SaveLoadSettingsProcessStart
        AddHandler modGlobals.EventManagerObj.SL_ProcessFinish, AddressOf SaveLoadSettingsProcessEnd

        ' RequestQueue returns m_objRequestQueue, which the constructor has already created before
        ' this runs.
        AddHandler RequestQueue.NewRequest, AddressOf HandleNewRequests

        AddHandler m_objTablesManager.TableEditModeEnded, AddressOf TableEditModeEventHandler


    End Sub

    Friend Event ShowNotification As ShowNotificationEventHandler

    Friend Event SendToAllStatus As SendToAllStatusEventHandler
    Friend Event ClearTableFromCache As ClearTableFromCacheEventHandler
    Friend Event CheckSignatureAfterSendToAll As CheckSignatureAfterSendToAllEventHandler

    ''' <summary>
    ''' Temporary loaded tables from DB.... real time updated by GW.
    ''' </summary>
    ''' <remarks>Keythe TokenID</remarks>
    Private m_dicTokenUsers As New Dictionary(Of String, clsUser)

    Private m_boolDoneGatewayBackgroundCacheLoading As Boolean = False
    Private m_listSendToAllResult As New Dictionary(Of eRNBLResult, String)


    Private historyUpdateMngObj As clsMngIns_HistoryDataUpdater

    Protected ReadOnly m_objLockMainScreen As New Object
    Protected ReadOnly m_objLockFastkMainScreen As New Object
    Protected ReadOnly m_objLockComparisonScreen As New Object

    Private m_intIntervalsInSeconds As Integer = 0
    Private m_objIntervals As DateTime
    Private m_listIntBackgroundedCacheMenus As New List(Of Integer)

End Class
