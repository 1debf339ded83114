' Loads a controller's menu layout, builds house-info records, transmits tables with retries, and
' tracks alarms read from the controller, as members of the partial cController class.
' LoadControllerLayout picks a layout family, builds the menu, rewrites its dynamic lists to match
' installed devices, and then wires the menu manager and table preferences. The alarm path runs
' ReadAlarmFromController, then CheckAlarm, which compares each new reading with the last one kept
' in m_objControllerAlarms. Debug structures hold settings for advancing growth day and mortality.
' EmptyController supplies neutral results for every abstract member.
Option Strict Off

Imports System.Xml.Serialization
Imports ValbeTix.ErrorEventArgs
Imports Newtonsoft.Json
Imports DalnoMex
Imports SolnoLio

Partial Public MustInherit Class cController

#Region "Structures"

    ''' <summary>
    ''' Bundles the growth-day and mortality debug settings, and builds each one through its copy
    ''' constructor from the values passed in.
    ''' </summary>
    Public Structure ForDebug
        Dim GrowthDay As DebugAdvanceGrowthDaySetting
        Dim Mortality As DebugAdvanceMortalitySetting

        Public Sub New(ByVal DebugGrowthDay As DebugAdvanceGrowthDaySetting, ByVal DebugMortality As DebugAdvanceMortalitySetting)
            GrowthDay = New DebugAdvanceGrowthDaySetting(DebugGrowthDay)
            Mortality = New DebugAdvanceMortalitySetting(DebugMortality)
        End Sub
    End Structure

    ''' <summary>
    ''' Growth-day advance settings. Fields are public, so callers read and write them directly.
    ''' </summary>
    Public Structure DebugAdvanceGrowthDaySetting

        Public m_boolAdvancedGrowthDayActive As Boolean
        Public m_intAdvanceResulotion As Integer
        Public m_intAdvanceGrowthDayLimit As Integer
        Public m_intAdvanceGrowthDayByCounter As Integer

        ''' <summary>
        ''' Counter defaults to -1 when the caller leaves it out.
        ''' </summary>
        Public Sub New(ByVal Activate As Boolean, ByVal AdvanceResulotion As Integer, ByVal Limit As Integer, Optional ByVal Counter As Integer = -1)
            m_boolAdvancedGrowthDayActive = Activate
            m_intAdvanceResulotion = AdvanceResulotion
            m_intAdvanceGrowthDayLimit = Limit
            m_intAdvanceGrowthDayByCounter = Counter
        End Sub

        Public Sub New(ByVal src As DebugAdvanceGrowthDaySetting)
            m_boolAdvancedGrowthDayActive = src.m_boolAdvancedGrowthDayActive
            m_intAdvanceResulotion = src.m_intAdvanceResulotion
            m_intAdvanceGrowthDayLimit = src.m_intAdvanceGrowthDayLimit
            m_intAdvanceGrowthDayByCounter = src.m_intAdvanceGrowthDayByCounter
        End Sub

        ''' <summary>
        ''' Overwrites this instance in place, unlike the copy constructor, which builds a new
        ''' value. Calling it on a copy held in a local or a ByVal parameter leaves the original
        ''' untouched, because this is a structure.
        ''' </summary>
        Public Sub Copy(ByVal src As DebugAdvanceGrowthDaySetting)
            m_boolAdvancedGrowthDayActive = src.m_boolAdvancedGrowthDayActive
            m_intAdvanceResulotion = src.m_intAdvanceResulotion
            m_intAdvanceGrowthDayLimit = src.m_intAdvanceGrowthDayLimit
            m_intAdvanceGrowthDayByCounter = src.m_intAdvanceGrowthDayByCounter
        End Sub
    End Structure

    ''' <summary>
    ''' Mortality advance settings, shaped like the growth-day structure but with a start point as
    ''' well as a limit.
    ''' </summary>
    Public Structure DebugAdvanceMortalitySetting
        Public m_boolAdvancedMortalityActive As Boolean
        Public m_intAdvanceResulotion As Integer
        Public m_intMortalityStartFrom As Integer
        Public m_intMortalityLimit As Integer

        ''' <summary>
        ''' Limit comes before StartFrom in the parameter list, even though the fields are stored in
        ''' the other order. StartFrom defaults to 100 when omitted.
        ''' </summary>
        Public Sub New(ByVal Activate As Boolean, ByVal AdvanceResulotion As Integer, ByVal Limit As Integer, Optional ByVal StartFrom As Integer = 100)
            m_boolAdvancedMortalityActive = Activate
            m_intAdvanceResulotion = AdvanceResulotion
            m_intMortalityStartFrom = StartFrom
            m_intMortalityLimit = Limit
        End Sub

        Public Sub New(ByVal src As DebugAdvanceMortalitySetting)
            m_boolAdvancedMortalityActive = src.m_boolAdvancedMortalityActive
            m_intAdvanceResulotion = src.m_intAdvanceResulotion
            m_intMortalityStartFrom = src.m_intMortalityStartFrom
            m_intMortalityLimit = src.m_intMortalityLimit
        End Sub

        Public Sub Copy(ByVal src As DebugAdvanceMortalitySetting)
            m_boolAdvancedMortalityActive = src.m_boolAdvancedMortalityActive
            m_intAdvanceResulotion = src.m_intAdvanceResulotion
            m_intMortalityStartFrom = src.m_intMortalityStartFrom
            m_intMortalityLimit = src.m_intMortalityLimit
        End Sub
    End Structure
#End Region

#Region "Properties"

    'Holds the Controller layout 
    'Holds the menu object for the current controller

#End Region

#Region "Classes functions"
    ''' <summary>
    ''' Handle the TransmitData function of a specific table.
    ''' </summary>
    ''' <param name="TableObj"></param>
    ''' <param name="HouseNumber"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overridable Function TransmitProcessDoTransmit(TableObj As cTable, HouseNumber As Integer) As Boolean
        ' True means the table failed to transmit, so the function returns True on failure and
        ' False on success.
        Dim boolTransError As Boolean = True
        Dim lAttempts As Integer = 3
        Dim boolTransmit As Boolean = True

        ' Tries at most three times. A success sets lAttempts to 0 and ends the loop at once. Each
        ' failure, whether thrown or returned as False, costs one attempt and is logged.
        While lAttempts > 0
            Try
                ' CByte throws OverflowException for house numbers outside 0 to 255. That
                ' exception is caught here and counted as a failed attempt.
                boolTransmit = TableObj.TransmitData(CByte(HouseNumber), 0)

            Catch ex As Exception
                boolTransmit = False
                ' The attempt number is 3 - lAttempts + 1, so with lAttempts at 3, 2 and 1 the log
                ' shows attempts 1, 2 and 3.
                Utilities.WriteErrorToFile("cController", "TransmitProcessDoTransmit", Me.ControlNumber, TableObj.TableCmd, "Table: " & TableObj.ToString() & "Failed:attempt # " & (3 - lAttempts + 1).ToString() & vbTab & ex.ToString)
            End Try

            If boolTransmit Then
                lAttempts = 0
                boolTransError = False
            Else
                Utilities.WriteErrorToFile("cController", "TransmitProcessDoTransmit", Me.ControlNumber, TableObj.TableCmd, "Table: " & TableObj.ToString() & vbTab & "Transmit failed attempt # " & (3 - lAttempts + 1).ToString())
                lAttempts -= 1
            End If
        End While

        Return boolTransError
    End Function

    Public Overridable Function LoadControllerLayout() As Boolean
        Try
            Dim deviceGroupsDictionary As New Dictionary(Of Integer, Dictionary(Of Integer, String))
            ' Starts as the real controller type and may be replaced by the layout family whose
            ' metadata files are loaded.
            Dim controlTypeString As ControllerType = m_enumControllerType

            ' The BC controller family uses the BC_3010 layout
            If m_enumControllerType > 1100 And m_enumControllerType < 1121 And m_intControllerMemoryVersion > 0 Then
                controlTypeString = ControllerType.BC_3010
                m_objControllerLayout = New clsControllerLayoutParser(m_enumControllerType, m_intControllerMemoryVersion, m_intControllerVerMajor, m_intControllerVerMinor, LevelControl, New IO.DirectoryInfo(modConsts.MetadataFolder), controlTypeString.ToString(), Me.MetadataType, deviceGroupsDictionary, IsRSW2Type, Nothing, AddressOf Me.IsTablesCanBeDispaly, AddressOf Me.BoxesNumber, m_boolIsFeedByQuantity, m_enumNaturalVentilation, m_objTablesPreferencesInitiator.Configurator, m_boolIsRestictedFeed)
            ElseIf controlTypeString = ControllerType.RSW2 OrElse controlTypeString = ControllerType.SMART OrElse controlTypeString = ControllerType.IRRIGATION Then ' RSW2 controller; Smart and Irrigation the same way, from the RSW2 layout files
                controlTypeString = ControllerType.RSW2
                m_objControllerLayout = New clsControllerLayoutParser(m_enumControllerType, m_intControllerMemoryVersion, m_intControllerVerMajor, m_intControllerVerMinor, Nothing, New IO.DirectoryInfo(modConsts.MetadataFolder), controlTypeString.ToString(), Me.MetadataType, deviceGroupsDictionary, IsRSW2Type, Nothing, AddressOf Me.IsTablesCanBeDispaly, AddressOf Me.BoxesNumber, m_boolIsFeedByQuantity, m_enumNaturalVentilation, m_objTablesPreferencesInitiator.Configurator, m_boolIsRestictedFeed)
            End If

            ' If neither branch above matched, any layout from an earlier call is reused. With no
            ' earlier layout, this access throws, and the catch returns False.
            m_objMenu = CType(m_objControllerLayout.ExportMenu, cMenu)
            If controlTypeString = ControllerType.RSW2 Then
                ChangeDynamicListIrrigation()
            Else
                ' Runs before the empty-menu check, so the dynamic lists are rewritten even on a
                ' menu that is then rejected.
                ChangeDynamicList()
            End If

            'Throw exception if couldn't build menu for the controller
            If m_objMenu.SubMenus.Count = 0 Then
                Throw New Exception("Couldn't build menu for the controller")
            End If

            ' The device-group dictionary that was handed to the parser is passed on to the
            ' preferences initiator, together with the table metadata.
            m_objTablesPreferencesInitiator.AllTablesMetadata = Me.MDTTable
            m_objTablesPreferencesInitiator.DeviceGroups = deviceGroupsDictionary

            If m_objMenu IsNot Nothing Then m_structControllerInfo.TheMenu = m_objMenu

            ' Built last, so it is created only after the menu has passed the check.
            m_objMenuManager = New clsMenuManager(m_objControllerLayout.ExportClassesDefinition)

            Return True
        Catch ex As Exception
            ' Any failure in loading is logged with only the exception message, and the function
            ' then returns False.
            Utilities.WriteErrorToFile("cController", "LoadControllerLayout", m_intControllerNumber, 0, String.Format("Couldn't load controller menu layout for controller #{0}:", m_intControllerNumber) & ex.Message)
        End Try

        Return False
    End Function

    ''' <summary>
    ''' Modifies DynamicListsTable according to current devices installed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub ChangeDynamicList()
        ' The installed counts decide how many list rows each placeholder expands into.
        Dim totalInstalledTreatmentExhaustFan As Integer = GetTotalInstalledDevicesForGroup("ExhaustFan")
        Dim totalInstalledTreatmentTunnelFan As Integer = GetTotalInstalledDevicesForGroup("TunnelFan")
        ' Only the first row whose ListName matches is found and later replaced. The lookup relies
        ' on late binding, since Option Strict is Off.
        Dim TreatmentExhaustFanListRow As DataRow = m_objMenu.DynamicListsTable.Rows.Cast(Of Object).FirstOrDefault(Function(column) column("ListName") = "TreatmentExhaustFanList")
        Dim TreatmentTunnelFanListRow As DataRow = m_objMenu.DynamicListsTable.Rows.Cast(Of Object).FirstOrDefault(Function(column) column("ListName") = "TreatmentTunnelFanList")
        Dim TreatmentExhaustFanListRowIndex As Integer
        Dim TreatmentTunnelFanListRowIndex As Integer
        Dim NewRow As DataRow

        ' Both conditions must hold. With no placeholder row, or with zero installed fans, the
        ' table stays as it is.
        If Not IsNothing(TreatmentExhaustFanListRow) AndAlso totalInstalledTreatmentExhaustFan <> 0 Then
            ' The index is taken before any rows are added. New rows go to the end of the table,
            ' so this index still points at the placeholder when RemoveAt runs.
            TreatmentExhaustFanListRowIndex = m_objMenu.DynamicListsTable.Rows.IndexOf(TreatmentExhaustFanListRow)
            ' For example, three installed exhaust fans append rows with Key 0, 1 and 2. Each
            ' Value is the device number connected at that index.
            For i As Integer = 0 To totalInstalledTreatmentExhaustFan - 1
                NewRow = m_objMenu.DynamicListsTable.NewRow
                NewRow("ListName") = "TreatmentExhaustFanList"
                NewRow("Key") = i
                NewRow("Value") = GetConnectedDeviceNumber("ExhaustFan", i)
                m_objMenu.DynamicListsTable.Rows.Add(NewRow)
            Next

            ' The placeholder is removed only after its replacements exist. Removing it shifts
            ' every later row up by one.
            m_objMenu.DynamicListsTable.Rows.RemoveAt(TreatmentExhaustFanListRowIndex)
        End If

        If Not IsNothing(TreatmentTunnelFanListRow) AndAlso totalInstalledTreatmentTunnelFan <> 0 Then
            ' IndexOf is called only after the exhaust-fan block has finished, so the index
            ' already reflects that block's removal. The two blocks must therefore keep this
            ' order.
            TreatmentTunnelFanListRowIndex = m_objMenu.DynamicListsTable.Rows.IndexOf(TreatmentTunnelFanListRow)
            For i As Integer = 0 To totalInstalledTreatmentTunnelFan - 1
                NewRow = m_objMenu.DynamicListsTable.NewRow
                NewRow("ListName") = "TreatmentTunnelFanList"
                NewRow("Key") = i
                NewRow("Value") = GetConnectedDeviceNumber("TunnelFan", i)
                m_objMenu.DynamicListsTable.Rows.Add(NewRow)
            Next

            m_objMenu.DynamicListsTable.Rows.RemoveAt(TreatmentTunnelFanListRowIndex)

        End If
    End Sub

    Public Sub ChangeDynamicListIrrigation()
    End Sub

    ''' <summary>
    ''' Saves the Device identifier in the relevant DeviceGroup table in the DB.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overridable Sub SaveDevicesDefintion()

    End Sub

    ''' <summary>
    ''' The manager must exist before its SaveHistoryDB method is handed to the preferences
    ''' initiator as a delegate.
    ''' </summary>
    Public Overridable Sub StartHistoryReaderManager()
        Dim boolIsHistoryDBManagerNeeded As Boolean = False
        m_objHistoryDBManager = New clsHistoryTableReadManager(Me, boolIsHistoryDBManagerNeeded)
        Utilities.WriteLoggerFile("cController", "StartHistoryReaderManager", m_intControllerNumber, 0, "start history", 0, True, False, "", False, False, "", True)
        ' Throws InvalidCastException if the initiator is not a TablesPreferencesInitiator.
        CType(m_objTablesPreferencesInitiator, TablesPreferencesInitiator).SaveHistoryTableDatabaseFunction = AddressOf m_objHistoryDBManager.SaveHistoryDB
    End Sub

    Public Overridable Sub SetReferenceToHistoryCommand(ByRef _TableObj As cTable, ByRef RequestedTableKey As String)

    End Sub

    Public Function CreateHouseInfoForCollect() As DataTable
        Dim HouseInfoTable As New DataTable
        ' Column names, matched by position with arrHouseInfoValues further down. Adding a field
        ' needs an entry at the same index in both arrays.
        Dim arrTempParReName() As String = New String() {"FarmName", "HouseName", "HouseNumber", "ControllerType", "ControllerVersion", "FlockNumber", "GrowthDay", "ScaleMode", "TemperatureUnits", "WeightUnits", "ConnectionType", "CollectDateAndTime"}
        Dim strControllerVersion As String
        Dim strFarmName As String
        Dim arrDataRow As DataRow
        Dim arrHouseInfoValues() As Object

        If m_strControllerVersion = "" Then
            ' Caches a zero-padded compact version when none is set. For example, 3, 5 and 2 give
            ' "030502".
            m_strControllerVersion = String.Format("{0:00}", m_intControllerVerMajor) & String.Format("{0:00}", m_intControllerVerMinor) & String.Format("{0:00}", m_intControllerVerRevision)
        End If

        'check flock number if needed
        CheckFlockNumber()

        'check scale mode if needed
        CheckScaleMode()

        ' The farm name is read from the global settings entry keyed by the BC_Gateway transport
        ' device.
        strFarmName = CStr(config_set.global_set(Utilities.TransportDevices.BC_Gateway))
        ' The display version uses the properties, so 3, 5 and 2 give "3.05r02", with no padding
        ' on the major part.
        strControllerVersion = CtrlVerMajor & "." & String.Format("{0:00}", CtrlVerMinor) & "r" & String.Format("{0:00}", CtrlVerRevision)
        arrHouseInfoValues = New Object() {strFarmName, m_strHouseName, m_intControllerNumber, m_enumControllerType.ToString, strControllerVersion, m_intFlockNumber, m_intGrowthDay, _ScaleMode, _TemperatureUnit.ToString(), _WeightUnit.ToString(), config_set.comm_set.conn_type.ToString(), Now.ToString}
        If HouseInfoTable Is Nothing Then
            HouseInfoTable = New DataTable("HouseDetails")
        End If
        HouseInfoTable.Clear()
        ' Every column is added untyped, so it holds strings, and each value is converted when
        ' assigned.
        For i As Integer = 0 To arrTempParReName.Length - 1
            HouseInfoTable.Columns.Add(arrTempParReName(i))
        Next
        arrDataRow = HouseInfoTable.NewRow
        For i As Integer = 0 To arrTempParReName.Length - 1
            arrDataRow(arrTempParReName(i)) = arrHouseInfoValues(i)
        Next
        Utilities.DisposeObject(arrTempParReName)
        HouseInfoTable.Rows.Add(arrDataRow)
        ' Returns a copy of the one-row table rather than the table built here.
        Return HouseInfoTable.Copy
    End Function

    ''' <summary>
    ''' Create a dictionary that holds the house info.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function CreateHouseInfo() As Dictionary(Of String, String)
        ' Keys are added with Add, so each key appears only once. Adding a key a second time would
        ' throw.
        Dim dicHouseInfo As New Dictionary(Of String, String)
        Dim strControllerVersion As String
        Dim ControllerTypeId As ControllerType

        If m_strControllerVersion = "" Then
            m_strControllerVersion = String.Format("{0:00}", m_intControllerVerMajor) & String.Format("{0:00}", m_intControllerVerMinor) & String.Format("{0:00}", m_intControllerVerRevision)
        End If

        Dim strFarmName As String = CStr(config_set.global_set(Utilities.TransportDevices.BC_Gateway))
        strControllerVersion = CtrlVerMajor & "." & String.Format("{0:00}", CtrlVerMinor) & "r" & String.Format("{0:00}", CtrlVerRevision)
        dicHouseInfo.Add("FarmName", strFarmName)
        dicHouseInfo.Add("ControllerType", m_enumControllerType.ToString)
        dicHouseInfo.Add("ControllerVersion", strControllerVersion)
        dicHouseInfo.Add("NumberOfRooms", "0")
        dicHouseInfo.Add("ExportDataVersion", "1")

        ' Maps the controller type to the numeric id to export. Types the cases do not list leave
        ' ControllerTypeId at the enum's default zero value.
        Select Case m_enumControllerType
            Case ControllerType.BC_3010
                ControllerTypeId = ControllerType.BC_3010

            ' This range is inclusive, 1100 to 1121, so it is wider than the range
            ' LoadControllerLayout uses for the BC_3010 layout.
            Case 1100 To 1121
                ControllerTypeId = ControllerType.BC_3010

            Case ControllerType.IS, ControllerType.IC, ControllerType.Tunnel, ControllerType.TEH, ControllerType.IntegratorA, ControllerType.Curtain, ControllerType.Tnz8
                ControllerTypeId = m_enumControllerType

            Case ControllerType.BC_6400
                ControllerTypeId = m_enumControllerType

            Case ControllerType.iChick, ControllerType.Eva
                ControllerTypeId = m_enumControllerType

            Case ControllerType.BC_8400
                ControllerTypeId = m_enumControllerType

            Case ControllerType.RSW2
                ControllerTypeId = m_enumControllerType

        End Select

        dicHouseInfo.Add("ControllerTypeId", CStr(ControllerTypeId))

        Return dicHouseInfo

    End Function

    Protected Overridable Function TableWithRelays(ByVal table As cTable) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' Check if the next table is setup table.
    ''' </summary>
    ''' <param name="table"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function TableWithSetup(ByVal table As cTable) As Boolean
        Return False
    End Function

    Public Overridable Function ReadMenusSignaturesFromController(ByRef Signatures As TablesSignatures) As Boolean
        Return False
    End Function

    Public Overridable Function ReadAlarmFromController(ByRef Alarms As cNetAlarm) As Boolean
        Dim boolRes As Boolean
        ' Owned by this method and disposed on every path: after success, after a failed read, and
        ' in the catch.
        Dim objNetAlarm As New NetAlarm
        Try
            objNetAlarm.InitializeTable(m_objTablesPreferencesInitiator)
            ' Reads from the controller number. Only after a good read are the table values copied
            ' out and passed to the caller's object.
            If objNetAlarm.ReadAlarm(m_intControllerNumber) Then
                objNetAlarm.CopyData(DataDirection.Read)
                ' Alarms must already be an instance. If it is Nothing, Copy throws, and the
                ' method returns False.
                Alarms.Copy(objNetAlarm.NetAlarm)

                Utilities.DisposeObject(objNetAlarm)

                boolRes = True
                ' Exit Try skips the failure lines below and goes straight to the Return with
                ' True.
                Exit Try

            End If

            Utilities.DisposeObject(objNetAlarm)

            boolRes = False
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "ReadAlarmFromController", m_intControllerNumber, 0, ex.ToString)
            Utilities.DisposeObject(objNetAlarm)

            boolRes = False
        End Try

        Return boolRes
    End Function

    ''' <summary>
    ''' Raises the Alarm event without a count. The log line is written only when
    ''' LogRequestsHandling is on.
    ''' </summary>
    Public Sub CheckActiveAlarm(ReceivedAlarms As PlatinumPro.ActiveAlarm)

        EventManagerObj.Raise_Event(clsEventsManager.Events.Alarm)

        Utilities.WriteLoggerFile("cController", "CheckActiveAlarm", Nothing, Nothing, "ShowAlarm was raised.", 0, config_set.DebugSet.LogRequestsHandling, False, "", False, False, "", False)

    End Sub

    Public Sub CheckAlarm(ReceivedAlarms As cNetAlarm)
        Try
            'Skip checking alarms if the house has no flock (Empty)
            If Utilities.IsACFamily(ControlType) And m_enumEmptyHouse = YES_NO.Yes Then

                EventManagerObj.Raise_Event(clsEventsManager.Events.Alarm, 0)

                Exit Try
            End If

            Utilities.WriteLoggerFile("cController", "CheckAlarm", m_intControllerNumber, 0, "Start Check Alarms", 0, config_set.DebugSet.LogAlarmProcess, False, "", False, False, "", False)

            ' we first check if pressure sensor failed
            If ReceivedAlarms.AlarmExist(PRESSURE_SENSOR_FAILED_CODE) Then
                m_enumPressureCardFailed = YES_NO.Yes
            End If

            ReceivedAlarms.SetAlarmID()

            'If the alarm mechanism is read for the first time
            If m_objControllerAlarms Is Nothing Then
                m_objControllerAlarms = New cNetAlarm
                Utilities.WriteLoggerFile("cController", "CheckAlarm", m_intControllerNumber, 0, "First Time Alarm Received", 0, config_set.DebugSet.LogAlarmProcess, False, "", False, False, "", False)
                m_objControllerAlarms.Copy(ReceivedAlarms)
                'If the Alarm Counter is bigger than 0 
                If ReceivedAlarms.AlarmCount > 0 Then
                    ' if some Alarm exists, I want to show pop-up dialog box with specific message
                    EventManagerObj.Raise_Event(clsEventsManager.Events.Alarm, ReceivedAlarms.AlarmCount)
                End If
                Exit Try
            Else
                ' Raises an event when the count grows, or when it drops to zero, so that an alarm
                ' display can clear. For example, a stored 2 against a received 3 raises with 3.
                If (m_objControllerAlarms.AlarmCount < ReceivedAlarms.AlarmCount) OrElse ReceivedAlarms.AlarmCount = 0 Then
                    ' if some Alarm exists, I want to show pop-up dialog box with specific message
                    EventManagerObj.Raise_Event(clsEventsManager.Events.Alarm, ReceivedAlarms.AlarmCount)
                    Utilities.WriteLoggerFile("cController", "CheckAlarm", m_intControllerNumber, 0, "Received Number of Alarm(" & ReceivedAlarms.AlarmCount.ToString & ") Is Different from Exist Number Of Alarms(" & m_objControllerAlarms.AlarmCount.ToString & ")", 0, config_set.DebugSet.LogAlarmProcess, False, "", False, False, "", False)
                Else
                    ' Counts are equal or lower here, so each received code is looked up in the
                    ' stored set. With stored {5,7} and received {5,9}, code 9 is new and raises
                    ' with count 2.
                    For i As Integer = 0 To ReceivedAlarms.AlarmCount - 1
                        Try
                            If Not ReceivedAlarmExit(ReceivedAlarms.Alarm(i)) Then
                                Utilities.WriteLoggerFile("cController", "CheckAlarm", m_intControllerNumber, 0, "New Alarm Received: " & ReceivedAlarms.AlarmString(i + 1), 0, config_set.DebugSet.LogAlarmProcess, False, "", False, False, "", False)
                                ' Setting i past the end stops the loop after the first new code.
                                ' The stored count is at least the received count here, so i then
                                ' exceeds the last index.
                                i = m_objControllerAlarms.AlarmCount + 1
                                ' if some Alarm exists, I want to show pop-up dialog box with specific message
                                EventManagerObj.Raise_Event(clsEventsManager.Events.Alarm, ReceivedAlarms.AlarmCount)
                            End If
                        Catch ex As Exception
                            ' A failing lookup, such as a code that does not fit in a Short, is
                            ' logged, and the loop moves on to the next code.
                            Utilities.WriteErrorToFile("cController", "CheckAlarm", 0, 0, ex.ToString)
                        End Try
                    Next
                End If
            End If

            ' The received set becomes the baseline for the next call on every path that reaches
            ' here. The first-time and empty-house exits skip this line.
            m_objControllerAlarms.Copy(ReceivedAlarms)
        Catch ex As Exception
            Utilities.WriteErrorToFile("cController", "CheckAlarm", m_intControllerNumber, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns True when the code is already among the stored alarms. It relies on
    ''' m_objControllerAlarms having been set by CheckAlarm.
    ''' </summary>
    Private Function ReceivedAlarmExit(AlarmCode As Integer)
        ' If the Alarm codes doesn't Exist in the alarm objects (In the new alarms Received)
        If Not m_objControllerAlarms.Alarm.Contains(CShort(AlarmCode)) Then
            Return False
        Else
            'return true if the alarm Exist 
            Return True
        End If
    End Function
#End Region

End Class


''' <summary>
''' A controller with no behaviour. Each override returns a neutral value such as NobodyHome,
''' illegal_command, zero, an empty string or no metadata.
''' </summary>
Public Class EmptyController
    Inherits cController

    Public Sub New()

    End Sub

    ''' <summary>
    ''' Passes the communication assembly object to the base constructor unchanged.
    ''' </summary>
    Public Sub New(_objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)

    End Sub

    Public Overrides Sub InitControlerSpecailMembers()

    End Sub

    Public Overrides Function ReadAndDisplayMainScreenData(ByVal TableObj As cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        Return MainScreenTableReadProcessStates.NobodyHome
    End Function

    Public Overrides Function ReadAndDisplayFastMainScreenData(ByVal TableObj As cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        Return MainScreenTableReadProcessStates.NobodyHome

    End Function

    Public Overrides Function SetReferenceToRequestedControllerTable(ByVal MenuName As String, ByVal RequestedTableKey As String, ByVal RequestedTableName As String) As ReadWriteTablesStates
        Return ReadWriteTablesStates.illegal_command
    End Function

    Public Overrides Function ValidTOTransmitTableToOtherController(ByVal table As cTable) As SendToAllOptions
        Return 0
    End Function

    Public Overrides Function TablesAssemblyName() As String
        Return ""
    End Function

    Public Overrides Function GetDeviceGroupName(GroupId As Byte) As String
        Return ""
    End Function

    Public Overrides Sub CreateMainScreenObject()

    End Sub

    ''' <summary>
    ''' Returns True while m_objMainScreen is Nothing. CreateMainScreenObject here does nothing, so
    ''' the value does not change.
    ''' </summary>
    Public Overrides Function IsMainScreenObjectCreated() As Boolean
        Return IsNothing(m_objMainScreen)

    End Function

    Protected Overrides ReadOnly Property MetadataType As DataLoadingType
        Get
            Return DataLoadingType.None
        End Get
    End Property
End Class


Partial Public MustInherit Class cController
    ''' <summary>
    ''' Pairs a table name with the list of objects tied to that table when its settings are saved.
    ''' </summary>
    Protected Structure TableRelatedObjectListForSaveSetting
        Dim TableName As String
        Dim _TableRelatedObjectList As List(Of Object)
    End Structure

End Class
