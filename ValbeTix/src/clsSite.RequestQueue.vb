' Routes a site's incoming requests and keeps each controller's main screen refreshed.
' AddNewRequest sends most requests to the owning house's controller manager; search-type requests
' are either handled at once or put in the request queue. A single worker task, started by
' HandleNewRequests, drains that queue. StartMainScreenRequestsManager cancels any earlier polling
' run and starts one long-lived task: a touch loop that polls one controller with separate full
' and fast timers, or a web loop that alternates full and fast rounds over all controllers. Either
' loop raises RestartMainScreenProcess when it fails. ValidSendToAll decides which target houses
' can take a menu copied from a source house, and records errors per house.
Option Explicit On


Imports System.Collections.Generic

Imports System.Threading
Imports System.IO
Imports DalnoMex
Imports ValbeTix.clsRNBLEngine
Imports SolnoLio
Imports Velvono_Dates
Imports AC2000_Breeder
Imports System.Reflection
Imports Controller_Support
Imports ControllerVersion
Imports DevicesGroupsManager

Partial Friend Class clsSite

    Private Function GetVelvonoNetDebuggerRootFolder() As String
        Dim rootFolder As String = My.Application.Info.DirectoryPath
        ' Setting i past the upper bound ends the loop; the search stops at a folder ending in
        ' Projects\VelvonoNet (case-insensitive), or when the path gets as short as that suffix,
        ' and returns the last folder reached.
        For i As Short = 1 To 100
            ' Example: starting from C:\Work\Projects\VelvonoNet\bin\Debug, the first pass reaches
            ' ...\VelvonoNet\bin and the second reaches ...\Projects\VelvonoNet, which matches, so
            ' that folder is returned.
            rootFolder = Directory.GetParent(rootFolder).FullName
            If rootFolder.EndsWith("Projects\VelvonoNet", True, Nothing) Then
                i = 101
            End If
            If rootFolder.Length <= "Projects\VelvonoNet".Length Then
                i = 101
            End If
        Next
        Return rootFolder
    End Function

