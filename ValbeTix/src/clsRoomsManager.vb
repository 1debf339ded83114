' Manages a set of room-level controller managers under one house controller and acts as a single
' controller towards callers. Requests that carry a room number are looked up in the sorted room
' dictionary and handed to that room's manager; a missing room is logged and gives Nothing or
' False. Events raised by each room are re-raised through this manager, so subscribers only attach
' here. Connection state is polled via CheckIfHouseIsDisconnect, which parses the rooms reply,
' updates each room's status and then rebuilds the house status list. Status must be read once
' before RefreshRoomsStatuses runs, because only the Status getter creates the house status
' object.
Imports System.Reflection
Imports DalnoMex.Utilities
Imports DalnoMex.Language
Imports Communication
Imports ValbeTix.Controller
Imports System.Xml.Linq
Imports System.Xml.XPath
Imports System.Xml
Imports GatewayCommObjects
Imports System.Linq
Imports AC2000_Broiler

Public Class clsRoomsManager
	Inherits clsControllerManager
       ''' <summary>
       ''' Room managers keyed by room number; being a SortedDictionary, every loop over Keys or
       ''' Values runs in ascending room-number order.
       ''' </summary>
       Private m_dicAvaliableRooms As SortedDictionary(Of Integer, clsControllerManager)

#Region " - Constructors - "
       ''' <summary>
       ''' Fills the inherited fields directly instead of calling a base constructor with arguments;
       ''' the room dictionary starts empty and is filled only through AddNewRoom.
       ''' </summary>
       Public Sub New(ControllerNumber As Integer, ByRef CommincationMessageAssembly As Object, DeviceInfo As DalnoMex.DeviceProtocolPreferences, InterfaceConfiguration As eInterfaceConfiguration)
           m_intControllerNumber = ControllerNumber
           m_objCommunication = CommincationMessageAssembly
           m_structDeviceProtocolInfo = DeviceInfo
           m_enumInterfaceConfiguration = InterfaceConfiguration

           m_dicAvaliableRooms = New SortedDictionary(Of Integer, clsControllerManager)

       End Sub

#End Region

