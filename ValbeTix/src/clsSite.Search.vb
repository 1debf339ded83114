' Discovers which controllers and rooms a site has, and drives the controller search and ping
' cycle. GetConnectedControllers and GetConnectedRooms read an XML response, either from saved
' files in offline mode or from m_objCommunication. They copy each entity's properties onto
' cXMLController objects by reflection and keep only CONNECTED devices. InitalizeAndReadRooms uses
' the room list to build and register a clsRoomsManager for one controller. PrepareForSearch and
' SetSearchList set up the search state, and WaitForSiteControllersToLoad blocks until every
' loading container has finished or timed out, sharing m_objListSync with RemoveLoadingController.
' PingControllersProcess then runs the ping state machine until PingToAllControllersNotFinished
' returns False.
#Region " Imports "

Imports System.Threading

Imports CommonEnumerations
Imports ConstsGeneral
Imports DalnoMex
Imports DevicesGroupsManager
Imports DeviceManager
Imports ManagingDevicesGroups
Imports ManagingDevices
Imports ManagingDevicesGroupInitialization
Imports ManagingDevicesInitialization
Imports ManagingDevicesPangingAndOther
Imports DeviceGroupsConsts
Imports SharedConstsAndEnumes
Imports SharedMethods
Imports RSW2_Tables
Imports SharedMethods.clsMethods
Imports Newtonsoft.Json
Imports System.ComponentModel
Imports GatewayCommObjects
Imports System.Xml
Imports System.Xml.Serialization

#End Region

Partial Friend Class clsSite
    Implements IDisposable

#Region " Private Memebrs - Operational object "

#End Region

#Region " Private Members - State and status memebrs "

#End Region