#Region "Public Functions"

    ''' <summary>
    ''' Returns the live dictionary, keyed by house number, that ValidSendToAll clears at the start
    ''' of each validation; key -1 holds a general failure that is not tied to one house.
    ''' </summary>
    Friend ReadOnly Property SendToAllErrors As Dictionary(Of Integer, Dictionary(Of eRNBLResult, String))
        Get
            Return Me.m_listValidationHouseFailed
        End Get
    End Property
    ''' <summary>
    ''' Gets or sets whether a search is in process.
    ''' </summary>
    Public Property IsSearchInProcess As Boolean
        Get
            Return Me.m_boolSearchInProcess
        End Get
        Set(ByVal value As Boolean)
            Me.m_boolSearchInProcess = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets whether full re-scan was requested.
    ''' </summary>
    Public Property IsFullReScan As Boolean
        Get
            Return Me.m_boolFullRescan
        End Get
        Set(ByVal value As Boolean)
            Me.m_boolFullRescan = value
        End Set
    End Property

    ''' <summary>
    ''' The same object that HandleNewRequests and its worker lock on, so anything added through
    ''' this property is seen by the worker's count check.
    ''' </summary>
    Private ReadOnly Property RequestQueue As clsRequestQueueManager
        Get
            Return Me.m_objRequestQueue
        End Get
    End Property

    ''' <summary>
    ''' Drops every controller number that now has a manager from the removed list, so the list
    ''' keeps only controllers that WatchController recorded and that are still missing.
    ''' </summary>
    Public Sub RemoveExistingControllersFromRemovedList()
        For Each controllerNumber In dicControllerManagers.LstControllersNumbers
            If m_listRemovedControllers.Contains(controllerNumber) Then
                m_listRemovedControllers.Remove(controllerNumber)
            End If
        Next
    End Sub

    Public ReadOnly Property Controllers As IEnumerable(Of cController)
        Get
            Return dicControllerManagers.LstControllers
        End Get
    End Property

    ''' <summary>
    ''' Stores the method that backgroundScanOn runs on its thread; until this is set,
    ''' backgroundScanOn starts nothing.
    ''' </summary>
    Public Sub SetRnblEngineDelegate(f As ThreadStart)
        m_backgroundScanThreadMethod = f
    End Sub

    ''' <summary>
    ''' Keeps at most one scan thread: a live thread makes this return at once, and a finished one
    ''' is dropped and replaced. The new thread is a background thread, so it does not keep the
    ''' process alive on exit.
    ''' </summary>
    Private Sub backgroundScanOn()
        If Not (IsNothing(m_backgroundScanThread)) Then
            If m_backgroundScanThread.IsAlive Then
                Exit Sub

            End If
            m_backgroundScanThread = Nothing


        End If

        If m_backgroundScanThreadMethod IsNot Nothing Then
            m_backgroundScanThread = New Thread(m_backgroundScanThreadMethod)
            m_backgroundScanThread.IsBackground = True
            m_backgroundScanThread.Start()
        End If
    End Sub

    ''' <summary>
    ''' Used only outside the touch configuration: records the controller number once in the removed
    ''' list and makes sure the background scan thread is running.
    ''' </summary>
    Private Sub WatchController(iController As Integer)
        If Not IsTouch Then
            If Not Me.m_listRemovedControllers.Contains(iController) Then
                Me.m_listRemovedControllers.Add(iController)
            End If

            backgroundScanOn()

        End If
    End Sub

    Public Property SearchProcessAborted() As Boolean
        Get
            Return m_boolSearchProcessAborted
        End Get
        Set(ByVal value As Boolean)
            m_boolSearchProcessAborted = value
        End Set
    End Property

    Public ReadOnly Property InterfaceConfiguration() As eInterfaceConfiguration
        Get
            Return Me.m_enumInterfaceConfiguration
        End Get
    End Property

    Public ReadOnly Property IsTouch As Boolean
        Get
            Return Me.m_enumInterfaceConfiguration = eInterfaceConfiguration.TOUCH
        End Get
    End Property


    Public ReadOnly Property DoneLoadingControllers As Boolean
        Get
            Return Me.m_boolDoneLoadingControllers
        End Get
    End Property

    ''' <summary>
    ''' Fills gaps in the configuration before it is used. A Nothing config is replaced by a new
    ''' one, a MaxSiteControllers of 0 becomes 32, an empty write folder takes the global default,
    ''' and a missing working folder is rebuilt.
    ''' </summary>
    Friend Sub SetGUIConfig(ConfigSet As GUIConfig)
        Dim changeWorkingFolder As Boolean = False
        m_objGUIConfig = ConfigSet
        If m_objGUIConfig Is Nothing Then
            m_objGUIConfig = New GUIConfig
            changeWorkingFolder = True
        End If
        ' VB string equality treats Nothing as equal to "", so a working folder that was never set
        ' also triggers the rebuild.
        If m_objGUIConfig.WorkingFolder = "" Then
            changeWorkingFolder = True
        End If
        If m_objGUIConfig.MaxSiteControllers = 0 Then
            m_objGUIConfig.MaxSiteControllers = 32
        End If
        If String.IsNullOrWhiteSpace(m_objGUIConfig.GlobalFolderAvailbleForWritingFiles) Then
            m_objGUIConfig.GlobalFolderAvailbleForWritingFiles = Global_Folder_Availble_For_Writing_Files
        End If

        ' Matches "D:" anywhere in the path. When no D drive exists, Replace changes every
        ' occurrence, so D:\Data\ becomes C:\Data\.
        If m_objGUIConfig.GlobalFolderAvailbleForWritingFiles.Contains("D:") Then
            Dim tmpFolderNAme = m_objGUIConfig.GlobalFolderAvailbleForWritingFiles

            If Not IsDriveDExist() Then
                m_objGUIConfig.GlobalFolderAvailbleForWritingFiles = tmpFolderNAme.Replace("D:", "C:")
            End If
        End If


        If changeWorkingFolder Then
            ' Example: for an executing assembly named App, the folder becomes the roaming AppData
            ' folder followed by \App\, with a trailing separator.
            m_objGUIConfig.WorkingFolder = System.Environment.GetFolderPath(System.Environment.SpecialFolder.ApplicationData) + "\" + System.Reflection.Assembly.GetExecutingAssembly.GetName.Name + "\"
            If RunFromVSDebugger() Then
                Dim fiInfo As New FileInfo(Assembly.GetExecutingAssembly.FullName)

                m_objGUIConfig.WorkingFolder = fiInfo.Directory.FullName + "\" + System.Reflection.Assembly.GetExecutingAssembly.GetName.Name
            End If
        End If

    End Sub

