' Loads and refreshes the per-house table cache and main screen for one controller, and handles
' stopping its running task, timing its disconnection and resetting GUI data. The touch and web
' start-up routines read the controller's menu signatures, read each menu listed in
' CachableMenuIdsAtSystemStart in turn, load the main screen, and raise progress and scan-status
' events along the way. All of them then remove the house from the shared pending list, even after
' an error. UpdateCache compares each cached table's signature with a fresh read, drops stale
' entries, and queues low-priority Cache requests through CreateCacheRequest. The cache loops
' share the m_backCurrentMenuIndex, m_backCurrentMenuID and m_backCurrentTableObj fields with
' ReadTableMainThread, so these fields must be set before each read.
Imports System.CodeDom
Imports System.Threading
Imports PlatinumPro
Imports ValbeTix.clsRNBLEngine
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio
Imports SolnoLio.TableEnums
Imports Communication
Imports System.Threading.Tasks
Imports AC2000_Broiler
Imports Newtonsoft.Json
Imports DevicesGroupsManager
Imports GatewayCommObjects

Partial Public Class clsControllerManager
    Implements IDisposable

#Region " SetAlarmProcess and AbortMainControllerThread Variables."

#End Region

#Region " Controller Main Thread Variables."

#End Region

#Region " Device Disconnection Variables."

#End Region