#Region " Read Cotnrollers List "

    ''' <summary>
    ''' Any failure while loading or parsing is logged rather than thrown, so the caller gets an
    ''' empty or partial list, never an exception.
    ''' </summary>
    Private Function GetConnectedControllers() As List(Of cXMLController)
        Dim res As New List(Of cXMLController)
        Try
            ' A placeholder root: offline mode replaces it with the loaded file, and online mode
            ' hands it to GetHouses.
            Dim XResponse As New XElement("XMLRequest")

            ' Offline mode reads a saved Controllers.xml from XMLFolder instead of querying the
            ' communication layer.
            If m_objGUIConfig.IsOfflineCommunication Then
                XResponse = XElement.Load(XMLFolder & "Controllers.xml")
            Else
                ' Get the configuration.
                m_objCommunication.GetHouses(XResponse, config_set.comm_set.XMLControllersRequestName)
            End If

            ' Matches Entity elements nested at least two levels deep whose name attribute equals
            ' the configured controllers request name. An Entity without a name attribute makes
            ' .Value throw here, and the outer handler then returns the empty list.
            Dim query = From el In XResponse.Descendants(XName.Get("Entity", "")).Descendants(XName.Get("Entity", "")) Where el.Attribute("name").Value = config_set.comm_set.XMLControllersRequestName Select el

            ' Only the first matching element is deserialized, even if several match.
            If Not query Is Nothing AndAlso query.Count > 0 Then
                Dim ControllersList As Entity
                Dim entitySerializer As New XmlSerializer(GetType(Entity))
                ControllersList = CType(entitySerializer.Deserialize(query.First.CreateReader), Entity)
                ' Each child entity describes one controller, and the inner Try confines a parsing
                ' error to that controller so the rest are still read.
                For Each controllerEntity As Entity In ControllersList.Entities
                    Try
                        Dim Controller As New cXMLController
                        ' Every public property of cXMLController is looked up among the entity's
                        ' properties by case-insensitive name. Properties with no match keep their
                        ' default values.
                        For Each field As System.Reflection.PropertyInfo In GetType(cXMLController).GetProperties
                            Dim Current_field As System.Reflection.PropertyInfo = field
                            Dim returnedProp As [Property] = controllerEntity.Properties.FirstOrDefault(Function(item) item.Name.ToLower = Current_field.Name.ToLower)
                            If returnedProp IsNot Nothing Then
                                ' The text is upper-cased before Enum.Parse, which is
                                ' case-sensitive by default, so "connected" becomes CONNECTED. An
                                ' unknown name throws, and the inner catch drops this controller.
                                If Current_field.PropertyType.IsEnum Then
                                    Current_field.SetValue(Controller, [Enum].Parse(Current_field.PropertyType, returnedProp.Value.ToUpper))
                                Else
                                    ' Numeric text goes through Convert for the property's type.
                                    ' For example, "12" becomes 12 for an Int32, while "300" for a
                                    ' Byte throws OverflowException and skips the controller. Case
                                    ' Else assigns the raw string, which SetValue accepts only
                                    ' when the property can hold a String.
                                    Select Case Type.GetTypeCode(Current_field.PropertyType)
                                        Case TypeCode.Byte
                                            Current_field.SetValue(Controller, Convert.ToByte(returnedProp.Value))
                                        Case TypeCode.Decimal
                                            Current_field.SetValue(Controller, Convert.ToDecimal(returnedProp.Value))
                                        Case TypeCode.Double
                                            Current_field.SetValue(Controller, Convert.ToDouble(returnedProp.Value))
                                        Case TypeCode.Int16
                                            Current_field.SetValue(Controller, Convert.ToInt16(returnedProp.Value))
                                        Case TypeCode.Int32
                                            Current_field.SetValue(Controller, Convert.ToInt32(returnedProp.Value))
                                        Case TypeCode.Int64
                                            Current_field.SetValue(Controller, Convert.ToInt64(returnedProp.Value))
                                        Case TypeCode.Single
                                            Current_field.SetValue(Controller, Convert.ToSingle(returnedProp.Value))
                                        Case Else
                                            Current_field.SetValue(Controller, returnedProp.Value)
                                    End Select
                                End If
                            End If
                        Next

                        ' Only controllers reporting CONNECTED are returned; all other statuses
                        ' are parsed and then discarded.
                        If Controller.DeviceStatus = ControllerConnectionStatus.CONNECTED Then
                            res.Add(Controller)
                        End If

                    Catch ex As Exception
                        ' Logs a per-controller error and continues with the next entity.
                        WriteErrorToFile("clsSite", "GetConnectedControllers", 0, 0, "Error parsing a specific controller: " & ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
                    End Try
                Next
            End If
        Catch ex As Exception
            WriteErrorToFile("clsSite", "GetConnectedControllers", 0, 0, "Error while getting a list of connected controllers: " & ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
        End Try

        Return res
    End Function

    ''' <summary>
    ''' Creates a rooms manager for the controller only when at least one connected room was found.
    ''' Otherwise it only logs, and any existing manager for that address is left as it is.
    ''' </summary>
    Private Sub InitalizeAndReadRooms(ByVal Controller As cXMLController)
        Dim ConnectedRooms As List(Of cXMLController) = GetConnectedRooms(Controller)
        If ConnectedRooms IsNot Nothing AndAlso ConnectedRooms.Count > 0 Then
            ' Only DeviceType is set, taken from the host controller's model type.
            Dim DeviceProtocolPreferences As DeviceProtocolPreferences
            DeviceProtocolPreferences.DeviceType = Controller.DeviceModelType
            Dim roomsManager As New clsRoomsManager(Controller.DeviceAddress, m_objCommunication, DeviceProtocolPreferences, m_enumInterfaceConfiguration)
            ' The manager is initialized with the offline flag and the save-to-offline setting
            ' before any room is registered or the manager is stored.
            roomsManager.InitializeRoomsManager(m_objGUIConfig.IsOfflineCommunication, config_set.comm_set.IsSaveToOffline)
            For Each room As cXMLController In ConnectedRooms
                ' Each room is registered under both the host controller's address and its own
                ' address.
                CreateNewFoundRoom(room, Controller.DeviceAddress, room.DeviceAddress)
            Next

            ' A missing entry is added, and an existing one is replaced with the newly built
            ' manager, so one address never holds two managers.
            If dicControllerManagers.Item(Controller.DeviceAddress) Is Nothing Then
                dicControllerManagers.AddManager(Controller.DeviceAddress, roomsManager)
            Else
                dicControllerManagers.UpdateManager(Controller.DeviceAddress, roomsManager)
            End If
        Else
            ' The message shows the address plus one, so address 0 is reported as house #1.
            WriteLoggerFile("clsSite", "InitalizeAndReadRooms", 0, 0, $"Didn't find any connected rooms for house #{Controller.DeviceAddress + 1}.", 0, False, False, "", False, False, "", False)
        End If
    End Sub

    ''' <summary>
    ''' Parses rooms with the same reflection mapping as GetConnectedControllers, but for one host.
    ''' Unlike the controller list, a response with no matching element is logged explicitly.
    ''' </summary>
    Private Function GetConnectedRooms(ByVal HostController As cXMLController) As List(Of cXMLController)
        Dim res As New List(Of cXMLController)
        Try
            Dim XResponse As New XElement("XMLRequest")

            If m_objGUIConfig.IsOfflineCommunication Then
                ' The offline file sits in a subfolder named after the host address. For example,
                ' address 3 reads {XMLFolder}/3/<rooms request name>.xml.
                XResponse = XElement.Load($"{XMLFolder}/{HostController.DeviceAddress}/{config_set.comm_set.XMLRoomsRequestName}.xml")
            Else
                m_objCommunication.GetRooms(XResponse, HostController.DeviceAddress, config_set.comm_set.XMLRoomsRequestName)
            End If

            Dim query = From el In XResponse.Descendants(XName.Get("Entity", "")).Descendants(XName.Get("Entity", "")) Where el.Attribute("name").Value = config_set.comm_set.XMLRoomsRequestName Select el

            If Not query Is Nothing AndAlso query.Count > 0 Then
                Dim ControllersList As Entity
                Dim entitySerializer As New XmlSerializer(GetType(Entity))
                ControllersList = CType(entitySerializer.Deserialize(query.First.CreateReader), Entity)
                For Each controllerEntity As Entity In ControllersList.Entities
                    Try
                        Dim Controller As New cXMLController
                        For Each field As System.Reflection.PropertyInfo In GetType(cXMLController).GetProperties
                            Dim Current_field As System.Reflection.PropertyInfo = field
                            Dim returnedProp As [Property] = controllerEntity.Properties.FirstOrDefault(Function(item) item.Name.ToLower = Current_field.Name.ToLower)
                            If returnedProp IsNot Nothing Then
                                If Current_field.PropertyType.IsEnum Then
                                    Current_field.SetValue(Controller, [Enum].Parse(Current_field.PropertyType, returnedProp.Value.ToUpper))
                                Else
                                    Select Case Type.GetTypeCode(Current_field.PropertyType)
                                        Case TypeCode.Byte
                                            Current_field.SetValue(Controller, Convert.ToByte(returnedProp.Value))
                                        Case TypeCode.Decimal
                                            Current_field.SetValue(Controller, Convert.ToDecimal(returnedProp.Value))
                                        Case TypeCode.Double
                                            Current_field.SetValue(Controller, Convert.ToDouble(returnedProp.Value))
                                        Case TypeCode.Int16
                                            Current_field.SetValue(Controller, Convert.ToInt16(returnedProp.Value))
                                        Case TypeCode.Int32
                                            Current_field.SetValue(Controller, Convert.ToInt32(returnedProp.Value))
                                        Case TypeCode.Int64
                                            Current_field.SetValue(Controller, Convert.ToInt64(returnedProp.Value))
                                        Case TypeCode.Single
                                            Current_field.SetValue(Controller, Convert.ToSingle(returnedProp.Value))
                                        Case Else
                                            Current_field.SetValue(Controller, returnedProp.Value)
                                    End Select
                                End If
                            End If
                        Next

                        ' An entry is kept only if its model type differs from the host's and it
                        ' is CONNECTED. Any entry with the host's own model type is therefore
                        ' never treated as a room.
                        If Controller.DeviceModelType <> HostController.DeviceModelType AndAlso
                            Controller.DeviceStatus = ControllerConnectionStatus.CONNECTED Then
                            res.Add(Controller)
                        End If

                    Catch ex As Exception
                        WriteErrorToFile("clsSite", "GetConnectedRooms", 0, 0, "Error parsing a specific controller: " & ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
                    End Try
                Next
            Else
                ' Reached when no element carries the configured rooms request name, and the empty
                ' list is returned.
                WriteErrorToFile("clsSite", "GetConnectedRooms", 0, 0, "Failed getting rooms in response", 0, False, "", Nothing, Nothing, Nothing)
            End If
        Catch ex As Exception
            WriteErrorToFile("clsSite", "GetConnectedRooms", 0, 0, "Error while getting a list of connected controllers: " & ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
        End Try

        Return res
    End Function

#End Region

#Region " Methods "

#Region " Private Methods - Initialization "

    ''' <summary>
    ''' Replaces the whole search list with the given IDs, in their order. The loop variable is
    ''' Int16, so an ID outside -32768..32767 throws OverflowException during the narrowing.
    ''' </summary>
    Private Sub SetSearchList(ControllersIDs As List(Of Integer))
        m_objSearchList.Clear()
        For Each ControllerID As Int16 In ControllersIDs
            m_objSearchList.AddLast(ControllerID)
        Next
    End Sub

    ''' <summary>
    ''' Moves a single ID to the end of the search list. Removing an earlier occurrence first keeps
    ''' it from appearing twice when it was already present once.
    ''' </summary>
    Private Sub SetSearchList(ControllerID As Integer)
        ' First, delete it just in case it's here for some racon.
        If m_objSearchList.Contains(ControllerID) Then m_objSearchList.Remove(ControllerID)

        m_objSearchList.AddLast(ControllerID)
    End Sub

    ''' <summary>
    ''' Resets the class members first, then sets the search and ping states. This way
    ''' PingControllersProcess starts by choosing the next controller ID. Clearing both stop flags
    ''' keeps a stop request from an earlier search from aborting this one.
    ''' </summary>
    Private Sub PrepareForSearch()
        WriteLoggerFile("clsSite", "PrepareForSearch", 0, 0, "Preparing for search...", 0, config_set.DebugSet.LogScanProcess, True, "", False, True, "", False)
        SetClassMainMembersToThereDefaults()

        m_enumSreachProcessState = SearchProcessStates.PREPEARE

        m_enumPingProcessState = PingControllersStates.SET_NEXT_CONTROLLER_ID

        m_intCountControllersInReconnectState = 0
        m_boolConnectionShutdown = False
        m_boolStopSearchProcess = False

        EventManagerObj.Raise_Event(clsEventsManager.Events.INITIALIZING_CLEAR_THINGS, Nothing, 0, Nothing, 0, "PrepareForSearch")
    End Sub

    ''' <summary>
    ''' Waiting for all of the site's containers to be initialized AND loading the first houses container
    ''' </summary>
    Private Sub WaitForSiteControllersToLoad()
        ' The timeout in seconds applies to each container separately.
        Dim RoomInitTimeOut = config_set.comm_set.InitializeControllerTimeoutSeconds
        ' Each container's clock is restarted here, so time spent before this wait does not count
        ' toward its timeout.
        For Each item As ControllerManagerContainer In m_listControllersLoading.Values
            item.InitTime = Date.Now
        Next

        ' The loop ends only when the dictionary is empty. Entries leave either on timeout below
        ' or through RemoveLoadingController, which takes the same lock.
        While m_listControllersLoading.Count > 0
            ' The same lock as RemoveLoadingController, so timeout removal and normal removal
            ' never touch the dictionary at once.
            SyncLock m_objListSync
                Try
                    ' Iterates over a snapshot, because timed-out entries are removed from the
                    ' dictionary inside the loop.
                    Dim CopyForIteration As List(Of KeyValuePair(Of Integer, ControllerManagerContainer)) = m_listControllersLoading.ToList()
                    For Each houseData As KeyValuePair(Of Integer, ControllerManagerContainer) In CopyForIteration
                        ' With a 30-second timeout, a container that started 31 seconds ago fails.
                        ' A TIMEOUT scan event is raised, its task is cancelled, its key is
                        ' recorded as failed, and it is removed.
                        If (Date.Now - houseData.Value.InitTime).TotalSeconds > RoomInitTimeOut Then
                            EventManagerObj.Raise_Event(clsEventsManager.Events.HOUSE_SCAN, New clsHouseScan(houseData.Key, eScanUpdateType.LOAD_CONTROLLER_CONFIG, eScanUpdateResult.FAILED, eScanUpdateMessage.TIMEOUT, "", ""), 0, Nothing, 0, "WaitForSiteControllersToLoad")
                            houseData.Value.TaskCancellation.Cancel()
                            m_listFailedInitControllers.Add(houseData.Key)
                            m_listControllersLoading.Remove(houseData.Key)
                        End If
                    Next
                Catch ex As Exception
                    WriteErrorToFile("clsSite", "WaitForSiteControllersToLoad", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
                End Try
            End SyncLock
        End While

        ' Runs only after every container has either finished or timed out. READY is set last,
        ' after the finish event.
        InitializeHouseStatusesDictionary()

        EventManagerObj.Raise_Event(clsEventsManager.Events.FINISH_INITIALIZE_COMPONENTS, Nothing, 0, Nothing, 0, "WaitForSiteControllersToLoad")
        m_enumSreachProcessState = SearchProcessStates.READY
    End Sub

    ''' <summary>
    ''' Removes a container from the loading dictionary under the shared lock, which lets
    ''' WaitForSiteControllersToLoad's loop end once every entry is gone.
    ''' </summary>
    Private Sub RemoveLoadingController(ByVal key As Integer)
        SyncLock m_objListSync
            m_listControllersLoading.Remove(key)
        End SyncLock
    End Sub

#Region " Sub Class - ControllerManagerContainer "

#End Region

#End Region

#Region " Private Methods - Search Controllers "

    ''' <summary>
    ''' Only sets the stop flag under m_objSyncLockObject; the ping loop is not interrupted
    ''' directly. The current target and ping state are logged only when a target exists.
    ''' </summary>
    Private Sub HandleRequestToStopSearch()
        SyncLock m_objSyncLockObject
            If m_intPingTargetControllerID IsNot Nothing Then
                WriteLoggerFile("clsSite", "HandleRequestToStopSearch", 0, 0, _
                        "Receive request to abort scan process. controller how no in process: " + m_intPingTargetControllerID.Value.ToString + " Ping State: " + m_enumPingProcessState.ToString, 0, False, True, "", False, True, "", False)
            End If
            m_boolStopSearchProcess = True
        End SyncLock
    End Sub

    ''' <summary>
    ''' Decides whether the ping loop runs another step. Every state other than NOT_IN_USE returns
    ''' True, so the loop ends only after some step sets NOT_IN_USE. An aborted search still returns
    ''' True once more with WORK_DONE, so DonePing runs before the loop can stop.
    ''' </summary>
    Private Function PingToAllControllersNotFinished() As Boolean
        If m_boolSearchProcessAborted AndAlso m_enumPingProcessState <> PingControllersStates.NOT_IN_USE Then
            m_enumPingProcessState = PingControllersStates.WORK_DONE
            Return True
        Else

            If m_enumPingProcessState <> PingControllersStates.NOT_IN_USE Then
                ' Equal counts are taken as the sign that the search may be complete. For example,
                ' on a full rescan with 4 IDs in the search list and 4 managers, the state becomes
                ' WORK_DONE.
                If dicControllerManagers.Count = m_objSearchList.Count Then
                    If IsFullReScan Then
                        m_enumPingProcessState = PingControllersStates.WORK_DONE
                        Return True
                    Else
                        ' Otherwise the manager numbers are copied into a linked list, in the
                        ' manager's order, to compare against the search list.
                        Dim ControllerIDs As New LinkedList(Of Integer)
                        For Each Controller As Object In dicControllerManagers.LstControllersNumbers
                            ControllerIDs.AddLast(Controller)
                        Next
                        If ControllerIDs.Equals(m_objSearchList) Then
                            m_enumPingProcessState = PingControllersStates.WORK_DONE
                            Return True
                        End If
                    End If
                End If
                ' When the counts differ, the current state is kept and the loop continues.
                Return True
            ElseIf m_enumPingProcessState = PingControllersStates.NOT_IN_USE Then
                Return False
            Else
                Dim tmpNext = m_intPingTargetControllerID.Next
                Return True
            End If
        End If
    End Function

    ''' <summary>
    ''' Resets the found-houses count, then runs one state handler per iteration; each handler is
    ''' expected to advance m_enumPingProcessState.
    ''' </summary>
    Private Sub PingControllersProcess()
        m_intHousesFound = 0
        WriteLoggerFile("clsSite", "PingControllersProcess", 0, 0, "START PING PROCESS (" + m_enumPingProcessState.ToString + ")", 0, config_set.DebugSet.LogScanProcess, True, "", False, True, "", False)
        While PingToAllControllersNotFinished()
            WriteLoggerFile("clsSite", "PingControllersProcess", 0, 0, "PING STATE: " + m_enumPingProcessState.ToString, 0, config_set.DebugSet.LogScanProcess, True, "", False, False, "", False)
            Select Case m_enumPingProcessState
                Case PingControllersStates.SET_NEXT_CONTROLLER_ID
                    SetNextControllerIDToPingTo()
                Case PingControllersStates.PING_CONTROLLER
                    PingController()
                Case PingControllersStates.CONTROLLER_FOUND
                    ControllerFound()
                Case PingControllersStates.CONTROLLER_NOT_FOUND
                    ' Over USB, a controller that was not found is pinged again rather than passed
                    ' to ControllerNotFound.
                    If m_enumInterfaceConfiguration = eInterfaceConfiguration.USB Then
                        m_enumPingProcessState = PingControllersStates.PING_CONTROLLER
                    Else
                        ControllerNotFound()
                    End If
                Case PingControllersStates.WORK_DONE
                    DonePing()
            End Select

            ' A 10 ms pause between state steps keeps the loop from spinning without a break.
            Thread.Sleep(10)
        End While
    End Sub

#End Region

#End Region

End Class