#End Region

#Region "internal functions"

    ''' <summary>
    ''' StartMainScreenRequestsManager cancels the running polling task before it starts a new one,
    ''' so this call replaces the loop instead of adding a second one.
    ''' </summary>
    Public Sub RestartMainScreenFunc()

        StartMainScreenRequestsManager()
    End Sub


    Public Sub HandleNewRequests()
        ' At most one worker runs; the worker clears this field, under the same lock, when it finds
        ' the queue empty, so a request queued meanwhile starts a new worker.
        SyncLock m_objRequestQueue
            If m_mainRequestTask Is Nothing Then
                m_mainRequestTask = Task.Run(Sub()
                                                 HandleNewRequestsWorkProcess()
                                             End Sub)
            End If
        End SyncLock
    End Sub
    ''' <summary>
    ''' Each pass checks the count under the lock and then takes a request outside it. When
    ''' GetRequest returns False, nothing is handled and the next pass checks the count again.
    ''' Requests are handled one at a time, in the order GetRequest returns them.
    ''' </summary>
    Public Sub HandleNewRequestsWorkProcess()

        Dim newRequest As clsRNBLEngine.RNBLRequest = Nothing
        Dim result As Boolean


        Do
            SyncLock m_objRequestQueue
                If m_objRequestQueue.Count = 0 Then
                    m_mainRequestTask = Nothing
                    Exit Do
                End If
            End SyncLock
            'Handle new request

            result = m_objRequestQueue.GetRequest(newRequest)


            If result Then

                WriteLoggerFile("clsSite", "HandleNewRequestsWorkProcess", 0, 0, "Request is being handled of kind " & newRequest.Kind.ToString(), 0, config_set.DebugSet.LogRequestsHandling)

                ' The second argument is False on this queued path, while AddNewRequest's direct
                ' path passes True.
                HandleSpecificRequest(newRequest, False)


            End If
            'Handle new request	


        Loop

    End Sub


    ''' <summary>
    ''' Aborts m_objThread only when it exists and is still alive; any other exception is not caught
    ''' here.
    ''' </summary>
    Private Sub AbortMainControllerThread()
        Try
            If m_objThread IsNot Nothing AndAlso m_objThread.IsAlive Then
                Me.m_objThread.Abort()
            End If
        Catch ex As ThreadAbortException
            WriteErrorToFile("clsSite", "AbortMainControllerThread", ERROR_LEVELS.med, 0, ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' In the web configuration, each main screen request also restarts the commands watchdog.
    ''' Every handled request resets the idle stopper, and nothing happens when the house has no
    ''' manager.
    ''' </summary>
    Public Sub GetMainScreen(Request As clsRNBLEngine.RNBLRequest, houseNumber As Integer)

        WriteLoggerFile("clsSite", "GetMainScreen", 0, 0, String.Format("Request House {0} Main Screen", houseNumber), , config_set.DebugSet.LogRequestsHandling, , , , False, , config_set.DebugSet.LogRequestsHandling)

        If (Not IsNothing(dicControllerManagers(houseNumber))) Then
            If InterfaceConfiguration = eInterfaceConfiguration.WEB Then
                Me.RestartCommandsRequestsWatchDogTimer()
            End If

            dicControllerManagers(houseNumber).GetMainScreen(Request)
            ResetMainScreenIdleStopper()

        End If

    End Sub

    ''' <summary>
    ''' Unlike GetMainScreen and GetFastMainScreen, this method never restarts the commands
    ''' watchdog; it only resets the idle stopper.
    ''' </summary>
    Public Sub GetComparisonScreen(Request As clsRNBLEngine.RNBLRequest, houseNumber As Integer)

        WriteLoggerFile("clsSite", "GetComparisonScreen", 0, 0, String.Format("Request House {0} GetComparisonScreen", houseNumber), , config_set.DebugSet.LogRequestsHandling, , , , False, , config_set.DebugSet.LogRequestsHandling)

        If (Not IsNothing(dicControllerManagers(houseNumber))) Then

            dicControllerManagers(houseNumber).GetComparisonScreen(Request)
            ResetMainScreenIdleStopper()

        End If

    End Sub


    Public Sub GetFastMainScreen(Request As clsRNBLEngine.RNBLRequest, houseNumber As Integer)

        If (Not IsNothing(dicControllerManagers(houseNumber))) Then
            If InterfaceConfiguration = eInterfaceConfiguration.WEB Then
                Me.RestartCommandsRequestsWatchDogTimer()
            End If


            dicControllerManagers(houseNumber).GetFastMainScreen(Request)
            ResetMainScreenIdleStopper()

        End If

    End Sub

    ''' <summary>
    ''' Either configuration gets exactly one polling task per call. The touch loop also starts the
    ''' fast stopper, because it times full and fast screens separately, while the web loop uses
    ''' only m_MainScreenStopper.
    ''' </summary>
    Friend Sub StartMainScreenRequestsManager()

        ' The previous source is cancelled and disposed before the new one replaces it, and the local token is
        ' captured so the new task watches this run's token, not the public token field.
        m_objMainScreenRequestsManagerToken?.Cancel()
        m_objMainScreenRequestsManagerToken?.Dispose()
        m_objMainScreenRequestsManagerToken = New CancellationTokenSource
        Dim token As CancellationToken = m_objMainScreenRequestsManagerToken.Token

        ' Stopwatch.Start does not reset a running watch, so after a restart the first interval
        ' check can pass right away.
        m_MainScreenStopper.Start()

        If (IsTouch) Then

            WriteLoggerFile("clsSite", "StartMainScreenRequestsManager", 0, 0, "Start TOUCH Main Screen Task", , True, False, , , True)

            ' The token is also passed to StartNew, so a run cancelled before it begins never
            ' starts.
            Task.Factory.StartNew(Sub() TouchMainScreenRequestManager(token), token)
            m_FastMainScreenStopper.Start()
        Else

            WriteLoggerFile("clsSite", "StartMainScreenRequestsManager", 0, 0, "Start WEB Main Screen Task", , True, False, , , True, , True)


            Try
                Task.Factory.StartNew(Sub() WebMainScreenRequestManager(token), token)
            Catch ex As Exception
                WriteErrorToFile("clsSite", "StartMainScreenRequestsManager", ERROR_LEVELS.med, 0, ex.ToString())

            End Try


        End If

    End Sub

    ''' <summary>
    ''' Polls only the first controller manager. The loop runs until the shared
    ''' clsControllerManager.IsColdStart becomes True. Any exception, including the
    ''' OperationCanceledException from a cancelled token, is logged and raises
    ''' RestartMainScreenProcess before the task ends.
    ''' </summary>
    Private Sub TouchMainScreenRequestManager(ByVal token As CancellationToken)


        Dim _controller As clsControllerManager
        If dicControllerManagers.LstManagers.Count <> 0 Then
            _controller = dicControllerManagers.LstManagers(0)
        Else
            _controller = Nothing

        End If


        If IsNothing(_controller) Then
            WriteErrorToFile("clsSite", "TouchMainScreenRequestManager", ERROR_LEVELS.med, 0, "TOUCH Controller is Not Connected")
            ' With no manager loaded there is nothing to poll, so a restart is requested and this
            ' run ends.
            RaiseEvent RestartMainScreenProcess()
            Return
        End If


        WriteLoggerFile("clsSite", "TouchMainScreenRequestManager", 0, 0, "TOUCH Main Screen Task Is Starting", , True, False, , , True)
        ' Cleared here so the loop below starts; setting it to True anywhere ends the loop after
        ' the current pass.
        clsControllerManager.IsColdStart = False
        'We using 2 differences MainScreen's in Touch systems
        '1. Fast MainScreen Every SUnit of Time ==> MainScreenSUnit Field in Vitual address ==>Fast Keys
        '2. Full Main screen Every Minute

        While Not clsControllerManager.IsColdStart
            Try
                token.ThrowIfCancellationRequested

                ' A full screen takes precedence: in a pass where both timers are due, only the
                ' full screen runs, and the fast check waits for a later pass.
                If (m_MainScreenStopper.ElapsedMilliseconds >= MainScreenRefreshIntervalInMs) Then    'This is the main Screen Full Screen time check

                    ' Reset and then Start restarts the timer before processing, so each interval
                    ' is measured from the start of the previous full screen, not from its end.
                    m_MainScreenStopper.Reset()
                    m_MainScreenStopper.Start()
                    _controller.ProcessRequestMainScreen(token)
                    Me.RestartCommandsRequestsWatchDogTimer() 'Restart the commands watchdog

                Else

                    If (m_FastMainScreenStopper.ElapsedMilliseconds >= FastMainScreenRefreshIntervalInMs) Then        'This is the main Screen Fast Screen
                        m_FastMainScreenStopper.Reset()
                        m_FastMainScreenStopper.Start()

                        _controller.ProcessRequesFastMainScreen(token)
                        Me.RestartCommandsRequestsWatchDogTimer() 'Restart the commands watchdog

                    End If

                End If

            Catch ex As Exception
                WriteErrorToFile("clsSite", "TouchMainScreenRequestManager", ERROR_LEVELS.med, 0, ex.ToString())

                RaiseEvent RestartMainScreenProcess()
                Return
            End Try


        End While

        ' If the loop ended through a cold start while cancellation was also requested, this
        ' throws, and because the token matches the one given to StartNew, the task ends as
        ' cancelled instead of completed.
        token.ThrowIfCancellationRequested

    End Sub


    ''' <summary>
    ''' Runs a round every fast interval times (controllers + 1), using the controller count read
    ''' once when the task starts. Rounds alternate between full and fast screens, and houses that
    ''' are currently being pinged are skipped.
    ''' </summary>
    Private Sub WebMainScreenRequestManager(ByVal token As CancellationToken)

        Dim houseStatus As New clsHouseStatus()
        WriteLoggerFile("clsSite", "WebMainScreenRequestManager", 0, 0, "WEB Main Screen Task Is Starting", , True, False, , , True)
        Dim mainScreenInitiator As Boolean
        Dim controllersCount As Integer = dicControllerManagers.LstManagers.Count
        Try

            ' This loop has no normal exit; it ends only through an exception, and cancellation
            ' arrives as one and is logged like any other error. Any other failure starts the
            ' task again, as the touch task does.
            While (1)

                token.ThrowIfCancellationRequested
                ' Example: with 3 controllers and a fast interval of 1000 ms, a round starts once
                ' 4000 ms have passed since the last one.
                If (m_MainScreenStopper.ElapsedMilliseconds >= FastMainScreenRefreshIntervalInMs * (controllersCount + 1)) Then
                    m_MainScreenStopper.Reset()
                    m_MainScreenStopper.Start()
                    ' The flag starts as False, so the first round after a start is a full screen,
                    ' the second is fast, and so on.
                    mainScreenInitiator = Not mainScreenInitiator

                    For Each controller In dicControllerManagers.LstManagers
                        If Not (m_objPingInProccesList.Contains(controller.ControllerNumber)) Then
                            Dim s As Date = DateTime.Now
                            Dim f As Date = DateTime.Now

                            If (mainScreenInitiator) Then
                                s = DateTime.Now
                                controller.ProcessRequestMainScreen(token)
                                f = DateTime.Now
                                ' Start and end show minute:second:millisecond, while TIME is the
                                ' DateDiff count in whole seconds.
                                WriteLoggerFile("clsSite", "WebMainScreenRequestManager", 0, 0, String.Format("FULL Main Screen (House: {0}) Performance: START: {1}:{2}:{3} END: {4}:{5}:{6} TIME: {7}", controller.ControllerNumber, s.Minute, s.Second, s.Millisecond, f.Minute, f.Second, f.Millisecond, DateDiff(DateInterval.Second, s, f)), , True, True, , , True)
                            Else
                                s = DateTime.Now
                                controller.ProcessRequesFastMainScreen(token)
                                f = DateTime.Now
                                WriteLoggerFile("clsSite", "WebMainScreenRequestManager", 0, 0, String.Format("Fast Main Screen (House: {0}) Performance: START: {1}:{2}:{3} END: {4}:{5}:{6} TIME: {7}", controller.ControllerNumber, s.Minute, s.Second, s.Millisecond, f.Minute, f.Second, f.Millisecond, DateDiff(DateInterval.Second, s, f)), , True, True, , , True)
                            End If

                        End If

                    Next
                End If

            End While
        Catch ex As Exception
            WriteErrorToFile("clsSite", "WebMainScreenRequestManager", ERROR_LEVELS.med, 0, ex.ToString())
            If Not token.IsCancellationRequested Then RaiseEvent RestartMainScreenProcess()
        End Try

    End Sub

