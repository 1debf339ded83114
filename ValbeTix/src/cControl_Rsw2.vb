' Connects a single RSW2 controller to the shared cController framework: it reads that
' controller's main-screen, time and configuration tables and turns them into main-screen
' parameters, dashboard alarms, overview status and menu tables. ReceiveOnce or a successful
' main-screen read stores the feed-by-quantity and feed-cycle flags in fields, and
' CreateMenuFromTableObj later copies them onto each RSW2 table it prepares. Every controller time
' lookup reads a fresh ManagmentTime table, and each read first refreshes the preferences
' initiator with the controller's version numbers. History tables are prepared in
' CreateMenuFromTableObj and then loaded through the history manager in ReadTable, so those two
' calls must come in that order.
Imports DalnoMex

Public Class cControl_Rsw2
    Inherits cController

#Region "Protected Constant"
    Protected Const ALARM_MAINSCREEN_INDEX As Byte = 0
#End Region
#Region "Private members"
    ''' <summary>
    ''' Feed flags written by ReceiveOnce and by each successful main-screen read, and copied onto
    ''' RSW2 tables when their menu is built; until one of those reads succeeds they stay False.
    ''' </summary>
    Private m_boolFeed_By_Qty As Boolean
    Private m_boolFeed_Cycle As Boolean
    Private m_enumRSW2Type As RSW2_TYPES
    ''' <summary>
    ''' Created on first access to ExtendedControllerInfo and then reused for the life of this
    ''' controller.
    ''' </summary>
    Private m_objExtandControllerInfo As ExtandControllerInfo
#End Region


    ''' <summary>
    ''' The same message assembly object goes to the base controller and to the RSW2 preferences
    ''' initiator, which every table in this class is initialized with.
    ''' </summary>
    Public Sub New(ByVal _objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)

        m_objTablesPreferencesInitiator = New Rsw2TablesPreferencesInitiatorObj(_objCommincationMessageAssembly)
    End Sub