#Region " - Properties - "

       ''' <summary>
       ''' Returns the live dictionary itself, so callers that add or remove entries here skip the
       ''' event wiring done by AddNewRoom and RemoveRoom.
       ''' </summary>
       Public ReadOnly Property Rooms As SortedDictionary(Of Integer, clsControllerManager)
           Get
               Return m_dicAvaliableRooms
           End Get
       End Property

       ''' <summary>
       ''' Creates the house status on first read as a connected pig house and fills its room list
       ''' from the current rooms. Later reads return the same object, so its room list changes only
       ''' when RefreshRoomsStatuses runs again.
       ''' </summary>
       Public Overrides ReadOnly Property Status As clsHouseStatus
           Get
               If m_objHouseStatus Is Nothing Then
                   m_objHouseStatus = New clsHouseStatus
                   m_objHouseStatus.HouseNumber = m_intControllerNumber
                   m_objHouseStatus.HouseType = eHouseType.Pigs
                   m_objHouseStatus.ConnectionStatus = eConnectionStatus.Connected
                   RefreshRoomsStatuses()
               End If
               Return m_objHouseStatus
           End Get
       End Property

#End Region

#Region " - Public Subs - "

#Region " - Communication - "

#Region " - Up - "

#Region " - Main - "
       Friend Overrides Sub GetMainScreen(Request As clsRNBLEngine.RNBLRequest)
           ' Holds the main-screen lock around the lookup and the data read, so concurrent
           ' requests for the main screen are handled one at a time.
           SyncLock m_objLockMainScreen
               ' Only the first request property is used to choose the room; an empty Properties
               ' collection makes First throw.
               Dim RoomNumber As Integer = Request.Properties.First.RoomNumber

               If Rooms.ContainsKey(RoomNumber) Then
                   Rooms(RoomNumber).Controller.IsOnMainScreen = True
                   ' Copies the house-level connection state onto the room controller before its
                   ' data is read, so the returned screen shows the house's state, not only the
                   ' room's.
                   Rooms(RoomNumber).Controller.UpdateConnectionStatusValue(Status.ConnectionStatus)
                   Dim XMLResponse As DataSet = Rooms(RoomNumber).Controller.MainScreenData
                   NotifyRequestApplicant(Request, eRNBLResult.GotMainScreen, MainScreenDataSet:=XMLResponse)
               Else
                   ' When the room is missing, the request applicant gets no notification at all;
                   ' only the log entry is written.
                   WriteErrorToFile("clsRoomsManager", "GetMainScreen", m_intControllerNumber, 0, String.Format("Room #{0} was not found under the controller.", RoomNumber), isLogEvent:=True)
               End If
           End SyncLock
       End Sub

#End Region

#Region " - Add - "
       Friend Overrides Function AddNewRequest(NewRequest As clsRNBLEngine.RNBLRequest) As String
           ' Routes by the room number in the first request property and returns whatever the room
           ' manager returns; Nothing means no such room.
           Dim RoomNumber As Integer = NewRequest.Properties.First.RoomNumber

           If Rooms.ContainsKey(RoomNumber) Then
               Return Rooms(RoomNumber).AddNewRequest(NewRequest)
           Else
               WriteErrorToFile("clsRoomsManager", "AddNewRequest", m_intControllerNumber, 0, String.Format("Room #{0} was not found under the controller.", NewRequest.Properties.First.RoomNumber), isLogEvent:=True)
               Return Nothing
           End If
       End Function
#End Region

#Region " - Checks - "

       ''' <summary>
       ''' The room number is passed on unchanged, so the room manager receives the same arguments
       ''' it would get if called directly.
       ''' </summary>
       Friend Overrides Function CheckValidation(TokenID As String, RoomNumber As Integer, MenuID As Integer, Value As Object, RowNumber As Short, ColumnNumber As Short, TableData As DataTable) As clsCheckValidationResult
           If Rooms.ContainsKey(RoomNumber) Then
               Return Rooms(RoomNumber).CheckValidation(TokenID, RoomNumber, MenuID, Value, RowNumber, ColumnNumber, TableData)
           Else
               WriteErrorToFile("clsRoomsManager", "CheckValidation", m_intControllerNumber, 0, String.Format("Room #{0} was not found under the controller.", RoomNumber), isLogEvent:=True)
               Return Nothing
           End If

       End Function

       ''' <summary>
       ''' Same routing as CheckValidation: a missing room is logged and Nothing is returned in
       ''' place of a min/max object.
       ''' </summary>
       Friend Overrides Function GetMinMaxValue(TokenID As String, RoomNumber As Integer, MenuID As Integer, RowNumber As Short, ColumnNumber As Short, TableData As DataTable, UserUnitSettings As Object) As clsNumricMinMaxValueObject
           If Rooms.ContainsKey(RoomNumber) Then
               Return Rooms(RoomNumber).GetMinMaxValue(TokenID, RoomNumber, MenuID, RowNumber, ColumnNumber, TableData, UserUnitSettings)
           Else
               WriteErrorToFile("clsRoomsManager", "GetMinMaxValue", m_intControllerNumber, 0, String.Format("Room #{0} was not found under the controller.", RoomNumber), isLogEvent:=True)
               Return Nothing
           End If
       End Function

#End Region

       Friend Overrides Sub LoadDashboard(HouseDashboardRow As DataRow, DashboardFields As List(Of String), WebDashboardCallback As clsControllerManager.DashboardLoadCallback, DashboardUnits As DalnoMex.UnitsHolder)
           ' Answers the dashboard callback at once with no data and False, using this manager's
           ' own controller and room numbers; the row, field list and units are not read.
           WebDashboardCallback.Invoke(ControllerNumber, RoomNumber, Nothing, Nothing, False)
       End Sub

#Region " - Lock - "
       ''' <summary>
       ''' Locking is forwarded to the room's manager; a missing room is only logged, so the caller
       ''' gets no sign that nothing was locked.
       ''' </summary>
       Friend Overrides Sub LockController(TokenID As String, RoomNumber As Integer, ClientLanguage As DalnoMex.Lang)
           If Rooms.ContainsKey(RoomNumber) Then
               Rooms(RoomNumber).LockController(TokenID, RoomNumber, ClientLanguage)
           Else
               WriteErrorToFile("clsRoomsManager", "LockController", m_intControllerNumber, 0, String.Format("Room #{0} was not found under the controller.", RoomNumber), isLogEvent:=True)
           End If
       End Sub

       ''' <summary>
       ''' Returns the room manager's result as is, or Nothing when the room number is not
       ''' registered.
       ''' </summary>
       Friend Overrides Function UnlockController(TokenID As String, RoomNumber As Integer, ClientLanguage As DalnoMex.Lang, User As clsUser) As Object
           If Rooms.ContainsKey(RoomNumber) Then
               Return Rooms(RoomNumber).UnlockController(TokenID, RoomNumber, ClientLanguage, User)
           Else
               WriteErrorToFile("clsRoomsManager", "UnlockController", m_intControllerNumber, 0, String.Format("Room #{0} was not found under the controller.", RoomNumber), isLogEvent:=True)
               Return Nothing
           End If
       End Function

       ''' <summary>
       ''' Returns False for an unknown room, the same value a refused lock would give, so callers
       ''' cannot tell the two apart from the result.
       ''' </summary>
       Friend Overrides Function LockTable(TokenID As String, RoomNumber As Integer, MenuID As Integer) As Boolean
           If Rooms.ContainsKey(RoomNumber) Then
               Return Rooms(RoomNumber).LockTable(TokenID, RoomNumber, MenuID)
           Else
               WriteErrorToFile("clsRoomsManager", "LockTable", m_intControllerNumber, 0, String.Format("Room #{0} was not found under the controller.", RoomNumber), isLogEvent:=True)
               Return False
           End If
       End Function

       ''' <summary>
       ''' Unlocking an unknown room is logged and otherwise ignored.
       ''' </summary>
       Friend Overrides Sub UnlockTable(TokenID As String, RoomNumber As Integer, MenuID As Integer)
           If Rooms.ContainsKey(RoomNumber) Then
               Rooms(RoomNumber).UnlockTable(TokenID, RoomNumber, MenuID)
           Else
               WriteErrorToFile("clsRoomsManager", "UnlockTable", m_intControllerNumber, 0, String.Format("Room #{0} was not found under the controller.", RoomNumber), isLogEvent:=True)
           End If
       End Sub