#End Region


    ''' <summary>
    ''' Routes by kind. Search-type requests are handled at once on the caller's thread when the
    ''' site is web and its controllers have finished loading; otherwise they are queued. All other
    ''' kinds go to a house's manager.
    ''' </summary>
    Public Sub AddNewRequest(ByVal newRequest As RNBLRequest)

        Select Case newRequest.Kind
            Case eRequestKind.Search, eRequestKind.SearchRange, eRequestKind.ControllersMenuLayout, eRequestKind.SiteControllersInfo

                If InterfaceConfiguration = eInterfaceConfiguration.WEB AndAlso DoneLoadingControllers Then
                    Me.HandleSpecificRequest(newRequest, True)
                Else
                    Me.RequestQueue.AddRequest(newRequest)
                End If


            Case eRequestKind.SendToAll
                ' The request goes to the manager of the house named by
                ' RequestedControllerToSendToAll, once for each property that names that house.
                For i As Integer = 0 To newRequest.Properties.Count - 1
                    If (newRequest.Properties(i).HouseNumber = newRequest.RequestedControllerToSendToAll) Then
                        dicControllerManagers(newRequest.Properties(i).HouseNumber).AddNewRequest(newRequest)
                    End If
                Next
            Case Else
                ' Every web request except a controller menu layout restarts the commands watchdog
                ' before it is passed on.
                If InterfaceConfiguration = eInterfaceConfiguration.WEB AndAlso (newRequest.Kind <> eRequestKind.ControllerMenuLayout) Then
                    Me.RestartCommandsRequestsWatchDogTimer()
                End If
                ' Routes by the first property's house, so the request needs at least one
                ' property; LINQ First throws on an empty sequence.
                dicControllerManagers(newRequest.Properties.First.HouseNumber).AddNewRequest(newRequest)
        End Select
    End Sub

    ''' <summary>
    ''' Resets both result collections, asks ValidSentToAll which kind of copy the menu allows, and
    ''' then checks each target. A target with a controller whose version can receive is added to
    ''' the suitable list and then compared with the source. A failed comparison moves the house to
    ''' the errors instead. Targets with no controller, or with a version that cannot receive, are
    ''' only logged and end up in neither collection.
    ''' </summary>
    Friend Sub ValidSendToAll(SourceHouseNumber As Integer, destinationHousesList As List(Of Integer), TokenID As String, MenuID As Integer)
        WriteLoggerFile("clsSite", "ValidSendToAll", 0, 0, "Validation of Suitable houses for Send To All started", 0, True)
        Dim listErrorsPerHouse As New Dictionary(Of eRNBLResult, String)
        Dim errorString As String = String.Empty
        Try

            Dim textOfcanSendToAll As SendToAllOptions = SendToAllOptions.NotAllowed

            Dim sourceController As cController = dicControllerManagers.Item(SourceHouseNumber).Controller

            If sourceController IsNot Nothing Then      'House source should be found in this site.

                m_listSuitableHouses.Clear()
                m_listValidationHouseFailed.Clear()
                textOfcanSendToAll = ValidSentToAll(MenuID, sourceController)


                For Each targetHouse In destinationHousesList

                    listErrorsPerHouse.Clear()

                    Dim targetController = dicControllerManagers.Item(targetHouse).Controller
                    If (targetController IsNot Nothing) Then
                        If CheckTargetHouseVersionValidForReceive(sourceController, targetController) Then

                            m_listSuitableHouses.Add(targetHouse)

                            ' The source house can appear among the targets; it skips all
                            ' comparisons and stays suitable.
                            If Not SourceHouseNumber = targetHouse Then
                                Select Case textOfcanSendToAll
                                    Case SendToAllOptions.ApplyAll
                                        If Not CompareRelays(sourceController, targetController, MenuID) Then
                                            ' The message key and house number are joined by "||";
                                            ' for house 4 the result is
                                            ' "LangKey_SendToAllErr_RelaysDiff||4".
                                            errorString = $"LangKey_SendToAllErr_RelaysDiff{"||"}{targetHouse}"
                                        End If
                                    Case SendToAllOptions.parameters_pressure

                                        Select Case MenuID
                                            ' Covers menus 7 through 11 inclusive; any other menu
                                            ' id under this option gets no check and stays
                                            ' suitable.
                                            Case 7 To 11
                                                If sourceController.TablesPreferencesInitiatorObj.levelcontrol <> targetController.TablesPreferencesInitiatorObj.levelcontrol Then
                                                    errorString = "Tables do not Match  " & targetHouse
                                                End If
                                        End Select

                                    Case SendToAllOptions.Table

                                        ' Only the first mismatch is reported: a house whose
                                        ' growing zones differ is not also checked for analog
                                        ' input cards.
                                        If sourceController.GrowingZones <> targetController.GrowingZones Then
                                            errorString = $"LangKey_SendToAllErr_GrowingZoneDiff{"||"}{targetHouse}"
                                        ElseIf sourceController.NumberOfAnalogInoutCards <> targetController.NumberOfAnalogInoutCards Then
                                            errorString = $"LangKey_SendToAllErr_NumberOfAnalogInputDiff{"||"}{targetHouse}"
                                        End If

                                End Select
                            End If

                            If String.Equals(errorString, String.Empty) Then
                                If Not m_listSuitableHouses.Contains(targetHouse) Then
                                    m_listSuitableHouses.Add(targetHouse)
                                End If


                                Continue For
                            Else
                                ' The house was added as suitable above, so it is recorded as
                                ' failed and then taken back out of the suitable list.
                                AddSendToAllError(targetHouse, errorString)

                                m_listSuitableHouses.Remove(targetHouse)
                                ' Cleared so the next target starts without this house's error; on
                                ' the success path it is already empty.
                                errorString = String.Empty
                            End If
                        Else
                            WriteErrorToFile("clsSite", "ValidSendToAll", ERROR_LEVELS.med, 0, $"House {targetController} Version is not  Valid For Receive")
                        End If


                    Else
                        WriteErrorToFile("clsSite", "ValidSendToAll", ERROR_LEVELS.med, 0, $"House {targetHouse} is not in the controllers list")
                    End If


                Next

            Else
                WriteErrorToFile("clsSite", "ValidSendToAll", ERROR_LEVELS.med, 0, $"House {SourceHouseNumber} is not in the controllers list")
            End If

        Catch ex As Exception
            ' Any exception stops the remaining targets. Houses already checked keep their
            ' results, and the failure is recorded under key -1.
            AddSendToAllError(-1, "LangKey_SendToAllErr_General")
            WriteErrorToFile("clsSite", "ValidSendToAll", ERROR_LEVELS.med, 0, ex.ToString())

        End Try
    End Sub

End Class