#Region " Controller Process Handling"

    ''' <summary>
    ''' Initializing the main screen cache one by one for all the houses.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub InitMainScreenCache(ByRef ListHousesCached As List(Of Integer))
        Try
            ' Only the main screen is loaded here, so progress jumps straight to a fixed 100 once
            ' it is done; LoadMainScreen(1, 2) reports 50 along the way.
            EventManagerObj.Raise_Event(clsEventsManager.Events.DEVICE_SCAN_UPDATE_STATUS, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_DATA, eScanUpdateResult.IN_PROGRESS, eScanUpdateMessage.NONE, String.Empty, ""), 0, Nothing, 0, "InitMainScreenCache")
            LoadMainScreen(1, 2)
            LoadFastMainScreen(2, 2)
            WriteLoggerFile("clsControllerManager", "InitMainScreenCache", 0, 0, "Done Load Main Screen Cache For House:" & ControllerNumber.ToString, 0, True, True, "", False, True, "", False)
            EventManagerObj.Raise_Event(clsEventsManager.Events.INIT_CACHE_PERCENT_CHANGED, New structLoadingHousePercentage(ControllerNumber, "100"), 0, Nothing, 0, "InitMainScreenCache")
            EventManagerObj.Raise_Event(clsEventsManager.Events.DEVICE_SCAN_UPDATE_STATUS, New clsHouseScan(ControllerNumber, eScanUpdateType.LOAD_CONTROLLER_DATA, eScanUpdateResult.PASSED, eScanUpdateMessage.NONE, String.Empty, ""), 0, Nothing, 0, "InitMainScreenCache")

        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "InitMainScreenCache", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)

        End Try
        ' The house leaves the pending list even when the main screen failed, as in the touch and
        ' web caches, so the site's wait for the cache ends.
        ListHousesCached.Remove(m_intControllerNumber)


    End Sub


    ''' <summary>
    ''' Initializing the cache for the touch controller one by one for all the houses.
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub InitTouchControllerCache(ByRef ListHousesCached As List(Of Integer))
        Try
            ' intPercent is recalculated for each menu and reported through
            ' INIT_CACHE_PERCENT_CHANGED.
            Dim intPercent As Integer = 0

            ' Signatures are read before any table so that each table read below can be stamped
            ' with its current signature; UpdateCache later compares against that stamp.
            Controller.ReadMenusSignaturesFromController(m_objTablesSignatures)

            EventManagerObj.Raise_Event(clsEventsManager.Events.DEVICE_SCAN_UPDATE_STATUS, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_DATA, eScanUpdateResult.IN_PROGRESS, eScanUpdateMessage.NONE, String.Empty, ""), 0, Nothing, 0, "InitTouchControllerCache")
            ' The loop index is a field rather than a local, so the menu position is shared state
            ' while the read runs.
            m_backCurrentMenuIndex = 0
            Dim cachableMenusMenuIds As List(Of Integer) = Controller.MenuManager.CachableMenuIds
            Dim cachableMenusAtSystemStart As List(Of Integer) = Controller.MenuManager.CachableMenuIdsAtSystemStart

            ' Progress uses Count + 1 as its denominator so the main screen read after the loop
            ' counts as the last step. With 4 menus the events are 20, 40, 60 and 80, and
            ' LoadMainScreen(4, 5) then reports 80 again.
            While m_backCurrentMenuIndex <= cachableMenusAtSystemStart.Count - 1

                WriteLoggerFile("clsControllerManager", "InitTouchControllerCache", m_intControllerNumber, 0, String.Format("Starting caching {0} menu id.", cachableMenusAtSystemStart(m_backCurrentMenuIndex)), 0, True, False, "", False, False, "", False)

                Dim objGUID As String = RNBL_TOKENID
                ' Touch cache reads use Low priority and the shared RNBL_TOKENID token, while the
                ' main screen requests use Realtime and a fresh GUID.
                Dim objRequest As New clsRNBLEngine.RNBLRequest(System.Guid.NewGuid.ToString, objGUID, clsRNBLEngine.eRequestKind.Table, clsRNBLEngine.ePriority.Low, clsRNBLEngine.ePersonality.European, Lang.FRA)
                AddReadPropToRequest(objRequest, True)
                WriteLoggerFile("clsControllerManager", "InitTouchControllerCache", m_intControllerNumber, 0, "AddReadPropToRequest", 0, True, False, "", False, False, "", False)
                Try
                    ' The table field is cleared first, so a non-null value after
                    ' ReadTableMainThread can only come from this menu's read. A failed read
                    ' therefore leaves nothing to cache.
                    m_backCurrentTableObj = Nothing
                    m_backCurrentMenuID = cachableMenusAtSystemStart(m_backCurrentMenuIndex)
                    WriteLoggerFile("clsControllerManager", "InitTouchControllerCache", m_intControllerNumber, 0, "cachableMenusAtSystemStart", 0, True, False, "", False, False, "", False)
                    ReadTableMainThread(objRequest, Nothing, -1)
                    WriteLoggerFile("clsControllerManager", "InitTouchControllerCache", m_intControllerNumber, 0, "after ReadTableMainThread", 0, True, False, "", False, False, "", False)
                    If Not m_backCurrentTableObj Is Nothing Then
                        ' The signature array is offset by one from the table command. A table
                        ' with TableCmd 18 takes its signature from Data(19), which matches the
                        ' Data.Count = TableSize + 1 check in UpdateCache.
                        m_backCurrentTableObj.Signature = m_objTablesSignatures.Data(m_backCurrentTableObj.TableCmd + 1)
                        TableManager.SetCacheMenuTableObject(m_backCurrentMenuID, m_backCurrentTableObj)
                    End If
                    WriteLoggerFile("clsControllerManager", "InitTouchControllerCache", m_intControllerNumber, 0, "after SetCacheMenuTableObject", 0, True, False, "", False, False, "", False)
                Catch ex As Exception
                    ' A failure on one menu is logged and the loop moves on, so a single bad table
                    ' does not stop the rest from being cached.
                    WriteErrorToFile("clsControllerManager", "InitTouchControllerCache", m_intControllerNumber, 0, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
                End Try


                ' Math.Floor returns a Double, and the result is converted to Integer on
                ' assignment. For example, index 2 of 6 menus gives Floor(300 / 7) = 42.
                intPercent = (Math.Floor(((m_backCurrentMenuIndex + 1) * 100) / (cachableMenusAtSystemStart.Count + 1)))
                EventManagerObj.Raise_Event(clsEventsManager.Events.INIT_CACHE_PERCENT_CHANGED, New structLoadingHousePercentage(ControllerNumber, intPercent), 0, Nothing, 0, "InitTouchControllerCache")

                m_backCurrentMenuIndex += 1
            End While
            WriteLoggerFile("clsControllerManager", "InitTouchControllerCache", m_intControllerNumber, 0, "before  LoadMainScreen", 0, True, False, "", False, False, "", False)
            ' After the loop m_backCurrentMenuIndex equals the menu count, so the main screen is
            ' reported as step Count out of Count + 1, and the fast main screen as the final step.
            LoadMainScreen(m_backCurrentMenuIndex, cachableMenusAtSystemStart.Count + 1)
            WriteLoggerFile("clsControllerManager", "InitTouchControllerCache", m_intControllerNumber, 0, "before LoadFastMainScreen", 0, True, False, "", False, False, "", False)
            LoadFastMainScreen(m_backCurrentMenuIndex + 1, cachableMenusAtSystemStart.Count + 1)
            WriteLoggerFile("clsControllerManager", "InitTouchControllerCache", 0, 0, "Done Load Cache For House:" & m_intControllerNumber.ToString, 0, True, True, "", False, True, "", False)
        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "InitTouchControllerCache", m_intControllerNumber, 0, "Error on Cache Process: " & ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try
        ' Removal sits in its own Try after the main block, so the house leaves the pending list
        ' whether or not caching succeeded. The logged count is taken before the removal.
        Try
            WriteLoggerFile("clsControllerManager", "InitTouchControllerCache", 0, 0, "remove House:" & m_intControllerNumber.ToString & " from list. Total Left:" & ListHousesCached.Count.ToString, 0, True, True, "", False, True, "", False)
            ' List.Remove drops only the first matching entry and does nothing if the house number
            ' is absent.
            ListHousesCached.Remove(m_intControllerNumber)
        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "InitTouchControllerCache", m_intControllerNumber, 0, "Error on Cache Process 2: " & ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try

        ' Both status events are raised on every path, including after a logged failure, so
        ' observers always see a final LOADING 100 followed by PASSED.
        EventManagerObj.Raise_Event(clsEventsManager.Events.DEVICE_SCAN_UPDATE_STATUS, New clsHouseScan(ControllerNumber, eScanUpdateType.LOAD_CONTROLLER_DATA, eScanUpdateResult.LOADING, eScanUpdateMessage.LOADING, "100", ""), 0, Nothing, 0, "InitTouchControllerCache")
        EventManagerObj.Raise_Event(clsEventsManager.Events.DEVICE_SCAN_UPDATE_STATUS, New clsHouseScan(ControllerNumber, eScanUpdateType.LOAD_CONTROLLER_DATA, eScanUpdateResult.PASSED, eScanUpdateMessage.NONE, String.Empty, ""), 0, Nothing, 0, "InitTouchControllerCache")


    End Sub

    ''' <summary>
    ''' Returns at once for controllers without fast main screen support. Otherwise it prepares a
    ''' Realtime request, marks the controller as on the main screen, and runs the fast main screen
    ''' read on the calling thread. The percentage arguments are not used in the body.
    ''' </summary>
    Private Sub LoadFastMainScreen(loadingPercent As Integer, totalPercent As Integer)
        If Not IsControllerSupportFastMainScreen() Then Exit Sub
        ' FastMainScreenObject

        Dim objRequest As New clsRNBLEngine.RNBLRequest(System.Guid.NewGuid.ToString, System.Guid.NewGuid.ToString, clsRNBLEngine.eRequestKind.Table, clsRNBLEngine.ePriority.Realtime, clsRNBLEngine.ePersonality.European, Lang.FRA)
        WriteLoggerFile("clsControllerManager", "LoadFastMainScreen", m_intControllerNumber, 0, "before HandleRequestForFastMainScreen", 0, True, False, "", False, False, "", False)
        HandleRequestForFastMainScreen(objRequest, True)
        WriteLoggerFile("clsControllerManager", "LoadFastMainScreen", m_intControllerNumber, 0, "before FastMainScreenThread", 0, True, False, "", False, False, "", False)
        Controller.IsOnMainScreen = True
        FastMainScreenThread(objRequest, False)
        WriteLoggerFile("clsControllerManager", "LoadFastMainScreen", m_intControllerNumber, 0, "AFTER FastMainScreenThread", 0, True, False, "", False, False, "", False)
    End Sub

    ''' <summary>
    ''' The first Case covers every ControllerType value from PB_Momentum_200Gal through
    ''' PB_Momentum_Max inclusive. CO2 is the only other type that qualifies.
    ''' </summary>
    Private Function IsControllerSupportFastMainScreen()
        Select Case Controller.ControlType
            Case ControllerType.PB_Momentum_200Gal To ControllerType.PB_Momentum_Max
                Return True
            Case ControllerType.CO2
                Return True
            Case Else
                Return False
        End Select
    End Function

    ''' <summary>
    ''' Progress is raised only after the main screen load returns, and it is floored. For example,
    ''' (2, 3) gives Floor(66.67) = 66.
    ''' </summary>
    Public Overridable Sub LoadMainScreen(loadingPercent As Integer, totalPercent As Integer)
        LoadMainScreen()
        Dim percent As Double = Math.Floor(loadingPercent * 100 / totalPercent)
        EventManagerObj.Raise_Event(clsEventsManager.Events.INIT_CACHE_PERCENT_CHANGED, New structLoadingHousePercentage(ControllerNumber, percent), 0, Nothing, 0, "LoadMainScreen")
    End Sub

    ''' <summary>
    ''' The steps run in order: the request is prepared, the controller type is loaded into the
    ''' parameters manager, and the data holder is created. The controller is flagged as on the main
    ''' screen before MainScreenThread runs with the same request.
    ''' </summary>
    Public Overridable Sub LoadMainScreen()

        Dim objRequest As New clsRNBLEngine.RNBLRequest(System.Guid.NewGuid.ToString, System.Guid.NewGuid.ToString, clsRNBLEngine.eRequestKind.Table, clsRNBLEngine.ePriority.Realtime, clsRNBLEngine.ePersonality.European, Lang.FRA)
        HandleRequestForMainScreen(objRequest, True)
        m_objMainScreenParametersManager.LoadControllerType(m_objControllerInfo)
        Controller.CreateMainScreenDataHolder()
        Controller.IsOnMainScreen = True
        MainScreenThread(objRequest, False)
    End Sub

    ''' <summary>
    ''' Initializing the cache for the web controller, skipping menus that are already cached.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub InitWebControllerCache(ByRef ListHousesCached As List(Of Integer))
        Try
            ' Same flow as the touch cache, with three differences: menus already in the cache are
            ' skipped, no signatures are stamped on the tables, and no fast main screen is loaded.
            Dim cachableMenusAtSystemStart As List(Of Integer) = Controller.MenuManager.CachableMenuIdsAtSystemStart
            Dim intPercent As Integer = 0

            Controller.ReadMenusSignaturesFromController(m_objTablesSignatures)

            EventManagerObj.Raise_Event(clsEventsManager.Events.DEVICE_SCAN_UPDATE_STATUS, New clsHouseScan(m_intControllerNumber, eScanUpdateType.LOAD_CONTROLLER_DATA, eScanUpdateResult.IN_PROGRESS, eScanUpdateMessage.NONE, String.Empty, ""), 0, Nothing, 0, "InitWebControllerCache")
            m_backCurrentMenuIndex = 0

            While m_backCurrentMenuIndex <= cachableMenusAtSystemStart.Count - 1

                WriteLoggerFile("clsControllerManager", "InitWebControllerCache", m_intControllerNumber, 0, String.Format("Starting caching {0} menu id.", cachableMenusAtSystemStart(m_backCurrentMenuIndex)), 0, True, False, "", False, False, "", False)

                ' Web cache reads use Regular priority rather than the Low priority of the touch
                ' path.
                Dim objRequest As New clsRNBLEngine.RNBLRequest(System.Guid.NewGuid.ToString, RNBL_TOKENID, clsRNBLEngine.eRequestKind.Table, clsRNBLEngine.ePriority.Regular, clsRNBLEngine.ePersonality.European, Lang.FRA)
                AddReadPropToRequest(objRequest, True)
                ' This relies on AddReadPropToRequest having placed a property at index 0. The
                ' house number is written onto that property.
                objRequest.Properties(0).HouseNumber = ControllerNumber
                Try
                    m_backCurrentTableObj = Nothing
                    m_backCurrentMenuID = cachableMenusAtSystemStart(m_backCurrentMenuIndex)
                    ' For a menu that is already cached, the index is advanced here because
                    ' Continue While skips the increment at the bottom of the loop. No progress
                    ' event is raised for skipped menus.
                    If Not TableManager.GetCacheMenuTableObjectIfAvailable(m_backCurrentMenuID) Is Nothing Then
                        m_backCurrentMenuIndex += 1
                        Continue While
                    End If
                    ReadTableMainThread(objRequest, Nothing, -1)
                Catch ex As Exception
                    WriteErrorToFile("clsControllerManager", "InitWebControllerCache", m_intControllerNumber, 0, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
                End Try

                ' The formula matches the touch path. With 3 menus it reports 25, 50 and 75, then
                ' LoadMainScreen(3, 4) reports 75.
                intPercent = (Math.Floor(((m_backCurrentMenuIndex + 1) * 100) / (cachableMenusAtSystemStart.Count + 1)))
                EventManagerObj.Raise_Event(clsEventsManager.Events.INIT_CACHE_PERCENT_CHANGED, New structLoadingHousePercentage(ControllerNumber, intPercent), 0, Nothing, 0, "InitWebControllerCache")

                m_backCurrentMenuIndex += 1
            End While
            LoadMainScreen(m_backCurrentMenuIndex, cachableMenusAtSystemStart.Count + 1)
            WriteLoggerFile("clsControllerManager", "InitWebControllerCache", 0, 0, "Done Load Cache For House:" & ControllerNumber.ToString, 0, True, True, "", False, True, "", False)
        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "InitWebControllerCache", m_intControllerNumber, 0, "Error on Cache Process: " & ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try
        Try
            ' Here the house is removed before the log line, so the logged count already excludes
            ' it, unlike the touch path.
            ListHousesCached.Remove(m_intControllerNumber)
            WriteLoggerFile("clsControllerManager", "InitWebControllerCache", 0, 0, "remove House:" & m_intControllerNumber.ToString & " from list. Total Left:" & ListHousesCached.Count.ToString, 0, True, True, "", False, True, "", False)
        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "InitWebControllerCache", m_intControllerNumber, 0, "Error on Cache Process 2: " & ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try

        ' As in the touch path, these two events are raised on every path.
        EventManagerObj.Raise_Event(clsEventsManager.Events.DEVICE_SCAN_UPDATE_STATUS, New clsHouseScan(ControllerNumber, eScanUpdateType.LOAD_CONTROLLER_DATA, eScanUpdateResult.LOADING, eScanUpdateMessage.LOADING, "100", ""), 0, Nothing, 0, "InitWebControllerCache")
        EventManagerObj.Raise_Event(clsEventsManager.Events.DEVICE_SCAN_UPDATE_STATUS, New clsHouseScan(ControllerNumber, eScanUpdateType.LOAD_CONTROLLER_DATA, eScanUpdateResult.PASSED, eScanUpdateMessage.NONE, String.Empty, ""), 0, Nothing, 0, "InitWebControllerCache")

    End Sub


    ''' <summary>
    ''' Builds a request with a single property for one menu and house and adds it to the request
    ''' queue instead of processing it directly. Any token other than RNBL_TOKENID is passed through
    ''' unchanged. The default token is replaced by a new GUID, so a caller that omits the token
    ''' still gets a unique one.
    ''' </summary>
    Private Sub CreateCacheRequest(menuId As Integer, Optional token As String = RNBL_TOKENID, Optional eRequestKind As clsRNBLEngine.eRequestKind = clsRNBLEngine.eRequestKind.Cache)

        ' IIf evaluates both branches, so a GUID is generated even when the supplied token is
        ' used.
        Dim objGUID As String = IIf(token <> RNBL_TOKENID, token, System.Guid.NewGuid.ToString)
        Dim objRequest As New clsRNBLEngine.RNBLRequest(System.Guid.NewGuid.ToString, objGUID, eRequestKind, clsRNBLEngine.ePriority.Low, clsRNBLEngine.ePersonality.European, Lang.FRA)
        Dim objTableRequestProperty As New clsRNBLEngine.RequestProperties
        objTableRequestProperty.RequestedMenuID = menuId
        objTableRequestProperty.HouseNumber = ControllerNumber
        objRequest.Properties.Add(objTableRequestProperty)
        RequestQueue.AddRequest(objRequest)

    End Sub

    ''' <summary>
    ''' When IsCheckConfiguration is set and the controller supports signatures, the configuration
    ''' is reloaded first. The method then re-reads the table signatures and, for each cached table
    ''' whose signature is missing or has changed, removes it from the cache and queues a Cache
    ''' request to fetch it again.
    ''' </summary>
    Private Sub UpdateCache(IsCheckConfiguration As Boolean, Request As RNBLRequest)

        ' This snapshot lets the Finally block clear the history flag only if no other code
        ' changed it while this method ran.
        Dim isHistoryUpdateInProcess = m_boolIsHistoryUpdateInProcess

        Try

            ''read current Signatures
            If IsCheckConfiguration AndAlso Controller.SupportSignatureBL Then
                Controller.ReadControllerSignatureInSettingMode()

                ' Cancellation is checked after each slow controller step, so an abort does not
                ' have to wait for the whole configuration reload.
                If CancelCacheTask(Request) Then
                    Exit Sub
                End If
                WriteLoggerFile("clsControllerManager", "UpdateCache", m_intControllerNumber, 0, "Start LoadControllerConfigurationProcess...", 0, True, True, "", False, True, "", False)

                LoadControllerConfigurationProcess(False, eReloadInitiator.OTHER)
                Controller.ReadControllerExtraConfigurationData()
                If CancelCacheTask(Request) Then
                    Exit Sub
                End If
                Controller.InitiateTablePreferences()
                ReloadFocusedControllerMenu()
                If CancelCacheTask(Request) Then
                    Exit Sub
                End If
            End If

            Controller.ReadMenusSignaturesFromController(m_objTablesSignatures)

            ' A missing signature object, or one whose Data does not hold TableSize + 1 entries,
            ' would make the TableCmd + 1 lookups below unreliable. The exception skips the
            ' comparison loop, is caught below, and is logged a second time.
            If m_objTablesSignatures Is Nothing OrElse m_objTablesSignatures.Data.Count <> m_objTablesSignatures.TableSize + 1 Then
                WriteErrorToFile("clsControllerManager", "UpdateCache", m_intControllerNumber, 0, "m_objTablesSignatures objest is invalid.", 0, False, "", Nothing, Nothing, Nothing)
                Throw New Exception("m_objTablesSignatures objest is invalid.")
            End If

            For Each objCachedTablesKeyPair In Controller.CacheTableManager.CachedTables

                ' A table cached without a signature always counts as stale. For a table that has
                ' one, the lookup uses the same TableCmd + 1 offset used when caching.
                If (Not objCachedTablesKeyPair.Value.Signature.HasValue OrElse objCachedTablesKeyPair.Value.Signature <> m_objTablesSignatures.Data(objCachedTablesKeyPair.Value.TableCmd + 1)) Then

                    WriteLoggerFile("clsControllerManager", "UpdateCache", m_intControllerNumber, 0, String.Format("Menu ID: {0}, Table Name: {1}, Table Command ID: {2}, Old Signature: {3}, New Signature: {4} -> is added to queue for cache update.", objCachedTablesKeyPair.Key, objCachedTablesKeyPair.Value.GetType().Name, objCachedTablesKeyPair.Value.TableCmd, objCachedTablesKeyPair.Value.Signature, m_objTablesSignatures.Data(objCachedTablesKeyPair.Value.TableCmd + 1)), 0, True, False, "", False, False, "", False)

                    TableManager.RemoveCachedMenu(objCachedTablesKeyPair.Key)

                    ' For table command 18 on a MODBUS interface, SystemLocked is called before
                    ' the refresh request is queued.
                    If m_enumInterfaceConfiguration = eInterfaceConfiguration.MODBUS AndAlso objCachedTablesKeyPair.Value.TableCmd = 18 Then
                        SystemLocked()
                    End If
                    If CancelCacheTask(Request) Then
                        Exit Sub
                    End If
                    Dim objNewGUID As String = System.Guid.NewGuid.ToString
                    ' A fresh GUID is passed, so CreateCacheRequest uses it as the token
                    ' unchanged.
                    CreateCacheRequest(objCachedTablesKeyPair.Key, objNewGUID, clsRNBLEngine.eRequestKind.Cache)
                End If

            Next
        Catch ex As Exception

            WriteErrorToFile("clsControllerManager", "UpdateCache", m_intControllerNumber, 0, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)

        Finally
            ' If the flag holds the same value as at entry, it is reset to False under the history
            ' lock. If another thread changed the flag in the meantime, it is left alone.
            If isHistoryUpdateInProcess = m_boolIsHistoryUpdateInProcess Then
                SyncLock m_objHistoryTablesUpdateLock
                    m_boolIsHistoryUpdateInProcess = False
                End SyncLock
            End If
        End Try

    End Sub
    ''' <summary>
    ''' The first call while connected starts a timer; later calls mark the house disconnected once
    ''' more than PingDisconnectionInSeconds have passed. With a 30-second setting, a first miss at
    ''' 10:00:00 followed by a call at 10:00:31 sets Disconnected. Once disconnected, each call only
    ''' logs.
    ''' </summary>
    Public Overridable Sub CheckIfHouseIsDisconnect()
        If Status.ConnectionStatus <> eConnectionStatus.Disconnected Then

            ' Start the disconnection period
            If m_boolIsCurrentlyDisconnected = False Then
                WriteErrorToFile("clsControllerManager", "CheckIfHouseIsDisconnect", m_intControllerNumber, 0, String.Format("Controller not response to Main Screen request - start timing for marking the house as disconnected."), 0, False, "", Nothing, Nothing, Nothing)
                m_boolIsCurrentlyDisconnected = True
                m_stmpDisconnection = Now()
                m_disconnectionTimer = 0
            End If

            ' Check if the house should be disconnected
            If Now.Subtract(m_stmpDisconnection).TotalSeconds > config_set.comm_set.PingDisconnectionInSeconds Then
                Status.ConnectionStatus = eConnectionStatus.Disconnected

                WriteErrorToFile("clsControllerManager", "CheckIfHouseIsDisconnect", m_intControllerNumber, 0, String.Format("Controller has been marked disconnected due to lack of communication."), 0, False, "", Nothing, Nothing, Nothing)

            End If
        Else
            ' GetTotalMemory(True) allows a garbage collection to run before the figure is read,
            ' so this log line can block briefly.
            WriteErrorToFile("clsControllerManager", "CheckIfHouseIsDisconnect", 0, 0, "Controller Disconnected! ---- GC.TotalMemoty:" & GC.GetTotalMemory(True).ToString, 0, False, "", Nothing, Nothing, Nothing)
        End If

    End Sub
    ''' <summary>
    ''' The flag is set under a lock on the instance, so it does not interleave with other code that
    ''' locks on Me.
    ''' </summary>
    Private Sub SetAlarmShow()
        SyncLock Me
            m_boolShowAlarm = True

        End SyncLock

    End Sub

    Private Sub AbortMainControllerTask()
        Try
            ' Any status other than RanToCompletion counts as still active here, so faulted or
            ' cancelled tasks also go through the cancel-and-replace steps.
            If Not m_objTask Is Nothing AndAlso m_objTask.Status <> TaskStatus.RanToCompletion Then
                If Not m_objCurrentRequestInProcess Is Nothing Then
                    ' This reads Properties(0) of the current request; if that property is
                    ' missing, the exception is caught and logged below.
                    Dim toto = String.Format("Cancelling the task processing request {0} with command id {1} for house {2}.", m_objCurrentRequestInProcess.Kind, m_objCurrentRequestInProcess.Properties(0).RequestedMenuID, m_objCurrentRequestInProcess.Properties(0).HouseNumber)

                    WriteLoggerFile("clsControllerManager", "AbortMainControllerTask", 0, 0, toto, 0, True, False, "", False, False, "", False)
                End If
                ' The Using block disposes the old source right after Cancel. A new source and
                ' token are then created so that later work starts with a token that is not
                ' cancelled.
                Using (m_tokenSource)
                    m_tokenSource.Cancel()
                End Using
                m_tokenSource = New CancellationTokenSource()
                m_cancellationToken = m_tokenSource.Token

                If Not m_objCurrentRequestInProcess Is Nothing Then
                    ' Only Cache requests are put back on the queue, so an interrupted cache
                    ' refresh is retried later. Interrupted requests of other kinds are dropped.
                    If m_objCurrentRequestInProcess.Kind = clsRNBLEngine.eRequestKind.Cache Then
                        RequestQueue.AddRequest(m_objCurrentRequestInProcess)
                    End If
                End If
            End If
        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "AbortMainControllerTask", m_intControllerNumber, 0, "Failed to abort controller's main thread: " & ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try
    End Sub

#End Region

#Region " Controller Alarm Handling."


    Private Sub InitializeGUIDataObject()
        ' Reset empties the DataSet and the data table, including their schema. The errors table
        ' is only cleared of rows, so its columns stay available for AddErrorToGUI.
        m_dsDataForGUI.Reset()
        m_dtErrorsForGUI.Clear()
        m_dtDataForGUI.Reset()
    End Sub


    Private Sub AddErrorToGUI(errorcode As Integer, datetime As DateTime, errordesc As String, errormsg As String)
        ' The values fill the errors table's columns in order, with the description and the
        ' message each written into two consecutive columns. The table must therefore have at
        ' least six columns in that order.
        m_dtErrorsForGUI.Rows.Add(errorcode, datetime, errordesc, errordesc, errormsg, errormsg)
    End Sub

#End Region

End Class