#End Region

#End Region

#Region " - Down - "

#Region " - Main - "
	''' <summary>
	''' Passes the same cancellation token to each room in room-number order; rooms run one after
	''' another, not in parallel.
	''' </summary>
	Public Overrides Sub ProcessRequestMainScreen(token As System.Threading.CancellationToken)
		For Each Room As clsControllerManager In Rooms.Values
               Room.ProcessRequestMainScreen(token)
           Next
       End Sub

#End Region

#End Region

#Region " - Controller Manager - "
       ''' <summary>
       ''' Starts each room's background cache process, whatever that room's connection state is.
       ''' </summary>
       Public Overrides Sub InitBackgroundControllerCacheProcess()
           For Each room As clsControllerManager In Rooms.Values
               room.InitBackgroundControllerCacheProcess()
           Next
       End Sub

       ''' <summary>
       ''' Unlike InitBackgroundControllerCacheProcess, only rooms whose status reads Connected are
       ''' asked to build their cache; the list is passed by reference so each room can add to it.
       ''' </summary>
       Public Overrides Sub InitControllerCache(ByRef ListHousesCached As List(Of Integer))
           For Each room As clsControllerManager In Rooms.Values
               If room.Status.ConnectionStatus = eConnectionStatus.Connected Then
                   room.InitControllerCache(ListHousesCached)
               End If
           Next
       End Sub

       ''' <summary>
       ''' Returns this manager's room status object itself; RefreshRoomsStatuses calls this on each
       ''' room to build the house list.
       ''' </summary>
       Protected Overridable Function GetRoomStatus() As clsRoomStatus
           Return Me.RoomStatus
       End Function

       ''' <summary>
       ''' Copies only average temperature, siren status and alerts; connection state and the other
       ''' fields of the current status are kept.
       ''' </summary>
       Protected Overridable Sub UpdateRoomStatus(NewStatus As clsRoomStatus)

           RoomStatus.AvgTemperature = NewStatus.AvgTemperature
           RoomStatus.SirenStatus = NewStatus.SirenStatus
           RoomStatus.Alerts = NewStatus.Alerts
       End Sub

	''' <summary>
	''' Builds a fresh status with one entry per room, stores it for the applicant and notifies,
	''' then separately reads alarms if any room reported them. The two Try blocks keep an
	''' alarm-reading failure from changing the result the applicant already received.
	''' </summary>
	Friend Overrides Sub GetControllerStatus(Request As clsRNBLEngine.RNBLRequest)
		Dim ControllerStatus As New clsControllerStatus
		Dim hasAlarms As Boolean = False
		Try
			If ControllerStatus.Rooms Is Nothing Then
				ControllerStatus.Rooms = New List(Of clsRoomStatus)
			Else
				ControllerStatus.Rooms.Clear()
			End If
			' Walks rooms by index in ascending room-number order, so the Nth status entry belongs
			' to the Nth smallest room number.
			For i As Integer = 0 To Rooms.Keys.Count - 1
				Dim Room As clsControllerManager = Rooms.Values(i)
				Dim roomStat As New clsRoomStatus
				roomStat.GrowthDay = Room.Controller.GrowthDay
				roomStat.Time = Room.Controller.ControllerTime
				roomStat.HouseMode = CType(Room.Controller.HouseBroodingMode, eHouseBroodingMode)
				ControllerStatus.Rooms.Add(roomStat)

				' Once one room reports alarms, the AndAlso stops further checks; a single alarmed
				' room is enough to trigger the alarm read below.
				Dim controlGeneric As cControl_Generic = CType(Room.Controller, cControl_Generic)
				If Not controlGeneric Is Nothing AndAlso hasAlarms = False Then
					hasAlarms = controlGeneric.IsAlarmsExist
				End If

               Next

               ' The status travels to the applicant through the shared request-return field
               ' rather than as a notification argument.
               m_objRequestReturn = ControllerStatus
               NotifyRequestApplicant(Request, eRNBLResult.GotMainScreen)

		Catch ex As Exception
			WriteErrorToFile("clsRoomsManager", "GetControllerStatus", m_intControllerNumber, 0, "Error getting current controller status: " & ex.ToString())
               NotifyRequestApplicant(Request, eRNBLResult.FailedGettingStatus)
           End Try

		Try
			' Reached even after a failure in the first block; hasAlarms then holds whatever was
			' found before the exception.
			If hasAlarms = True Then
				ReadAndDisplayRoomsAlarms(Request.ClientLanguage)
			End If
		Catch ex As Exception
			WriteErrorToFile("clsRoomsManager", "GetControllerStatus", m_intControllerNumber, 0, "Error background reading of controller's alarms: " & ex.ToString())
		End Try
	End Sub

	Protected Sub ReadAndDisplayRoomsAlarms(ClientLanguage As DalnoMex.Lang)
		' Reads active alarms for the whole controller in one message, groups them by room number
		' and raises AlarmsChanged once per registered room that has alarms. In offline mode the
		' reply comes from a saved XML file instead of the communication layer.
		Dim togetherXmlResponse As XElement = New XElement("XMLRequest")
		Dim tmpDic As New Dictionary(Of Integer, List(Of AlarmData))
		If Controller.IsOfflineMode Then
			togetherXmlResponse = XElement.Load($"{XMLFolder}{ControllerNumber}\{RoomNumber}\{config_set.comm_set.XMLActiveAlarmsRequestName}.xml")
		Else
			CType(m_objCommunication.MessageAssembly, Communication.MessageAssembly).ReadMessage(togetherXmlResponse, ControllerNumber, 0, 0, config_set.comm_set.XMLActiveAlarmsRequestName)
		End If

		If Not togetherXmlResponse Is Nothing Then
			' Keeps only entities named after the active-alarms request whose ID parses above
			' zero; an ID that is not an integer makes Integer.Parse throw and ends the whole
			' read.
			Dim entityNodes() As XElement = togetherXmlResponse.XPathSelectElements("//Entity").Where(Function(node) node.Attribute("name").Value = config_set.comm_set.XMLActiveAlarmsRequestName AndAlso Integer.Parse(node.Attribute("ID").Value) > 0).ToArray()
			For i As Integer = 0 To entityNodes.Count() - 1
				' A room number of 0 is kept when the entity has no AlarmRoom property, so such
				' alarms are grouped under key 0.
				Dim tmpRoomNumber As Integer = 0
				Dim Alarm As New AlarmData
				Dim propertyNodes As XElement() = entityNodes(i).XPathSelectElements("Properties/Property").ToArray()
				For e As Integer = 0 To propertyNodes.Count() - 1
					Select Case propertyNodes(e).Attribute("name").Value
						Case "AlarmRoom"
							tmpRoomNumber = CInt(propertyNodes(e).Attribute("value").Value)
						Case "AlarmCode"
							Alarm.m_strAlarmMsg = GetAlarmMessage(CInt(propertyNodes(e).Attribute("value").Value), False)
						Case "AlarmTime"
							' A time value of 0 is skipped, leaving hour and minute at their
							' defaults. Otherwise the converted time text is split on colons and
							' its first two parts become hour and minute; for a time printed as
							' 14:05:00 that gives hour 14, minute 5.
							If CDbl(propertyNodes(e).Attribute("value").Value) <> 0 Then
								Dim temp() As String = FromDosTimeFormatToTime(CLng(propertyNodes(e).Attribute("value").Value)).ToString().Split(":")
								Alarm.m_objAlarmDT.Hour = CInt(temp(0))
								Alarm.m_objAlarmDT.Minute = CInt(temp(1))
							End If
						Case "AlarmDate"
							Dim dt As DateTime = FromIntToDate_DosFormat(propertyNodes(e).Attribute("value").Value)
							Alarm.m_objAlarmDT.Year = dt.Year
							Alarm.m_objAlarmDT.Month = dt.Month
							Alarm.m_objAlarmDT.Day = dt.Day
						Case "AlarmStatus"
							' Only a value equal to 1 marks the alarm active; any other number
							' leaves it inactive.
							Alarm.IsActive = IIf(CDbl(propertyNodes(e).Attribute("value").Value) = 1, True, False)
					End Select
				Next

				' Groups alarms by room, creating the list on the first alarm seen for that room.
				If tmpDic.ContainsKey(tmpRoomNumber) = False Then
					tmpDic.Add(tmpRoomNumber, New List(Of AlarmData))
				End If
				tmpDic(tmpRoomNumber).Add(Alarm)
			Next

			' Alarms grouped under room numbers not in the dictionary are dropped, and rooms with
			' no alarms get no event, so their earlier alarm list is not cleared here.
			For Each room In Rooms.Values
				If tmpDic.ContainsKey(room.RoomNumber) Then
					OnAlarmsChanged(m_intControllerNumber, room.RoomNumber, tmpDic(room.RoomNumber))
				End If
			Next
		Else
			WriteErrorToFile("clsRoomsManager", "ReadAndDisplayRoomsAlarms", m_intControllerNumber, 0, "Failed reading controller's room's alarms.", isLogEvent:=False)
		End If
	End Sub

	Public Overrides Sub CheckIfHouseIsDisconnect()
		' Polls the rooms list and moves the house to Disconnected only after failures have lasted
		' PingDisconnectionInSeconds. For a limit of 30, the first failed poll at 0 s stamps the
		' time, a failure at 20 s changes nothing, and a failure at 31 s marks the house and each
		' room status Disconnected. One successful poll sets Connected and clears the timer.
		Dim XMLResponse As XElement = New XElement("XMLRequest")
		If Controller.IsOfflineMode Then
			XMLResponse = XElement.Load($"{XMLFolder}/{ControllerNumber}/{config_set.comm_set.XMLRoomsRequestName}.xml")
		Else
			m_objCommunication.GetRooms(XMLResponse, ControllerNumber, config_set.comm_set.XMLRoomsRequestName)
		End If

		' A successful parse also updates each room's own connection state and rebuilds the house
		' room list before this branch runs.
		If (CheckIsRoomsManagerConnected(XMLResponse) = True) Then
			Status.ConnectionStatus = eConnectionStatus.Connected
               m_boolIsCurrentlyDisconnected = False
           Else
			If Status.ConnectionStatus <> eConnectionStatus.Disconnected Then 'not overview !!!
				' The first failed poll only records when the failure began; the house status is
				' unchanged until a later poll finds the time limit passed.
				If m_boolIsCurrentlyDisconnected = False Then
                       m_boolIsCurrentlyDisconnected = True
                       m_stmpDisconnection = Date.Now
                   Else
					If (Date.Now - m_stmpDisconnection).TotalSeconds >= config_set.comm_set.PingDisconnectionInSeconds AndAlso
				Status.ConnectionStatus <> eConnectionStatus.Disconnected Then
						Status.ConnectionStatus = eConnectionStatus.Disconnected
						' Marks each entry in the house room list as well, so room statuses match
						' the house once the house is declared disconnected.
						Status.Rooms.ForEach(Sub(room) room.ConnectionStatus = eConnectionStatus.Disconnected)
                           WriteLoggerFile("clsControllerManager", "CheckPingAndGetStatus", m_intControllerNumber, 0, String.Format("Controller has been marked disconnected due to lack of communication."))
					End If
				End If
			End If
           End If

       End Sub

       ''' <summary>
       ''' Returns True only when the reply says Success and the entry whose model type matches this
       ''' controller has DeviceStatus 3. Other entries are matched to rooms by DeviceAddress and
       ''' update that room's connection state with the same delayed-disconnect rule as the house.
       ''' With no matching controller entry the result stays at its default of False.
       ''' </summary>
       Private Function CheckIsRoomsManagerConnected(XMLResponse As XElement) As Boolean

           Try
               If XMLResponse.Attribute("Result").Value = "Success" Then
                   ' Looks only at Entity elements nested inside another Entity and named after
                   ' the rooms request; the first match is deserialized and its child entities are
                   ' read.
                   Dim childs As IEnumerable(Of XElement) = From el In XMLResponse.Descendants(XName.Get("Entity", "")).Descendants(XName.Get("Entity", ""))
                                                            Where el.Attribute("name").Value = config_set.comm_set.XMLRoomsRequestName
                                                            Select el

                   If Not childs Is Nothing AndAlso childs.Count > 0 Then
                       Dim serialized As New Xml.Serialization.XmlSerializer(GetType(Entity))
                       Dim entitys As Entity = serialized.Deserialize(childs.First().CreateReader())
                       For Each e In entitys.Entities
                           Try
                               Dim xmlController As New DalnoMex.cXMLController
                               ' Copies each reply property onto the public property of the same
                               ' name by reflection; properties with no match in the reply keep
                               ' their defaults.
                               For Each p As PropertyInfo In GetType(DalnoMex.cXMLController).GetProperties()
                                   Dim prop As [Property] = e.Properties.FirstOrDefault(Function(x) x.Name = p.Name)
                                   If Not prop Is Nothing Then
                                       If p.PropertyType.IsEnum Then
                                           ' Enum values are upper-cased before parsing, so a
                                           ' reply value must match an enum member name in upper
                                           ' case.
                                           p.SetValue(xmlController, [Enum].Parse(p.PropertyType, prop.Value.ToUpper()))
                                       Else
                                           Select Case Type.GetTypeCode(p.PropertyType)
                                               Case TypeCode.Byte
                                                   p.SetValue(xmlController, Convert.ToByte(prop.Value))
                                               Case TypeCode.Decimal
                                                   p.SetValue(xmlController, Convert.ToDecimal(prop.Value))
                                               Case TypeCode.Double
                                                   p.SetValue(xmlController, Convert.ToDouble(prop.Value))
                                               Case TypeCode.Int16
                                                   p.SetValue(xmlController, Convert.ToInt16(prop.Value))
                                               Case TypeCode.Int32
                                                   p.SetValue(xmlController, Convert.ToInt32(prop.Value))
                                               Case TypeCode.Int64
                                                   p.SetValue(xmlController, Convert.ToInt64(prop.Value))
                                               Case TypeCode.Single
                                                   p.SetValue(xmlController, Convert.ToSingle(prop.Value))
                                               Case Else
                                                   ' Types not listed above, such as String, take the
                                                   ' raw text; a non-string type reaching here makes
                                                   ' SetValue throw, which the per-entry Try catches.
                                                   p.SetValue(xmlController, prop.Value)
                                           End Select
                                       End If
                                   End If
                               Next

                               ' The entry describing the rooms manager itself decides this
                               ' method's return value; entries for rooms only update room state.
                               If xmlController.DeviceModelType = Controller.ControlType Then
                                   CheckIsRoomsManagerConnected = (xmlController.DeviceStatus = 3)
                               Else
                                   ' The device address is used as the room number; devices with
                                   ' no registered room are skipped silently.
                                   If Rooms.ContainsKey(xmlController.DeviceAddress) Then
                                       Dim Room = Rooms(xmlController.DeviceAddress)
                                       If xmlController.DeviceStatus = 3 Then
                                           Room.CurrentlyDisconnected = False
                                           Room.RoomStatus.ConnectionStatus = eConnectionStatus.Connected
                                       Else
                                           'controller has lost communication with rooms manager - mark the house as disconnected
                                           If Room.CurrentlyDisconnected = False Then
                                               Room.CurrentlyDisconnected = True
                                               Room.DisconnectionTime = Date.Now
                                           End If
                                           ' Repeats the house rule per room: the room is marked
                                           ' Disconnected only after its failure has lasted
                                           ' PingDisconnectionInSeconds, and the log line is
                                           ' written once, on that change.
                                           If (Date.Now - Room.DisconnectionTime).TotalSeconds >= config_set.comm_set.PingDisconnectionInSeconds AndAlso
                                           Room.RoomStatus.ConnectionStatus <> eConnectionStatus.Disconnected Then
                                               Room.RoomStatus.ConnectionStatus = eConnectionStatus.Disconnected
                                               WriteLoggerFile("clsControllerManager", "CheckPingAndGetStatus", m_intControllerNumber, 0, String.Format("Controller has been marked disconnected due to lack of communication."))
                                           End If
                                       End If

                                   End If

                               End If

                           Catch ex As Exception
                               ' Catching per entry lets one malformed device entry be logged
                               ' while the rest are still processed.
                               WriteErrorToFile("clsSite", "GetConnectedRooms", 0, 0, "Error parsing a specific controller: " & ex.ToString())
                           End Try
                       Next

                       ' Rebuilds the house room list from the room statuses just updated;
                       ' m_objHouseStatus must already exist, or this throws into the outer
                       ' handler and the method returns False.
                       RefreshRoomsStatuses()
                   Else
                       WriteErrorToFile("clsSite", "GetConnectedRooms", 0, 0, "Failed getting rooms in response")
                       Return False

                   End If
               Else
                   Return False

               End If

           Catch ex As Exception
               WriteErrorToFile("clsRoomsManager", "CheckIsHouseConnected", ControllerNumber, 0, "Recieved an error while trying to check if house is connected: " & ex.ToString())
               Return False
           End Try

       End Function


