' Manages one Smart controller: it reads the controller's configuration once, keeps it in fields,
' and gives it to each Smart table that is opened, and it also reads the main screen values into
' the dashboard. ReceiveOnce fills the Smart type, curve, device lists and relay counts. It stores
' them both in this class's fields and in the tables configurator. CreateMenuFromTableObj later
' copies the fields onto each cSmartTable, so ReceiveOnce must run first or the tables receive
' empty lists and default enum values. Main screen reads need CreateMainScreenObject and
' DefaultMainScreen to have run, since they use m_objMainScreen and
' m_objMainScreenParametersManager. History tables are read from the local DB once
' CreateMenuFromTableObj has flagged them.
Imports RNBLDBMngr
Imports DalnoMex
Imports SolnoLio
Imports Smart_Tables
Imports Communication

Public Class cControl_Smart
    Inherits cController

    Protected m_enumSmartType As SmartType
    Protected m_enumOriginalSmartType As SmartType
    Protected m_enumSmartCurve As Smart_Curve
    Protected m_enumIsHumEnable As YES_NO
    Protected m_enumSmartVentMode As SmartVentMode
    Protected m_enumTemp3Function As TemperatureSensor3Function
    Protected m_enumAllowNatural As YES_NO
    Protected Main_Screen As Smart_Tables.MainScreen
    ''' <summary>
    ''' Relay count per Smart type. ReceiveOnce replaces this reference with the list it read, and
    ''' tables and the configurator receive the same list.
    ''' </summary>
    Protected m_listIntNOFRelayForType As New SortedList(Of SmartType, Short)
    Protected m_boolIsTriac As Boolean
    Protected m_EnumTempUnit As TempUnits
    Protected m_EnumVarFanBy As VAR_FAN_BY
    Protected m_objExtandControllerInfo As ExtandControllerInfo
    Protected m_intListTotalDevicesInGroup As List(Of Integer)
    Protected m_enumListDevicesGroupIOType As List(Of enumIOType)
    Protected m_intListRelaysDevicesID As List(Of Integer)
    ''' <summary>
    ''' ReceiveOnce appends to this list one item per analog output function read, in the
    ''' controller's order.
    ''' </summary>
    Protected m_listEnumAnalogOutputsFunctions As New List(Of Analog_Outputs)
    ''' <summary>
    ''' Parallel to m_listEnumDeviceNumber: the entry at index i here belongs with the number at
    ''' index i there.
    ''' </summary>
    Protected m_listEnumDeviceId As New List(Of DevicesGroups)
    Protected m_listEnumDeviceNumber As New List(Of Short)
    Protected m_listDevices As New SortedList(Of SmartExtendedRelay, Short)
    Protected m_objDeviceManager As DeviceManager.clsIOTypeManager
    Private Const ALARM_MAINSCREEN_INDEX As Byte = 0
    Dim m_objOverviewStatusLock As Object
    Private CheckAnalog As Boolean


    ''' <summary>
    ''' The base constructor runs first, then the Smart-specific preferences initiator and
    ''' configurator are attached. Both are separate SmartTablesPreferencesInitiatorObj instances
    ''' built from the same message assembly.
    ''' </summary>
    Sub New(ByVal _objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)

        m_objTablesPreferencesInitiator = New SmartTablesPreferencesInitiatorObj(_objCommincationMessageAssembly)
        m_objDeviceManager = New DeviceManager.clsIOTypeManager
        ' Any configurator already held is disposed before it is replaced, so the earlier instance
        ' is not left undisposed.
        Utilities.DisposeObject(m_objTablesConfigurator)
        m_objTablesConfigurator = New SmartTablesPreferencesInitiatorObj(_objCommincationMessageAssembly)

    End Sub

    Public Overrides Sub InitControlerSpecailMembers()
    End Sub

    Public Property DeviceManager() As DeviceManager.clsIOTypeManager
        Get
            Return m_objDeviceManager
        End Get
        Set(ByVal value As DeviceManager.clsIOTypeManager)
            m_objDeviceManager = value
        End Set
    End Property


    Public Overrides ReadOnly Property HouseBroodingMode() As Byte
        Get
            ' Only YES_NO.Yes reports an empty house; No or any other value reports a flock house.
            If EmptyHouse = YES_NO.Yes Then
                Return HouseStatus.EmptyHouse
            Else
                Return HouseStatus.FlockHouse
            End If
        End Get
    End Property


    Protected Overrides ReadOnly Property MetadataType() As DataLoadingType
        Get
            Return DataLoadingType.BasicMetadata
        End Get
    End Property

    Public Overrides ReadOnly Property ExtendedControllerInfo() As ExtandControllerInfo
        Get
            ' Created on first access and then reused, so callers never get Nothing.
            If (IsNothing(m_objExtandControllerInfo)) Then
                m_objExtandControllerInfo = New ExtandControllerInfo
            End If
            Return m_objExtandControllerInfo
        End Get
    End Property

    Public Overrides Function SetReferenceToRequestedControllerTable(ByVal MenuName As String, ByVal RequestedTableKey As String, ByVal RequestedTableName As String) As ReadWriteTablesStates
        Return ReadWriteTablesStates.Nodata
    End Function

    Public Overrides Function ReadAndDisplayMainScreenData(ByVal TableObj As cTable, SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        ' If the read fails, nothing below runs, so the dashboard parameters keep their previous
        ' values and the grid is not reloaded.
        If Not ReadMainScreenTable() Then Return MainScreenTableReadProcessStates.ERROR_IN_READ_MAIN_TABLE
        ' The main screen's parameters (which the dashboard reads) get what the table decodes.
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Growth_Day, m_objMainScreen.Growth_Day, m_intControllerNumber)
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Average_Temperature, m_objMainScreen.AverageTemperature, m_intControllerNumber)
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Inside_Humidity, m_objMainScreen.Humidity, m_intControllerNumber)
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Daily_Water, m_objMainScreen.Water, m_intControllerNumber)
        ' Floor and room heater values depend on the Smart type that ReceiveOnce read, so with an
        ' unread type they are computed for the enum's default value.
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Floor_Heater, m_objMainScreen.Floor_Heat(m_enumSmartType), m_intControllerNumber)
        m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Room_Heater, m_objMainScreen.Room_Heat(m_enumSmartType), m_intControllerNumber)
        LoadMainScreenParametersToGrid(TableObj, SelectedLanguage)
        Return MainScreenTableReadProcessStates.ReadSucceeded
    End Function

    Public Overrides Function ReadAndDisplayFastMainScreenData(ByVal TableObj As cTable, SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        ' No fast read exists for this controller; it reports success without touching any data.
        Return MainScreenTableReadProcessStates.ReadSucceeded
    End Function


    Public Overrides Sub DefaultMainScreen(ByVal objMainScreenParametersManager As clsMainScreenParametersManager)
        m_objMainScreenParametersManager = objMainScreenParametersManager
    End Sub


    Public Overrides Sub CreateMainScreenObject()
        m_objMainScreen = New Smart_Tables.MainScreen
    End Sub

    Public Overrides Function IsMainScreenObjectCreated() As Boolean
        Return Not IsNothing(m_objMainScreen)
    End Function

    Public Overrides Function ExportOverviewStatus(SelectedLanguage As Lang) As clsOverviewStatus
        Dim objOverview As clsOverviewStatus

        objOverview = New clsOverviewStatus
        ' Only the growth day and the controller clock (to the minute, seconds dropped) are filled
        ' in; every other overview field keeps its default.
        objOverview.GrowthDay = CInt(m_objMainScreen.Growth_Day)
        objOverview.ControllerDT = New structDT With {.Year = ControllerTime.Year, .Month = ControllerTime.Month, .Day = ControllerTime.Day, .Hour = ControllerTime.Hour, .Minute = ControllerTime.Minute}

        Return objOverview
    End Function

    Public Overrides Sub FillDashboard_OverviewInfoInRow(ByRef dataRow As DataRow, ByRef Alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As UnitsHolder)
        Try


            If Not IsNothing(m_objControllerAlarms) Then
                ' Alarm strings are addressed from 1, so loop index 0 maps to AlarmString(1). With
                ' three alarm IDs, strings 1 to 3 are added to Alarms.
                For Alarm As Integer = 0 To m_objControllerAlarms.AlarmsIDs.Count - 1 Step 1
                    Dim strAlarmValue As String = m_objControllerAlarms.AlarmString(Alarm + 1)
                    Dim objAlarm As New clsAlarm(m_intControllerNumber, m_intGrowthDay, Nothing, True, strAlarmValue)
                    Alarms.Add(objAlarm)
                Next
            End If

        Catch ex As Exception
            ' Any exception is logged and swallowed, so alarms added before the failure stay in
            ' the list.
            Utilities.WriteErrorToFile("cControl_Smart", "FillDashboard_OverviewInfoInRow", 0, 0, ex.Message)
        End Try
    End Sub

    Protected Function ReadMainScreenTable() As Boolean

        Dim boolSuccess As Boolean = True
        ' The reload flag tells the read to reload the protocol configuration; it is passed before
        ' being cleared below.
        If m_objMainScreen.ReadMainScreen(m_intControllerNumber, config_set.comm_set.ReloadProtocolConfig) <> ProtocolError.NoError Then
            boolSuccess = False
        End If

        ' The flag is cleared whether or not the read succeeded, so a reload request is used up by
        ' a single attempt.
        If config_set.comm_set.ReloadProtocolConfig Then
            config_set.comm_set.ReloadProtocolConfig = False
        End If

        If Not boolSuccess Then
            Return False
        End If

        ' Raw protocol data is copied into the main screen's properties only after a successful
        ' read, so a failed read leaves the earlier values in place.
        m_objMainScreen.CopyData(DataDirection.Read)

        Return True
    End Function


    Public Overrides Function ReadTable(ByVal TableObj As cTable) As Boolean
        ' The local DB is used only when CreateMenuFromTableObj flagged this request as history,
        ' the table is a history table and a history manager exists; every other case uses the
        ' base read.
        If (m_boolRequestForHistoryTable AndAlso TableObj.IsHistoryTable) And Not IsNothing(m_objHistoryDBManager) Then
            ' Load table from local DB
            m_objHistoryDBManager.LoadHistoryTable()
            If m_objHistoryDBManager.ErrorExist Then
                ' Only the most recent error's description is kept as the table error.
                m_strLastTableError = m_objHistoryDBManager.Errors.Item(m_objHistoryDBManager.Errors.Count - 1).ErrorDescription
                Return False
            Else
                Return True
            End If
        Else
            Return MyBase.ReadTable(TableObj)
        End If
    End Function


    Protected Overrides Function CreateMenuFromTableObj(ByRef TableObj As cTable, MenuID As Integer) As Boolean
        ' The related-object list from the previous table is disposed before InitializeTable fills
        ' it for this one.
        Utilities.DisposeObject(_TableRelatedObjectList)
        If IsNothing(TableObj) Then
            Return False
        Else
            ' The history flag is cleared first, so a regular table opened after a history table
            ' is not read from the DB.
            m_boolRequestForHistoryTable = False
            m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName
            TableObj.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)
            ' Tables that are not cSmartTable get none of the Smart settings, but they still go
            ' through preparation and history setup.
            Dim objTableSmart As SolnoLio.cSmartTable = TryCast(TableObj, SolnoLio.cSmartTable)
            If Not IsNothing(objTableSmart) Then
                objTableSmart.SmartCurve = m_enumSmartCurve
                objTableSmart.Vent_Mode = m_enumSmartVentMode
                objTableSmart.VarFanBy = m_EnumVarFanBy
                objTableSmart.TemperatureSensor3Function = m_enumTemp3Function
                objTableSmart.Allow_Natural = m_enumAllowNatural
                objTableSmart.EmptyHouse = m_enumEmptyHouse
                objTableSmart.Is_HumEnable = m_enumIsHumEnable
                objTableSmart.NOFRelayForType = m_listIntNOFRelayForType
                objTableSmart.AnalogOutputsFunctions = m_listEnumAnalogOutputsFunctions
                objTableSmart.SmartDeviceId = m_listEnumDeviceId
                objTableSmart.SmartDeviceNum = m_listEnumDeviceNumber
                objTableSmart.DeviceManager = Me.DeviceManager()
                objTableSmart.Devices = m_listDevices
                objTableSmart.SmartType = m_enumSmartType
            End If
            PrepareToShowTable()
            ' History setup runs after PrepareToShowTable. It sets the flag that routes ReadTable
            ' to the local DB. A table reporting IsHistoryTable must be a cHistoryTable, or CType
            ' throws InvalidCastException.
            If TableObj.IsHistoryTable And Not IsNothing(m_objHistoryDBManager) Then
                m_objHistoryDBManager.SetTable(TableObj, TableObj.TableName, TableObj.TableName)
                m_boolRequestForHistoryTable = True
                CType(TableObj, cHistoryTable).StartReadProcess()
                CType(TableObj, cHistoryTable).LogReadHistory = m_boolLogReadHistory
            End If
            Return True
        End If
    End Function

    Public Overrides Sub ReceiveOnce()

        Try
            Dim newReceiveOnce As New Smart_Tables.ReceiveOnce

            newReceiveOnce.InitializeTable(m_objTablesPreferencesInitiator)

            ' The success flag is kept in a field, so callers can later see whether the
            ' configuration load worked.
            m_boolLoadConfigProcessSucceded = newReceiveOnce.ReadData(m_intControllerNumber)
            If m_boolLoadConfigProcessSucceded Then

                ' Values are copied out of the raw read before any property is used, so the
                ' assignments below see decoded data.
                newReceiveOnce.CopyData(DataDirection.Read)
                m_enumSmartType = newReceiveOnce.SmartType
                m_enumSmartCurve = newReceiveOnce.SmartCurve
                m_enumSmartVentMode = newReceiveOnce.VentMode
                m_enumTemp3Function = newReceiveOnce.TemperatureSensor3Function
                m_enumAllowNatural = newReceiveOnce.AllowNatural
                m_enumEmptyHouse = newReceiveOnce.EmptyHouse
                m_listIntNOFRelayForType = newReceiveOnce.NOFRelayForType
                m_EnumTempUnit = newReceiveOnce.TempUnitSetup
                m_EnumVarFanBy = newReceiveOnce.VarFanBy
                For B As Int32 = 0 To newReceiveOnce.AnalogOutputsFunctions.Count - 1 Step 1
                    ' Each analog output function is added both to the base array and to this
                    ' class's list. The configurator then gets an array snapshot of the whole base
                    ' array.
                    m_arrayObjAnalogOutput.Add(newReceiveOnce.AnalogOutputsFunctions(B))

                    m_listEnumAnalogOutputsFunctions.Add(newReceiveOnce.AnalogOutputsFunctions(B))
                Next
                m_objTablesConfigurator.AnalogOutputs = m_arrayObjAnalogOutput.ToArray()

                ' SmartDeviceNum is indexed with SmartDeviceId's positions, so it must be at least
                ' as long. If it is shorter, the exception is caught below and the load counts as
                ' failed.
                For B As Int32 = 0 To newReceiveOnce.SmartDeviceId.Count - 1 Step 1
                    m_listEnumDeviceId.Add(newReceiveOnce.SmartDeviceId(B))
                    m_listEnumDeviceNumber.Add(newReceiveOnce.SmartDeviceNum(B))

                Next
                m_intListTotalDevicesInGroup = newReceiveOnce.TotalDevicesInGroup
                m_enumListDevicesGroupIOType = newReceiveOnce.DevicesGroupIOType
                m_listDevices = newReceiveOnce.Devices

                ' The configurator gets the same configuration values, so tables built through it
                ' agree with those set up in CreateMenuFromTableObj.
                m_objTablesConfigurator.SmartType = newReceiveOnce.SmartType
                m_objTablesConfigurator.SmartCurve = newReceiveOnce.SmartCurve
                m_objTablesConfigurator.TemperatureSensor3Function = newReceiveOnce.TemperatureSensor3Function
                m_objTablesConfigurator.AllowNatural = newReceiveOnce.AllowNatural

                m_objTablesConfigurator.NOFRelayForType = newReceiveOnce.NOFRelayForType
                m_objTablesConfigurator.TemperatureUnit = newReceiveOnce.TempUnitSetup
                m_objTablesConfigurator.VarFanBy = newReceiveOnce.VarFanBy
                m_objTablesConfigurator.EmptyHouse = newReceiveOnce.EmptyHouse
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("SMART", "ReceiveOnce", m_intControllerNumber, 0, ex.ToString)
            ' On any exception the load is marked failed, even if part of the configuration was
            ' already stored in fields.
            m_boolLoadConfigProcessSucceded = False
        End Try

        ' Runs after success, failure and exceptions alike, so main screen table data is always
        ' initialised.
        InitMainScreenTableData()
    End Sub

    Public Overrides Sub InitiateTablePreferences()
        Try

            ' The base preferences are set up first; the Smart devices group manager and version
            ' numbers are added afterwards.
            MyBase.InitiateTablePreferences()

            ' The devices groups manager reads the ControllersDevicesGroups.db file from the
            ' application's DB folder for this controller type.
            m_objDevicesGroupsManager = New DevicesGroupsManager.cDevicesGroupsManager(m_enumControllerType, "", ControllerInfo, modConsts.DBFolder, "ControllersDevicesGroups.db", "")
            m_objTablesPreferencesInitiator.ControllerVersionMinor = ControllerInfo.ControllerVersionMinor
            m_objTablesPreferencesInitiator.ControllerVersionMajor = ControllerInfo.ControllerVersionMajor
            m_objTablesPreferencesInitiator.ControllerVersionRevision = ControllerInfo.ControllerVersionRevision

        Catch ex As Exception
            ' Exceptions are logged and not rethrown, so the caller continues with whatever was
            ' set up before the failure.
            Utilities.WriteErrorToFile("cControl_Rsw2", "InitiateTablePreferences", m_intControllerNumber, 0, ex.ToString)
        End Try

    End Sub

    Public Overrides Function TablesAssemblyName() As String
        Return "Smart_Tables"
    End Function

    Public Overrides Function GetDeviceGroupName(ByVal GroupId As Byte) As String
        ' GroupId is used directly to look up the group name, with no range check in this method.
        Return m_listStrDevicesGroupString.Item(GroupId)
    End Function

    Protected Overrides Function EnableDisableTablesSetpointBtn(Optional ByVal SetPointTableName As String = "") As Boolean
        ' The setpoint button is enabled for every table name, including the default empty one.
        Return True
    End Function

    Public Overrides Function ValidTOTransmitTableToOtherController(ByVal table As cTable) As SendToAllOptions
        ' Smart tables are never offered for transmission to other controllers.
        Return SendToAllOptions.NotRelevantGroup
    End Function


    ''' <summary>
    ''' Carries the Smart configuration read from the controller to the table assembly. Its
    ''' constructor only passes the message assembly to the base class, and all settings are public
    ''' fields that the controller assigns after construction.
    ''' </summary>
    Public Class SmartTablesPreferencesInitiatorObj
        Inherits TablesPreferencesInitiator

        Public DevicesGroupsManager As DevicesGroupsManager.cDevicesGroupsManager
        Public Configurator As ControllerConfiguration.clsControllerConfiguratorManager
        Private m_objProgramConfigData As SmartType
        Public SmartType As SmartType
        Public SmartTypeOriginal As SmartType
        Public SmartCurve As Smart_Curve
        Public SmartVentMode As SmartVentMode
        Public ControllerType As Short
        Public TemperatureSensor3Function As TemperatureSensor3Function
        Public AllowNatural As YES_NO
        Public EmptyHouse As Byte
        Public ControllerVersionMajor As Integer
        Public ControllerVersionMinor As Integer
        Public ControllerVersionRevision As Integer
        Public IsHumEnable As YES_NO
        Public NOFRelayForType As SortedList(Of SmartType, Short)
        Public AnalogOutputsFunctions As New List(Of Analog_Outputs)
        Public IsTriac As Boolean
        Public Temp_Unit As TempUnits
        Public VarFanBy As VAR_FAN_BY

        Sub New(ByVal _objCommincationMessageAssembly As Object)
            MyBase.New(_objCommincationMessageAssembly)
        End Sub
    End Class

End Class
