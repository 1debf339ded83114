' Declares the constants and member fields (communication managers, tasks, cancellation sources,
' stopwatches, search and ping state, and house and controller collections) that this part of the
' site class holds, with no methods.
Imports System.Threading
Imports System.Threading.Tasks
Imports ValbeTix.clsControllersManagerDictionary
Imports DalnoMex.DalnoMex
Imports DalnoMex.DalnoMex.MeasureFunctions
Imports DalnoMex.CompareHelper
Imports DalnoMex.ModbusFunctions
Imports System.Data.SqlClient
Imports VelvonoDigitalCommTable
Imports Newtonsoft.Json
Imports Irrigation
Imports System.Data.Entity
Imports ValbeTix.clsControllerGroupsManager

Partial Class clsSite
    Implements IDisposable

    ''' <summary>
    ''' These table and field names are plain strings, so a misspelling only shows up at run time,
    ''' not at compile time.
    ''' </summary>
    Private Const WEBDASH_HOUSENUMBER_FIELD As String = "House_Number"
    Private Const WEBDASH_ROOMNUMBER_FIELD As String = "Room_Number"
    Private Const WEBDASH_TABLENAME_HOUSES As String = "Houses"
    Private Const WEBDASH_TABLENAME_GLOBAL As String = "Global"
    Private Const WEBDASH_TABLENAME_ALARMS As String = "Alarms"
    Private Const WEBDASH_TABLENAME_UNITTYPES As String = "UnitTypes"


    ' ******** Constants ********
    Private Const Global_Folder_Availble_For_Writing_Files As String = "D:\WebApps\VELVONO\ValbeTix\"
    Private Const DB_MASTER_SIGNATURE_FILE_NAME As String = "MasterSignature.dat"


#Region "Members"
    ''' <summary>
    ''' At class level, Dim declares a Private field, the same as the Private members around it.
    ''' </summary>
    Dim m_structDeviceProtocolInfo As DalnoMex.DeviceProtocolPreferences


    Private m_objCommunication As Communication.CommunicationManager
    Private m_objTestCommunication As Communication.CommunicationManager

	Public LanguageControl As DalnoMex.MyCol
	Private m_objThread As Threading.Thread
	Private m_enumInterfaceConfiguration As eInterfaceConfiguration
	Private m_dtDataForGUI As DataTable
	Private m_dsDataForGUI As DataSet
	Private m_objRequestQueue As clsRequestQueueManager
	Private m_enumSearchMode As DalnoMex.SearchMode
	Private m_intHousesFound As Integer
    Private m_intHousesToSearch As Integer

    Private m_dicMgrsRoomsDashboardInProcess As Concurrent.ConcurrentDictionary(Of Int32, List(Of Int32)) 'Key is ControllerID

#End Region

#Region "Events"

#End Region

	''' <summary>
	''' The callback takes a Boolean, a String and an eSystemError, and returns nothing.
	''' </summary>
	Dim m_objConnectResultCallback As Action(Of Boolean, String, eSystemError)

	Private m_objGUIConfig As GUIConfig
	Private m_mainRequestTask As Task
	Private m_objWebAppsDataHandler As WebAppsDataHandler

	Private dicControllerManagers As clsMngIns_ControllersManagerDictionary


	Private m_backgroundScanThread As Threading.Thread
	Private m_backgroundScanThreadMethod As ThreadStart

	Private m_objRequestReturn As Object

#Region "MainScreen Data"

	Private m_listFailedInitControllers As List(Of Integer)
	Private m_dicHousesStatuses As Dictionary(Of Integer, clsHouseStatus) 'Key-Housenumber
	Private m_dtUnitTypes As DataTable

#End Region

#Region "Properties"

    Private m_intMainScreenRefreshIntervalInMs As Integer
    Private m_intFastMainScreenRefreshIntervalInMs As Integer
    Private m_mainScreenIdleStopper As Diagnostics.Stopwatch

    Private m_boolIsMainScreenIdle As Boolean

    Private m_objMainScreenIdleTask As Task



    ''' <summary>
    ''' Calling Cancel on this source signals every token taken from it.
    ''' </summary>
    Private m_objMainScreenRequestsManagerToken As CancellationTokenSource

#End Region

    Private m_FastMainScreenStopper As Stopwatch
    Private m_MainScreenStopper As Stopwatch

    Public Event RestartMainScreenProcess As RestartMainScreenProcessEventHandler

    ''' <summary>
    ''' Created along with the instance, so it starts as an empty list rather than Nothing.
    ''' </summary>
    Public m_listSuitableHouses As New List(Of Integer)

	''' <summary>
	''' The outer key is an Integer; each inner dictionary maps an eRNBLResult to a String.
	''' </summary>
	Private m_listValidationHouseFailed As New Dictionary(Of Integer, Dictionary(Of eRNBLResult, String))

	Private historyDataUpdaterManagerObj As clsMngIns_HistoryData

	Public IsBoomRunning As Boolean
	Public m_objBoomButtonCancelToken As CancellationTokenSource
	''' <summary>
	''' CancellationToken is a structure, so this field keeps the token it was given and does not
	''' follow a new source assigned to the field above.
	''' </summary>
	Public token As CancellationToken

    Private m_enumPingProcessState As DalnoMex.PingControllersStates
    Private m_enumSreachProcessState As DalnoMex.SearchProcessStates
    Private m_boolMapScanImage As Object
    ''' <summary>
    ''' Holds a LinkedListNode rather than a bare Integer, so code can step through Next and
    ''' Previous within its list.
    ''' </summary>
    Private m_intPingTargetControllerID As LinkedListNode(Of Integer)
    Private m_objSearchList As LinkedList(Of Integer)
    ''' <summary>
    ''' Short caps this count at 32767.
    ''' </summary>
    Private m_intCountControllersInReconnectState As Short
    Private m_objControllerInProcess As LinkedListNode(Of cController)
    Private m_boolStartMainScreenThread As Boolean
    Private m_strMainScreenStopReasone As String
    Private m_boolConnectionShutdown As Boolean
    ''' <summary>
    ''' A plain Object created with the instance, the kind used as a SyncLock target.
    ''' </summary>
    Private m_objListSync As New Object
    Private m_objPingInProccesList As New List(Of Integer)
    Private m_objBackMenuReadTask As Task
    Private m_objBackMenuReadCancelToken As CancellationTokenSource
    Private m_enumCacheState As InitCacheStates
    ''' <summary>
    ''' Despite the Int prefix this is a List(Of Integer), created empty.
    ''' </summary>
    Private m_intListCachedControllers As New List(Of Integer)

End Class