#End Region
       Public Sub InitializeRoomsManager(IsOfflineMode As Boolean, IsSaveToOffline As Boolean)
           ' Creates the controller object for this manager with the same controller number, a
           ' fixed second argument of 1 and the given offline flags.
           Me.CreateControllerObject(m_intControllerNumber, 1, IsOfflineMode, IsSaveToOffline)
       End Sub

#Region " - House Managers handling - "
       ''' <summary>
       ''' Wires the room's events before adding it; a duplicate room number makes
       ''' SortedDictionary.Add throw ArgumentException after the handlers are attached.
       ''' </summary>
       Public Sub AddNewRoom(RoomNumber As Integer, RoomControllerManager As clsControllerManager)
           RegisterControllerManagerEvents(RoomControllerManager)
           Rooms.Add(RoomNumber, RoomControllerManager)
       End Sub

       ''' <summary>
       ''' Detaches the room's events before removing it, so a removed manager no longer raises
       ''' events through this one; returns False if the room was not registered.
       ''' </summary>
       Public Function RemoveRoom(RoomNumber As Integer) As Boolean
           If Rooms.ContainsKey(RoomNumber) Then
               UnregisterControllerManagerEvents(Rooms(RoomNumber))
               Rooms.Remove(RoomNumber)
               Return True
           End If

           Return False
       End Function

