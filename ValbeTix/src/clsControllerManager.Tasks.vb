' Partial class part that turns finished controller work into replies to whoever queued a request,
' and runs the background tasks behind those replies: request tasks, the cache-refresh task and a
' periodic overview update. Handlers such as StopSiren, LogIn and the status readers store their
' result in shared fields like m_objRequestReturn and then call NotifyRequestApplicant.
' NotifyRequestApplicant picks the matching payload for each request kind and hands it to
' RequestQueue.ReturnRequest. Request work and cache work each get their own cancellation token
' source, and Dispose cancels and waits for both before freeing the shared tables, tasks and
' timers.
Option Strict On

Imports DalnoMex
Imports GatewayCommObjects
Imports DeviceManager.clsDeviceManager
Imports GalConfiguration
Imports RSW2_Tables
Imports System.IO
Imports RSW2_Tables.General
Imports Newtonsoft.Json
Imports ValbeTix.clsControllerWatchDogManager
Imports ValbeTix.clsRNBLEngine
Imports System.Threading

Partial Public Class clsControllerManager
    Implements IDisposable

    ''' <summary>
    ''' Holds the house row, requested field names, units and callback of one web dashboard request
    ''' together, so they can be passed on as one object.
    ''' </summary>
    Private Class WEBDashboardRequest
        Public WebDashboardCallback As clsControllerManager.DashboardLoadCallback
        Public ListStrDashboardFields As List(Of String)
        Public HouseDashboardRow As DataRow
        Public DashboardUnits As UnitsHolder

        Public Sub New(HouseDashboardRow As DataRow, DashboardFields As List(Of String), WebDashboardCallback As clsControllerManager.DashboardLoadCallback, DashboardUHolder As UnitsHolder)
            Me.WebDashboardCallback = WebDashboardCallback
            ListStrDashboardFields = DashboardFields
            Me.HouseDashboardRow = HouseDashboardRow
            Me.DashboardUnits = DashboardUHolder
        End Sub
    End Class