#Region "Properties"

    Protected Overrides ReadOnly Property MetadataType() As DataLoadingType
        Get
            Return DataLoadingType.NONE
        End Get
    End Property
    Public Overrides ReadOnly Property ExtendedControllerInfo As ExtandControllerInfo
        Get
            If m_objExtandControllerInfo Is Nothing Then
                m_objExtandControllerInfo = New ExtandControllerInfo()
            End If
            Return m_objExtandControllerInfo
        End Get
    End Property
    Public Overrides ReadOnly Property CTime As String
        Get
            Return GetControllerTime()
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Returns INVALID_TABLE_NAME for every menu, key and name passed in.
    ''' </summary>
    Public Overrides Function SetReferenceToRequestedControllerTable(ByVal MenuName As String, ByVal RequestedTableKey As String, ByVal RequestedTableName As String) As ReadWriteTablesStates

        Return ReadWriteTablesStates.INVALID_TABLE_NAME
    End Function

#Region "Main Screen related"

    ''' <summary>
    ''' The fast path never reads anything for this controller; all main-screen data comes from
    ''' ReadAndDisplayMainScreenData.
    ''' </summary>
    Public Overrides Function ReadAndDisplayFastMainScreenData(ByVal TableObj As SolnoLio.cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates

        Return DalnoMex.MainScreenTableReadProcessStates.NO_TABLE_READ_NEEDED
    End Function
    Public Overrides Function ReadAndDisplayMainScreenData(ByVal TableObj As SolnoLio.cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        'Control System Parameters Table

        Try
            ' A read failure and an exception during the read both give ERROR_IN_READ_MAIN_TABLE,
            ' while exceptions after a good read give ERROR_IN_PREPARING_MAIN_SCREEN_DATA, so
            ' callers can tell which stage failed.
            If Not ReadMainScreenTable() Then Return MainScreenTableReadProcessStates.ERROR_IN_READ_MAIN_TABLE
        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl-Rsw2", "ReadMainScreen", m_intControllerNumber, 0, ex.ToString(), 0, False, "", Nothing, 0, Nothing)
            Return MainScreenTableReadProcessStates.ERROR_IN_READ_MAIN_TABLE
        End Try

        Try
            ' Clearing first means a parameter that is not updated below shows no value from an
            ' earlier read.
            m_objMainScreenParametersManager.ResetAllParametersValues(m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Growth_Day, m_objMainScreen.Growth_Day, m_intControllerNumber)
            ' GetControllerTime reads its own table, so this is a second controller request on top
            ' of the main-screen read; on failure it supplies an empty string.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Time, GetControllerTime(), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.House_Mode, HouseBroodingMode, m_intControllerNumber)

            'Control System Silo 
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Rsw2Silo1, m_objMainScreen.Silo1, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Rsw2Silo2, m_objMainScreen.Silo2, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Rsw2DailyFeed1, m_objMainScreen.DailyFeed1, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Rsw2DailyFeed2, m_objMainScreen.DailyFeed2, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Rsw2Auger1, m_objMainScreen.Auger1, m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Rsw2Auger2, m_objMainScreen.Auger2, m_intControllerNumber)
            ' IIf returns an Object, so the feed keys get a boxed 1 or 0, not a Boolean.
            Dim objFeedCycle As Object = IIf(m_objMainScreen.Feed_Cycle, 1, 0)

            'this value represent only if we are in feeding mode. if m_objMainScreen.Feed_Cycle is FALSE it is not in feeding mode
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IsOnDailyFeed1, objFeedCycle, m_intControllerNumber)
            ' Both feed lines get the same value, because it comes from the single Feed_Cycle
            ' flag.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.IsOnDailyFeed2, objFeedCycle, m_intControllerNumber)

            'this value represent only if we are in FAN test mode. if ControlWork is FALSE it is not in FAN test mode
            Dim objControlWork As Object = IIf(m_objMainScreen.Net_Alarm.Global_Alarm_Status = Alarm_Status.Destructive, True, False)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.ControlSystemControlWork, objControlWork, m_intControllerNumber)

            LoadMainScreenParametersToGrid(TableObj, SelectedLanguage)

            ' The flags are cached only after the grid load succeeds, so menus built later match
            ' what the main screen last showed.
            m_boolFeed_By_Qty = m_objMainScreen.Feed_By_Qty
            m_boolFeed_Cycle = m_objMainScreen.Feed_Cycle

            Return MainScreenTableReadProcessStates.OK

        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl-Rsw2", "ReadMainScreen", m_intControllerNumber, 0, ex.ToString(), 0, False, "", Nothing, 0, Nothing)
            Return MainScreenTableReadProcessStates.ERROR_IN_PREPARING_MAIN_SCREEN_DATA
        End Try

    End Function
    ''' <summary>
    ''' Responsible to create the Dash Board over view parameters
    ''' </summary>
    ''' <param name="dataRow"></param>
    ''' <remarks></remarks>
    Public Overrides Sub FillDashboard_OverviewInfoInRow(ByRef dataRow As DataRow, ByRef Alarms As List(Of clsAlarm), ByVal listColumns As List(Of String), ByVal DashboardUnits As UnitsHolder)
        ' Fills only the Alarms list; dataRow, listColumns and DashboardUnits are not used here,
        ' and an exception is logged with controller number 0 and then swallowed.
        Try
            If Not m_objControllerAlarms Is Nothing Then

                ' AlarmString is indexed from 1: with three alarm IDs, i runs 0 to 2 and strings
                ' 1, 2 and 3 are read.
                For i = 0 To m_objControllerAlarms.AlarmsIDs.Count - 1
                    Dim strAlarmString As String = m_objControllerAlarms.AlarmString(i + 1)
                    Dim objAlarm As New clsAlarm(m_intControllerNumber, m_intGrowthDay, Nothing, True, strAlarmString)

                    Alarms.Add(objAlarm)
                Next
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl_Rsw2", "FillDashboard_OverviewInfoInRow", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
        End Try

    End Sub

    Public Overrides Function ExportOverviewStatus(ByVal SelectedLanguage As Lang) As clsOverviewStatus
        Dim objOverviewStatus As New clsOverviewStatus()
        objOverviewStatus.GrowthDay = m_intGrowthDay
        ' GetControllerTime returns an empty string when its read fails; the last time read is
        ' then kept. TryParse uses the current culture, so the formatted time must be in a form
        ' that culture accepts.
        Dim dtControllerTime As DateTime
        If DateTime.TryParse(GetControllerTime(), dtControllerTime) Then m_controllerTime = dtControllerTime
        ' Only year through minute are copied into structDT, so seconds are dropped from the
        ' overview time.
        Dim ControllerDT As New structDT
        ControllerDT.Year = ControllerTime.Year
        ControllerDT.Month = ControllerTime.Month
        ControllerDT.Day = ControllerTime.Day
        ControllerDT.Hour = ControllerTime.Hour
        ControllerDT.Minute = ControllerTime.Minute
        objOverviewStatus.ControllerDT = ControllerDT
        Return objOverviewStatus
    End Function

    Public Overrides ReadOnly Property HouseBroodingMode As Byte
        Get
            ' Passed as the House_Mode main-screen value in ReadAndDisplayMainScreenData.
            Return 5 'RSW2 BROODING MODE TEXT
        End Get
    End Property

    ''' <summary>
    ''' Maps each relay or dimmer main-screen key to a fixed group name; assigning by key overwrites
    ''' any earlier entry, so calling this more than once is harmless.
    ''' </summary>
    Public Overrides Sub SetGroupNameToDevices()
        'RELAY DEVICE TYPE GROUPS
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlHeatRelay) = "Heat"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlRadiantLowRelay) = "RadiantLow"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlRadiantHighRelay) = "RadiantHigh"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlTunnelFanRelay) = "TunnelFan"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlExhaustFanRelay) = "ExhaustFan"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlStirFanRelay) = "StirFan"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlCoolRelay) = "Cool"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlCoolPadRelay) = "CoolPad"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlFoggerRelay) = "Fogger"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlWaterFeedRelay) = "Water"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlFeedLowRelay) = "Feed"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlAugerLowRelay) = "Auger"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlWaterMainRelay) = "WaterMain"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlWaterBypassRelay) = "WaterBypass"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlWaterLineRelay) = "WaterLine"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlWaterOODRelay) = "WaterOnDemand"
        ' The relay key and the group name differ here, so a search for the key's name will not
        ' find this group.
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlWaterSrelay) = "S-Valve" 'BlowDown just for naming        
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlAtticLowRelay) = "AtticOpen" ': Attic door open
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlLightRelay) = "Light"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlExtraRelay) = "ExtraSystem"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlNestOpenRelay) = "NestOpen"

        'DIMMER DEVICE TYPE GROUPS
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ctrlDimmerRelay) = "LightDimmer"

    End Sub

    ''' <summary>
    ''' Reads the main-screen table and, only on NO_ERROR, copies the received data into the
    ''' object's fields with CopyData(READ); m_objMainScreen must already exist from
    ''' CreateMainScreenObject.
    ''' </summary>
    Protected Function ReadMainScreenTable() As Boolean

        Dim boolSuccess As Boolean = True
        ' The global ReloadProtocolConfig flag is passed into the read so the protocol
        ' configuration can be reloaded on this request.
        If m_objMainScreen.ReadMainScreen(m_intControllerNumber, modGlobals.config_set.comm_set.ReloadProtocolConfig) <> Communication.ProtocolError.NO_ERROR Then
            boolSuccess = False
        End If
        ' The reload flag is cleared whether or not the read succeeded, so a single reload request
        ' is used up by the first main-screen read that follows it.
        If modGlobals.config_set.comm_set.ReloadProtocolConfig Then
            modGlobals.config_set.comm_set.ReloadProtocolConfig = False
        End If
        If Not boolSuccess Then Return False
        m_objMainScreen.CopyData(DataDirection.READ)
        Return True
    End Function

    Public Overrides Sub CreateMainScreenObject()

        ' Until this runs, m_objMainScreen is Nothing and ReadMainScreenTable fails with an
        ' exception; IsMainScreenObjectCreated lets callers check first.
        m_objMainScreen = New RSW2_Tables.MainScreen()
    End Sub
    Public Overrides Function IsMainScreenObjectCreated() As Boolean

        Return Not (IsNothing(m_objMainScreen))
    End Function
#End Region

#Region "Handle Menu"
    ''' <summary>
    ''' The history path needs three things: a history request flagged by CreateMenuFromTableObj, a
    ''' table that is a history table, and a history manager. Any other table goes through the base
    ''' read.
    ''' </summary>
    Public Overrides Function ReadTable(ByVal TableObj As SolnoLio.cTable) As Boolean

        If (m_boolRequestForHistoryTable AndAlso TableObj.IsHistoryTable) And Not IsNothing(m_objHistoryDBManager) Then


            Call m_objHistoryDBManager.LoadHistoryTable()
            If m_objHistoryDBManager.ErrorExist Then
                ' Only the most recent history error is kept, as the last table error message.
                m_strLastTableError = m_objHistoryDBManager.Errors(m_objHistoryDBManager.Errors.Count - 1).ErrorDescription
                Return False
            End If

            Return True
        End If

        Return MyBase.ReadTable(TableObj)
    End Function
    ''' <summary>
    ''' Builds a table for display. The previous table's related objects are disposed first and the
    ''' history request flag is cleared, so a stale history request never reaches a non-history
    ''' table.
    ''' </summary>
    Protected Overrides Function CreateMenuFromTableObj(ByRef TableObj As SolnoLio.cTable, ByVal MenuID As Integer) As Boolean

        DalnoMex.Utilities.DisposeObject(_TableRelatedObjectList)
        If TableObj Is Nothing Then Return False
        m_boolRequestForHistoryTable = False
        m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName

        TableObj.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)

        Dim objRsw2Table As SolnoLio.cRSW2Table
        ' TryCast gives Nothing for tables that are not RSW2 tables, and those skip the feed
        ' flags.
        objRsw2Table = TryCast(TableObj, SolnoLio.cRSW2Table)
        If Not objRsw2Table Is Nothing Then
            objRsw2Table.IsFeedByQty = m_boolFeed_By_Qty
            objRsw2Table.IsFeedByCycle = m_boolFeed_Cycle
        End If

        PrepareToShowTable()

        ' Any table that reports IsHistoryTable must be a cHistoryTable, or the CType casts below
        ' throw InvalidCastException and nothing catches it here.
        If TableObj.IsHistoryTable And Not IsNothing(m_objHistoryDBManager) Then

            m_objHistoryDBManager.SetTable(TableObj, TableObj.TableName, TableObj.TableName)
            ' Set before the read process starts so that the next ReadTable call loads this table
            ' from the history manager.
            m_boolRequestForHistoryTable = True
            CType(TableObj, SolnoLio.cHistoryTable).StartReadProcess()
            CType(TableObj, SolnoLio.cHistoryTable).LogReadHistory = m_boolLogReadHistory
        End If
        Return True

    End Function
#End Region

    ''' <summary>
    ''' Creates and reads a new ManagmentTime table on every call and returns its formatted time. A
    ''' failed read, or an exception (which is logged), returns an empty string.
    ''' </summary>
    Private Function GetControllerTime() As String
        Dim objManagmentTime As New RSW2_Tables.ManagmentTime()
        Dim strFormatTime As String = String.Empty

        Try
            ' Refreshes the initiator's version numbers before the table is initialized with it.
            InitiateTablePreferences()
            objManagmentTime.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
            If objManagmentTime.ReadData(m_intControllerNumber, 0) Then
                objManagmentTime.CopyData(DataDirection.READ)
                strFormatTime = objManagmentTime.GetFormatedTime
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl_Rsw2", "GetControllerTime", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
        End Try

        Return strFormatTime
    End Function

    ''' <summary>
    ''' Loads the controller's configuration once. On success it sets the weight unit and the feed
    ''' flags; on failure m_boolLoadConfigProcessSucceded is False and the earlier values stay.
    ''' </summary>
    Public Overrides Sub ReceiveOnce()

        'load control system parameter table
        If m_intControllerVerMajor = 7 And m_intControllerVerMinor >= 3 Then
            Dim objReciveOnce As New RSW2_Tables.ReciveOnce()
            objReciveOnce.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
            m_boolLoadConfigProcessSucceded = objReciveOnce.ReadData(m_intControllerNumber, 0)
            If m_boolLoadConfigProcessSucceded Then
                objReciveOnce.CopyData(DataDirection.READ)
                ' The RSW2 type is read only in this branch; the older parameter table does not
                ' set it.
                m_enumRSW2Type = objReciveOnce.Type
                _WeightUnit = objReciveOnce.Unit
                ' Any nonzero value counts as enabled: a FeedQuantity of 2 gives True, and 0 gives
                ' False.
                m_boolFeed_By_Qty = objReciveOnce.FeedQuantity <> 0
                m_boolFeed_Cycle = objReciveOnce.FeedCycle <> 0
            End If
        Else
            Dim objControlSystemSPTable As New RSW2_Tables.ControlSystemParameter()
            objControlSystemSPTable.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
            m_boolLoadConfigProcessSucceded = objControlSystemSPTable.ReadData(m_intControllerNumber, 0)
            If m_boolLoadConfigProcessSucceded Then
                objControlSystemSPTable.CopyData(DataDirection.READ)
                _WeightUnit = objControlSystemSPTable.WeightUnit
                m_boolFeed_By_Qty = objControlSystemSPTable.FeedByQty <> 0
                m_boolFeed_Cycle = objControlSystemSPTable.FeedCycle <> 0
            End If
        End If

    End Sub


    ''' <summary>
    ''' Copies the controller's major, minor and revision numbers into the RSW2 initiator after the
    ''' base setup. An exception is logged and swallowed, so the initiator may keep older version
    ''' values.
    ''' </summary>
    Public Overrides Sub InitiateTablePreferences()
        Try
            MyBase.InitiateTablePreferences()
            m_objTablesPreferencesInitiator.ControllerVersionMinor = ControllerInfo.ControllerVersionMinor
            m_objTablesPreferencesInitiator.ControllerVersionMajor = ControllerInfo.ControllerVersionMajor
            m_objTablesPreferencesInitiator.ControllerVersionRevision = ControllerInfo.ControllerVersionRevision
        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl_Rsw2", "InitiateTablePreferences", m_intControllerNumber, 0, ex.ToString(), 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub
    ''' <summary>
    ''' The name under which this controller's table classes are looked up.
    ''' </summary>
    Public Overrides Function TablesAssemblyName() As String
        Return "RSW2_Tables"
    End Function

    ''' <summary>
    ''' Returns an empty string for every group id, whatever SetGroupNameToDevices mapped.
    ''' </summary>
    Public Overrides Function GetDeviceGroupName(GroupId As Byte) As String
        Return ""
    End Function
    ''' <summary>
    ''' Setpoint buttons are enabled for every table, including when no name is passed.
    ''' </summary>
    Protected Overrides Function EnableDisableTablesSetpointBtn(Optional ByVal SetPointTableName As String = "") As Boolean
        Return True
    End Function

    Public Overrides Sub InitControlerSpecailMembers()
    End Sub
    ''' <summary>
    ''' Sending tables to other controllers is reported as not implemented for every table.
    ''' </summary>
    Public Overrides Function ValidTOTransmitTableToOtherController(table As SolnoLio.cTable) As DalnoMex.SendToAllOptions
        Return DalnoMex.SendToAllOptions.NOT_IMPLEMENT
    End Function
    ''' <summary>
    ''' The preferences object handed to every RSW2 table at initialization. In this controller only
    ''' the three version fields are assigned, in InitiateTablePreferences.
    ''' </summary>
    Public Class Rsw2TablesPreferencesInitiatorObj
        Inherits SolnoLio.TablesPreferencesInitiator

        Public Sub New(_objCommincationMessageAssembly As Object)
            MyBase.New(_objCommincationMessageAssembly)
        End Sub

        Public ControllerType As Int16
        Public ControllerVersionMajor As Integer
        Public ControllerVersionMinor As Integer
        Public ControllerVersionRevision As Integer
        Public RSW2Feed_By_Qty As Boolean 'for control system parameters
        Public RSW2Feed_Cycle As Boolean 'for control system parameters
        Public RSW2Type As Byte 'For Main screen 
        Public Configurator As ControllerConfiguration.clsControllerConfiguratorManager
    End Class

End Class