#End Region

#Region " - Handle Events - "
       ''' <summary>
       ''' Every event subscribed here is removed in UnregisterControllerManagerEvents; both lists
       ''' must change together or a removed room keeps raising events.
       ''' </summary>
       Private Sub RegisterControllerManagerEvents(ControllerMgr As clsControllerManager)
           AddHandler ControllerMgr.ShowNotification, AddressOf RoomShowNotificationEventHandler
           AddHandler ControllerMgr.AlarmsChanged, AddressOf RoomAlarmsChangedEventHandler
           AddHandler ControllerMgr.OverviewStatusUpdated, AddressOf RoomOverviewStatusUpdatedEventHandler
           AddHandler ControllerMgr.TempReminderMessage, AddressOf RoomTempReminderMessageEventHandler
           AddHandler ControllerMgr.WarningMessage, AddressOf RoomWarningMessageEventHandler
           AddHandler ControllerMgr.MenuUpdated, AddressOf RoomMenuUpdatedEventHandler
           AddHandler ControllerMgr.TableEditModeEnded, AddressOf RoomTableEditModeEndedEventHandler
           AddHandler ControllerMgr.SwitchesChanged, AddressOf RoomSwitchesChangedEventHandler

       End Sub

       Private Sub UnregisterControllerManagerEvents(ControllerMgr As clsControllerManager)
           RemoveHandler ControllerMgr.ShowNotification, AddressOf RoomShowNotificationEventHandler
           RemoveHandler ControllerMgr.AlarmsChanged, AddressOf RoomAlarmsChangedEventHandler
           RemoveHandler ControllerMgr.OverviewStatusUpdated, AddressOf RoomOverviewStatusUpdatedEventHandler
           RemoveHandler ControllerMgr.TempReminderMessage, AddressOf RoomTempReminderMessageEventHandler
           RemoveHandler ControllerMgr.WarningMessage, AddressOf RoomWarningMessageEventHandler
           RemoveHandler ControllerMgr.MenuUpdated, AddressOf RoomMenuUpdatedEventHandler
           RemoveHandler ControllerMgr.TableEditModeEnded, AddressOf RoomTableEditModeEndedEventHandler
           RemoveHandler ControllerMgr.SwitchesChanged, AddressOf RoomSwitchesChangedEventHandler

       End Sub
       ''' <summary>
       ''' Each handler below re-raises the room's event through this manager unchanged, keeping the
       ''' house and room numbers the room supplied.
       ''' </summary>
       Private Sub RoomShowNotificationEventHandler(HouseNumber As Integer, RoomNumber As Integer, TokenID As String, NotificationMessage As String, NotificationType As eNotificationType)
           OnShowNotification(HouseNumber, RoomNumber, TokenID, NotificationMessage, NotificationType)

       End Sub

       Private Sub RoomAlarmsChangedEventHandler(HouseNumber As Integer, RoomNumber As Integer, Alarms As List(Of AlarmData))
           OnAlarmsChanged(HouseNumber, RoomNumber, Alarms)

       End Sub

       Private Sub RoomSwitchesChangedEventHandler(HouseNumber As Integer, RoomNumber As Integer, Switches As List(Of clsSwitchInfo))
           OnSwitchesChanged(HouseNumber, RoomNumber, Switches)

       End Sub

       Private Sub RoomOverviewStatusUpdatedEventHandler(HouseNumber As Integer, RoomNumber As Integer, OverviewStatus As clsOverviewStatus)
           OnOverviewStatusUpdated(HouseNumber, RoomNumber, OverviewStatus)

       End Sub

       Private Sub RoomTempReminderMessageEventHandler(HouseNumber As Integer, RoomNumber As Integer, OverviewStatus As clsTempReminderStatus)
           OnTempReminderMessage(HouseNumber, RoomNumber, OverviewStatus)

       End Sub

       Private Sub RoomWarningMessageEventHandler(HouseNumber As Integer, RoomNumber As Integer, OverviewStatus As clsWarningStatus)
           OnWarningMessage(HouseNumber, RoomNumber, OverviewStatus)
       End Sub

       Private Sub RoomMenuUpdatedEventHandler(HouseNumber As Integer, RoomNumber As Integer, Menu As cMenu)
           OnMenuUpdated(HouseNumber, RoomNumber, Menu)
       End Sub

       Private Sub RoomTableEditModeEndedEventHandler(ControllerNumber As Integer, RoomNumber As Integer, TokenID As String, TableID As Integer)
           ' The room's table-edit-ended event is passed on through OnTableEditModeEventHandler,
           ' with the controller number given by the room.
           OnTableEditModeEventHandler(ControllerNumber, RoomNumber, TokenID, TableID)
       End Sub

#End Region

#End Region
#End Region
       ''' <summary>
       ''' Replaces the house room list with a new list on each call, taking one status per room in
       ''' ascending room-number order; readers holding the old list do not see the new one.
       ''' </summary>
       Protected Sub RefreshRoomsStatuses()

           m_objHouseStatus.Rooms = New List(Of clsRoomStatus)
           For Each RoomNumber As Integer In Rooms.Keys
               m_objHouseStatus.Rooms.Add(Rooms(RoomNumber).GetRoomStatus())

           Next

       End Sub

   End Class