#Region "Controller requests handling"
    ''' <summary>
    ''' Replies only when notificationMessage is empty; a non-empty message takes the other branch
    ''' and shows a notification, so no callback is fired for that call. HouseNumber is used only by
    ''' the SendToAll reply.
    ''' </summary>
    Friend Sub NotifyRequestApplicant(Request As RNBLRequest, Result As eRNBLResult, Optional dtMetaData As Data.DataTable = Nothing, Optional notificationMessage As String = Nothing, Optional notificationType As NotificationType = NotificationType.NT_Message, Optional ByRef CachedDataSet As Data.DataSet = Nothing, Optional MainScreenDataSet As DataSet = Nothing, Optional HouseNumber As Integer = 0)
        ' Cache requests are made internally and have no applicant, so nothing is returned or
        ' shown for them.
        If Request IsNot Nothing AndAlso Request.Kind = eRequestKind.Cache Then
            Exit Sub
        End If
        If String.IsNullOrEmpty(notificationMessage) Then
            Dim dsTempDataForGUI As DataSet = Nothing

            ' The reply dataset is chosen in this order: MainScreenDataSet if given, else the
            ' shared m_dsDataForGUI when no cached set is given, else CachedDataSet.
            If MainScreenDataSet IsNot Nothing Then
                dsTempDataForGUI = MainScreenDataSet
            ElseIf CachedDataSet Is Nothing Then
                dsTempDataForGUI = m_dsDataForGUI
            Else
                dsTempDataForGUI = CachedDataSet
            End If

            If dtMetaData IsNot Nothing Then
                Try
                    ' The metadata table is always sent under the fixed name "MDT", which is what
                    ' the Contains check below looks for.
                    dtMetaData.TableName = "MDT"
                Catch ex As Exception
                    Utilities.WriteErrorToFile("clsControllerManager", "NotifyRequestApplicant", CByte(m_intControllerNumber), 0, "Error accessing table's metadata table: " & ex.ToString)
                End Try
                ' A copy is added only when no "MDT" table is present yet, so an older metadata
                ' table already in the dataset is kept and the new one is dropped.
                If Not dsTempDataForGUI.Tables.Contains(dtMetaData.TableName) Then
                    dsTempDataForGUI.Tables.Add(dtMetaData.Copy)
                End If
            End If
            ' The errors table is attached only to live datasets, not to a cached one. The lock
            ' guards the shared dataset against another thread adding the same table between the
            ' Contains check and the Add.
            If CachedDataSet Is Nothing AndAlso dsTempDataForGUI IsNot Nothing Then
                SyncLock dsTempDataForGUI
                    If Not dsTempDataForGUI.Tables.Contains(m_dtErrorsForGUI.TableName) Then
                        dsTempDataForGUI.Tables.Add(m_dtErrorsForGUI.Copy)
                    End If
                End SyncLock
            End If

            Try
                ' Any failure while replying, including a missing first entry in Properties, is
                ' only logged. The request then gets no callback.
                If Request.Callback IsNot Nothing Then
                    If IsRoom Then
                        Utilities.WriteLoggerFile("clsControllerManager", "NotifyRequestApplicant", CByte(m_intControllerNumber), 0, $"[Request Kind: '{Request.Kind.ToString}'],[Request Menu: '{Request.Properties(0).RequestedMenuID}'],[Request Room: '{RoomNumber}'] Callback is now being fired", 0, config_set.DebugSet.LogRequestsHandling, False, "", False, False, "", config_set.DebugSet.LogRequestsHandling)
                    Else
                        Utilities.WriteLoggerFile("clsControllerManager", "NotifyRequestApplicant", CByte(m_intControllerNumber), 0, $"[Request Kind: '{Request.Kind.ToString}'],[Request Menu: '{Request.Properties(0).RequestedMenuID}'] Callback is now being fired", 0, config_set.DebugSet.LogRequestsHandling, False, "", False, False, "", config_set.DebugSet.LogRequestsHandling)
                    End If
                    Select Case Request.Kind
                        Case eRequestKind.Table, eRequestKind.TableIgnoreCache
                            ' ReturnRequest gets the house, room, menu, request ID and dataset,
                            ' and it gives back the queued requests that asked for this same
                            ' table.
                            Dim lstAllTokensOfTable As List(Of RNBLRequest) = RequestQueue.ReturnRequest(Request, Result, {Request.Properties(0).HouseNumber, Request.Properties(0).RoomNumber, Request.Properties(0).RequestedMenuID, Request.ID, dsTempDataForGUI})
                            ' If TEST evironment, export the TableDataset thar is about to be sent to GUI
                            If config_set.comm_set.IsTestEnvironment Then
                                Call ExportDataForTesting(dsTempDataForGUI, Request.Properties(0).RequestedMenuID)
                            End If
                            ' On success, each other waiting token is given the table built for
                            ' this request's token, so later lookups by those tokens find it in
                            ' the tables manager. For example, if tokens A and B both asked for
                            ' menu 5 and A was served, the table of A is inserted under B.
                            If lstAllTokensOfTable IsNot Nothing AndAlso Result = eRNBLResult.API_SUCCESS Then
                                For Each lkpToken As RNBLRequest In lstAllTokensOfTable
                                    If lkpToken.TokenID <> Request.TokenID Then
                                        ' Insert the new table which was sent to RequestApplicant into the table manager:
                                        m_objTablesManager.InsertNewTable(lkpToken.TokenID, m_intMenuInProcess, Me(Request.TokenID, m_intMenuInProcess))
                                    End If
                                Next
                            End If
                        ' These kinds fall through with no ReturnRequest call here.
                        Case eRequestKind.ControllersMenuLayout, eRequestKind.SiteControllersInfo, eRequestKind.LockController, eRequestKind.UnlockController
                        Case eRequestKind.ControllerMenuLayout
                            ' The layout reply carries m_objRequestReturn, which the layout
                            ' handler fills before calling this method.
                            RequestQueue.ReturnRequest(Request, Result, {Request.Properties(0).HouseNumber, Request.Properties(0).RoomNumber, m_objRequestReturn, Request.ID})
                        Case eRequestKind.Save
                            RequestQueue.ReturnRequest(Request, Result, {Request.Properties(0).HouseNumber, Request.Properties(0).RoomNumber, Request.Properties(0).RequestedMenuID, Request.ID, m_boolIsSavedSuccessful})
                        Case eRequestKind.SendToAll
                            ' SendToAll uses the HouseNumber argument instead of the request's own
                            ' house, plus the per-house send results and the save flag.
                            RequestQueue.ReturnRequest(Request, Result, {HouseNumber, Request.Properties(0).RoomNumber, Request.Properties(0).RequestedMenuID, Request.ID, Request.Properties(0).HousesSendResult, m_boolIsSavedSuccessful})
                        Case eRequestKind.StopSiren
                            RequestQueue.ReturnRequest(Request, Result, {Request.Properties(0).HouseNumber, Request.Properties(0).RoomNumber, Request.ID})
                        Case eRequestKind.ControllerStatus
                            ' m_objRequestReturn holds the clsControllerStatus set by
                            ' GetControllerStatusTouch or GetControllerStatusOld just before they
                            ' call here.
                            RequestQueue.ReturnRequest(Request, Result, {Request.Properties(0).HouseNumber, Request.Properties(0).RoomNumber, Request.ID, m_objRequestReturn})
                    End Select
                End If
            Catch ex As Exception
                Utilities.WriteErrorToFile("clsControllerManager", "NotifyRequestApplicant", CByte(m_intControllerNumber), 0, ex.ToString)
            End Try
        Else
            Select Case notificationType
                Case NotificationType.NT_Message
                    ' A message may come with no request; the notification then carries no token.
                    If Request IsNot Nothing Then
                        OnShowNotification(m_intControllerNumber, RoomNumber, Request.TokenID, notificationMessage, eNotificationType.NT_Message)
                    Else
                        OnShowNotification(m_intControllerNumber, RoomNumber, Nothing, notificationMessage, eNotificationType.NT_Message)
                    End If
                Case NotificationType.NT_ERROR
                    OnShowNotification(m_intControllerNumber, RoomNumber, Request.TokenID, notificationMessage, eNotificationType.NT_Error)
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Writes the dataset as XML into the testing folder, creating the folder first. Failures are
    ''' logged and never thrown to the caller.
    ''' </summary>
    Private Sub ExportDataForTesting(Data As DataSet, MenuID As Integer)
        Try
            Dim TestingFolder As String = modConsts.TestingFolder
            Dim FileName As String
            If Not Directory.Exists(TestingFolder) Then
                Directory.CreateDirectory(TestingFolder)
            End If

            ' The folder and file name are joined with no separator. For menu ID 12 the name is
            ' the folder value directly followed by "12_DataSet.xml", so the folder value must end
            ' with a path separator.
            FileName = String.Format("{0}{1}_DataSet.xml", TestingFolder, MenuID)
            Data.WriteXml(FileName)

        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "ExportDataForTesting", 0, 0, $"Failed to export menu id '{MenuID}' to dataset xml.")
            Utilities.WriteErrorToFile("clsControllerManager", "ExportDataForTesting", 0, 0, ex.Message)
        End Try
    End Sub
#End Region

#Region "Tasks and their actions"
    ''' <summary>
    ''' m_objTask holds only the latest task, and ActivateCache reads its status. When the task
    ''' was made with a token already cancelled (Start refuses it), the shared token source is
    ''' replaced and the task is started once more.
    ''' </summary>
    Private Sub RunTask(TaskSub As Action(Of Object), Parameter As Object)
        ' Every task made here shares m_cancellationToken, so one Cancel on m_tokenSource stops
        ' all of them that have not started yet.
        Try
            m_objTask = New Task(TaskSub, Parameter, m_cancellationToken)
            m_objTask.Start()
        Catch ex As InvalidOperationException When m_objTask.IsCanceled
            Utilities.WriteErrorToFile("clsControllerManager", "RunTask", 0, 0, ex.Message)
            ' Later calls and Dispose use this new source, because RunTask and Dispose both read
            ' m_tokenSource and m_cancellationToken.
            m_tokenSource = New CancellationTokenSource()
            m_cancellationToken = m_tokenSource.Token

            m_objTask = New Task(TaskSub, Parameter, m_cancellationToken)
            m_objTask.Start()
        End Try
    End Sub
#Region "StopSiren"
    ''' <summary>
    ''' Reports API_SUCCESS or API_ERROR from the controller's boolean result.
    ''' NotifyRequestApplicant then returns it through the StopSiren reply.
    ''' </summary>
    Private Sub StopSiren(Request As RNBLRequest)
        Dim enuResult As eRNBLResult

        If Controller.StopSiren() Then
            enuResult = eRNBLResult.API_SUCCESS
        Else
            enuResult = eRNBLResult.API_ERROR
        End If
        NotifyRequestApplicant(Request, enuResult)
    End Sub
#End Region

#Region "Login/Logout"
    Private Sub LogIn(Request As RNBLRequest)
        ' Logs in with two empty strings for user and password, and turns the boolean result into
        ' the request's reply.
        If Controller.LogIn("", "") Then
            NotifyRequestApplicant(Request, eRNBLResult.API_SUCCESS)
        Else
            NotifyRequestApplicant(Request, eRNBLResult.API_ERROR)
        End If
    End Sub
#End Region

#Region "GetControllerStatus"
    ''' <summary>
    ''' While the controller is on its main screen the method returns with no reply at all, so the
    ''' applicant gets no callback for this request.
    ''' </summary>
    Friend Overridable Sub GetControllerStatus(Request As RNBLRequest)
        If Controller.IsOnMainScreen Then
            Exit Sub
        End If
        ' Platinum-family controllers take the Touch path, which reads the lock flags and the
        ' active-alarm siren. Every other controller reads alarms and users directly.
        If Utilities.IsPLatinumFamily(Controller.ControlType) Then
            GetControllerStatusTouch(Request)
        Else
            GetControllerStatusOld(Request)
        End If
    End Sub

    Friend Sub GetControllerStatusTouch(Request As RNBLRequest)
        Dim objData As New clsControllerStatus
        ' This call is outside the Try, so a failure here reaches the caller and sends no
        ' API_ERROR reply.
        Dim objCurrentOverview As clsOverviewStatus = Controller.ExportOverviewStatus(Request.ClientLanguage)

        Try
            objData.ControllerDT = objCurrentOverview.ControllerDT
            objData.GrowthDay = objCurrentOverview.GrowthDay
            If Not Controller.IsOnMainScreen Then
                objData.HouseBroodingMode = CType(objCurrentOverview.HouseBoordingStatus, eHouseBroodingMode)
            End If
            objData.IsLocked = False
            ' The locked event fires once for each lock. For example, a first call while locked
            ' sets IsControllerLockedEvent, raises OnSystemLockedOK and reports IsLocked True. A
            ' second call, still locked, finds the flag set and reports False with no event.
            If Controller.ControllerLocked AndAlso Not Controller.IsControllerLockedEvent Then
                Controller.IsControllerLockedEvent = True
                objData.IsLocked = True
                Utilities.WriteLoggerFile("clsControllerManager", "GetControllerStatusTouch", 0, 0, "Controller is locked. Event is raised.", 0, config_set.DebugSet.LogRequestsHandling)
                OnSystemLockedOK(Me.ControllerNumber, Me.RoomNumber, True)
            End If

            Try
                ' A failure reading the siren only leaves SirenStatus at its default. The status
                ' is still returned as a success.
                If m_structActiveAlarm.IsSirenOnExist Then
                    Utilities.WriteLoggerFile("clsControllerManager", "GetControllerStatusTouch", CByte(m_intControllerNumber), 0, String.Format("SIREN TRUE"), 0, True)
                    objData.SirenStatus = eSirenStatus.SIREN_ON
                Else
                    Utilities.WriteLoggerFile("clsControllerManager", "GetControllerStatusTouch", CByte(m_intControllerNumber), 0, String.Format("SIREN FALSE"), 0, True)
                    objData.SirenStatus = eSirenStatus.SIREN_OFF
                End If
            Catch ex As Exception
                Utilities.WriteErrorToFile("clsControllerManager", "GetControllerStatus", CByte(m_intControllerNumber), 0, "Error background reading of controller's alarms: " & ex.ToString)
            End Try
            ' The result is always stored, but a reply is sent only for ControllerStatus requests.
            ' Other kinds that call this method can read the status from m_objRequestReturn.
            m_objRequestReturn = objData
            If Request.Kind = eRequestKind.ControllerStatus Then
                NotifyRequestApplicant(Request, eRNBLResult.API_SUCCESS)
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "GetControllerStatus", CByte(m_intControllerNumber), 0, "Error getting current controller status: " & ex.ToString)
            NotifyRequestApplicant(Request, eRNBLResult.API_ERROR)
        End Try
    End Sub

    Friend Sub GetControllerStatusOld(Request As RNBLRequest)
        Dim objData As New clsControllerStatus
        Dim objCurrentOverview As clsOverviewStatus

        Try
            objCurrentOverview = Controller.ExportOverviewStatus(Request.ClientLanguage)
            objData.ControllerDT = objCurrentOverview.ControllerDT
            objData.GrowthDay = objCurrentOverview.GrowthDay
            objData.HouseBroodingMode = CType(Controller.HouseBroodingMode, eHouseBroodingMode)

            'Read Alarms immediately
            Try
                ' Alarms are read now, on this thread, so that m_structAlarm is current before the
                ' global alarm status is checked.
                ReadAlarmsThread("GetControllerStatusOld")
                If m_structAlarm.Global_Alarm_Status = Alarm_Status.ON Then
                    objData.SirenStatus = eSirenStatus.SIREN_ON
                Else
                    objData.SirenStatus = eSirenStatus.SIREN_OFF
                End If
            Catch ex As Exception
                Utilities.WriteErrorToFile("clsControllerManager", "GetControllerStatusOld", 0, 0, "Error background reading of controller's alarms: " & ex.ToString)
            End Try

            SyncLock m_lstUsers
                m_lstUsers = Controller.GetUsers()
            End SyncLock
            objData.Users = m_lstUsers
            ' Lock state comes from the users list. With zero users, or a single user named after
            ' PasswordLevel.User, the controller counts as unlocked. With any other list, such as
            ' two users, it counts as locked.
            If objData.Users.Count > 0 Then
                'In positive scenario there's at least one element which is User.
                'If Controller is transfered to Touch model (or the controller already has a pre-configured password) then:
                'The Controller supports  MultiUsersLogin configuration => The 'objData.IsLocked' = True
                If objData.Users.Count = 1 AndAlso objData.Users(0).Username = PasswordLevel.User.ToString Then
                    m_boolIsLocked = False
                Else
                    objData.IsLocked = True
                    m_boolIsLocked = True
                End If
            Else
                'Controller does NOT support MultiUsersLogin configuration => The 'objData.IsLocked' = False
                m_boolIsLocked = False
            End If

            ' ### START. That code is a workaround!!!! When controller is finally transfer to Touch there shouldn't be such condition.
            objData.IsLocked = m_boolIsLocked
            ' ### END.

            m_objRequestReturn = objData
            ' Unlike the Touch path, this path replies for every request kind that reaches it.
            NotifyRequestApplicant(Request, eRNBLResult.API_SUCCESS)
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "GetControllerStatus", CByte(m_intControllerNumber), 0, "Error getting current controller status: " & ex.ToString)
            NotifyRequestApplicant(Request, eRNBLResult.API_ERROR)
        End Try
    End Sub


#End Region

#End Region

#Region "History tables"

    Public Sub StartHistoryTablesUpdate()
        ' Passes straight on to the history update manager, which drives the later
        ' UpdateHistoryTable calls.
        historyUpdateMngObj.StartHistoryTablesUpdate()
    End Sub
    Public Sub DoneUpdateHistoryTables()
        ' Raises SetHistoryTable with no data to tell listeners the history pass is finished.
        EventManagerObj.Raise_Event(clsEventsManager.Events.SetHistoryTable, ControllerNumber, 0, Nothing, 0, "DoneUpdateHistoryTables")
    End Sub
    Public Sub UpdateHistoryTable(menuID As Integer)
        ' A fresh GUID token keeps each history refresh apart from other requests for the same
        ' menu. The TableIgnoreCache kind makes the table be read again instead of served from the
        ' cache.
        Dim Token As String = System.Guid.NewGuid.ToString
        CreateCacheRequest(menuID, Token, eRequestKind.TableIgnoreCache)
    End Sub
#End Region

#Region "Cache task"

#Region "Activating cache proccess"
    Private Sub ActivateCache(Optional IsCheckConfiguration As Boolean = True, Optional Request As RNBLRequest = Nothing)
        ' Nothing happens when the cache is not available.
        If CheckIsCacheAvailable() Then
            ' The branch is chosen from m_objTask, the latest RunTask task, and not from the cache
            ' task's own status. If either task was never made, a new cache task with a new token
            ' is started.
            If m_objUpdateCacheTask Is Nothing OrElse m_objTask Is Nothing Then
                'If the proccess of updating the cache wasn't even activated then we create the taks and activate it.
                CreateCacheTask(IsCheckConfiguration, Request)
            ElseIf m_objTask IsNot Nothing AndAlso m_objTask.Status = System.Threading.Tasks.TaskStatus.RanToCompletion Then
                'If the previous proccess of updating the cache was already completed, then delete it and create new process
                CreateCacheTask(IsCheckConfiguration, Request, False)
            ElseIf m_objUpdateCacheTask IsNot Nothing AndAlso m_objTask.Status <> TaskStatus.RanToCompletion Then
                'Else, if the previous process is still active, cancel it, and create a new one immediately.
                Utilities.WriteLoggerFile("clsControllerManager", "ActivateCache", 0, 0, "Cancell cache was requested.", 0, True)
                ' Leaving the Using block disposes the source after cancelling it. CreateCacheTask
                ' then replaces it, because CreateNewToken defaults to True.
                Using m_cacheTokenSource
                    m_cacheTokenSource.Cancel()
                End Using
                CreateCacheTask(IsCheckConfiguration, Request)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The token given to StartNew only keeps the delegate from starting if it is already
    ''' cancelled. Once UpdateCache runs, stopping depends on that code checking the token, as
    ''' CancelCacheTask does.
    ''' </summary>
    Private Sub CreateCacheTask(IsCheckConfiguration As Boolean, Request As RNBLRequest, Optional CreateNewToken As Boolean = True)
        If CreateNewToken Then
            m_cacheTokenSource = New CancellationTokenSource()
            m_cacheCancellationToken = m_cacheTokenSource.Token
        End If
        m_objUpdateCacheTask = Task.Factory.StartNew(Sub()
                                                         UpdateCache(IsCheckConfiguration, Request)
                                                     End Sub, m_cacheCancellationToken)
    End Sub
#End Region

#Region "Cancelling cache proccess"
    Private Function CancelCacheTask(Request As RNBLRequest) As Boolean
        'Our action is to check if the cancell cache proccess is on then, cancel it.
        If m_cacheCancellationToken.IsCancellationRequested Then
            Dim MsgToLog As String = $"Cancelling the cache task for {Request.Kind}  with command id {Request.Properties(0).RequestedMenuID} for house {Request.Properties(0).HouseNumber}."
            Utilities.WriteLoggerFile("clsControllerManager", "CancelMainControllerTask", 0, 0, MsgToLog, 0, True)
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#End Region

#Region "BackGround reading"

    ''' <summary>
    ''' Async Sub, so the caller cannot await it. Every exception is caught here, and the loop ends
    ''' only through cancellation, thread abort or a logged error.
    ''' </summary>
    Private Async Sub BackgroundUpdateWorkCycle(ByVal cancellationToken As CancellationToken)

        Try
            While True
                ' Checked each time before the update, so a cancel made during the delay or the
                ' update stops the loop at the next pass.
                cancellationToken.ThrowIfCancellationRequested()
                'This function will keep updated the current tempeature,humidity and other data which is shown to the user (Daily Average T,H,C & Current T,H,C)
                'and 2 information in the Overview screen (Time and day were the house is growning.)
                UpdateFocusedControllerOverviewStatus(cancellationToken, Lang.English)
                ' The delay takes the same token, so cancelling ends the wait at once with
                ' TaskCanceledException. That exception is caught below and leaves quietly.
                Await Task.Delay(config_set.comm_set.UpdateTimeAndGDayCycle, cancellationToken) ' Every UpdateTimeAndGDayCycle seconds
            End While
        Catch ex As TaskCanceledException
            Exit Sub
        Catch ex As Threading.ThreadAbortException
            Exit Sub
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "BackgroundUpdateWorkCycle", CByte(m_intControllerNumber), 0, ex.ToString)
        End Try
    End Sub

#End Region


#Region "Access from external modules"
    Friend Overridable Function GetRoomStatus() As clsRoomStatus
        ' Returns the shared RoomStatus object itself, so callers see the same object this class
        ' keeps.
        Return RoomStatus
    End Function

#End Region


    ''' <summary>
    ''' SuppressFinalize skips any finalizer because all cleanup has already run in Dispose(True).
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Setting m_disposed first makes any later Dispose call a no-op.
        If Not m_disposed Then
            ' The request loop ends on m_disposed; its task must have ended before it is disposed.
            ' A request or cache task still running is cancelled and awaited for the same reason.
            m_disposed = True
            If disposing Then
                ' Waiting on the request loop comes before the cancels. The loop stops on
                ' m_disposed, which is already True at this point.
                m_mainRequestTask?.Wait()
                m_tokenSource?.Cancel()
                m_cacheTokenSource?.Cancel()
                ' Wait rethrows a faulted or cancelled task's exception as AggregateException. It
                ' is swallowed so that cleanup goes on for the remaining task and objects.
                For Each objTask As Task In {m_objTask, m_objUpdateCacheTask}
                    Try
                        objTask?.Wait()
                    Catch ex As AggregateException
                    End Try
                Next
                ' Dispose managed objects.
                m_backCurrentTableObj?.Dispose()
                ' The tasks are disposed only after the waits above, since Task.Dispose is meant
                ' for tasks that have finished.
                m_mainRequestTask?.Dispose()

                m_structAlarm?.Dispose()
                m_structActiveAlarm?.Dispose()
                m_dtTableToTransmit?.Dispose()
                m_dtDataForGUI?.Dispose()
                m_dtMainScreenDataForGUI?.Dispose()
                m_dtFastMainScreenDataForGUI?.Dispose()
                m_dtErrorsForGUI?.Dispose()
                m_dsDataForGUI?.Dispose()

                ' The request queue, the tasks and then the token sources are freed, with each
                ' source freed after the tasks that used it.
                m_objRequestQueue?.Dispose()
                m_objTask?.Dispose()
                m_objMainScreenTask?.Dispose()
                m_objFastMainScreenTask?.Dispose()
                m_tokenSource?.Dispose()
                m_objUpdateCacheTask?.Dispose()
                m_cacheTokenSource?.Dispose()

                m_objTablesSignatures?.Dispose()

                ' The watchdog timer is stopped before it is disposed, so it does not fire again
                ' during teardown.
                m_objMainScreenWatchDogTimer?.Stop()
                m_objMainScreenWatchDogTimer?.Dispose()
            End If
        End If
    End Sub

End Class
