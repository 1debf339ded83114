#Region "Imports"

Imports System.Threading
Imports System.Threading.Tasks
Imports Communication.Constants
Imports ControllerConfiguration.Constants
Imports GlobalSettings
Imports ValbeTix.clsRNBLEngine
Imports DalnoMex
Imports SolnoLio
Imports Smart_Tables

#End Region

Partial Public Class clsControllerManager
    Implements IDisposable

#Region "Private constants"

#End Region

#Region "Private members"

#End Region

#Region "Public properties"

#End Region

#Region "Protected Properties"

#End Region

#Region "Private lock objects"

#End Region

#Region "Protected lock objects"

#End Region

#Region "Public functions"

    ''' <summary>
    ''' Callers are serialized by m_objRequestLock. The return value is always NewRequest.ID.
    ''' </summary>
    Friend Overridable Function AddNewRequest(ByVal NewRequest As RNBLRequest) As String

        SyncLock (m_objRequestLock)

            ' _IsColdStart is Shared and is reset inside the lock, so only the first AddNewRequest
            ' on any instance after a cold start clears its queue.
            If _IsColdStart Then

                RequestQueue.ClearAllRequest()
                _IsColdStart = False

            End If

            'for table cache request, checks that cache is available for that house,
            'so if requested table is saved in cache, we won't read it from the controller
            If CheckIsCacheAvailable() AndAlso NewRequest.Kind = eRequestKind.Table Then

                'reset screen flag of this controller, in order to avoid simulations
                'if controller screen changed in the middle
                Controller.IsOnMainScreen = False

                'check if requested table is in cache
                If TableManager.GetCacheMenuTableObjectIfAvailable(NewRequest.Properties(0).RequestedMenuID) IsNot Nothing Then

                    'return table data from cache
                    If TryReturnMenuTableFromCache(NewRequest, NewRequest.Properties(0).RequestedMenuID) Then

                        Utilities.WriteLoggerFile("clsControllerManager", "AddNewRequest", 0, 0,
                                                  String.Format("Table {0} for house {1} returned from cache.", m_intMenuInProcess, NewRequest.Properties(0).HouseNumber))

                        ' Served from cache: the request never enters the queue. If the cache
                        ' object exists but TryReturnMenuTableFromCache fails, the request is
                        ' queued instead.
                        Return NewRequest.ID

                    End If
                End If

            End If

            ' Every request not answered from the cache is queued, whatever its kind; the returned
            ' ID is the same either way.
            RequestQueue.AddRequest(NewRequest)
            Return NewRequest.ID

        End SyncLock

    End Function

    ''' <summary>
    ''' checks if there are new requests, handles them or cancels the existing task
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub HandleNewRequests()

        Try

            'create the main task only in the first time
            If m_mainRequestTask Is Nothing Then

                ' The first call only starts the worker loop and does not inspect the queue; it
                ' runs until the manager is disposed.
                m_mainRequestTask = Task.Run(
                    Sub()
                        RequestsWorkingProcess()
                    End Sub)

            Else 'get request

                ' PeekRequest leaves the request queued; the worker loop takes it later.
                Dim objNewRequest As RNBLRequest = RequestQueue.PeekRequest()

                'check if the request is running and the new request is equal to it
                If objNewRequest IsNot Nothing AndAlso m_objCurrentRequestInProcess IsNot Nothing Then

                    'check for new request with different token (table read\save request) 
                    If m_objCurrentRequestInProcess.Kind <> eRequestKind.Save AndAlso m_objCurrentRequestInProcess.Kind <> eRequestKind.SendToAll Then

                        ' And binds tighter than OrElse, so this reads "same token, or (current is
                        ' Cache and new is not Cache)": a background cache fill gives way to any
                        ' client request.
                        If m_objCurrentRequestInProcess.TokenID = objNewRequest.TokenID OrElse m_objCurrentRequestInProcess.Kind = eRequestKind.Cache AndAlso objNewRequest.Kind <> eRequestKind.Cache Then

                            ' CancelOnly is True, so ProcessRequest never touches the Nothing
                            ' request and only cancels the running work and clears the in-process
                            ' flag.
                            Utilities.WriteLoggerFile("clsControllerManager", "HandleNewRequests", 0, 0,
                                                      String.Format(
                                                          "Before requesting to cancel {0} request id {1} for house {2}.", m_objCurrentRequestInProcess.Kind.ToString(),
                                                          m_objCurrentRequestInProcess.Properties(0).RequestedMenuID, m_objCurrentRequestInProcess.Properties(0).HouseNumber))

                            'try to make other task to cancel this request task
                            ProcessRequest(Nothing, True, True)

                        End If

                    End If

                End If

            End If

        Catch ex As Exception

            WriteErrorToFile("clsControllerManager", "HandleNewRequests", 0, 0, ex.Message)

        End Try

    End Sub

    Private Sub RequestsWorkingProcess()

        Dim objCurrentRequest As RNBLRequest
        Dim intSleepCounter As Integer
        Dim blnCancel As Boolean

        While Not m_disposed

            Try

                ' IsInScanProcess is Shared, so a scan pauses the loops of every controller
                ' manager.
                If IsInScanProcess Then

                    Utilities.WriteLoggerFile("clsControllerManager", "RequestsWorkingProcess", m_intControllerNumber, 0,
                                  "RequestsWorkingProcess is sleeping because in scan.", 0, config_set.DebugSet.LogScanProcess, True, "", False, True)
                    ' While any scan is in progress, this loop takes no requests: it sleeps until the
                    ' scan ends or the manager is disposed, TaskSleepInScanProcess at most.
                    Dim intSlept As Integer = 0
                    While IsInScanProcess AndAlso Not m_disposed AndAlso intSlept < config_set.global_set.TaskSleepInScanProcess
                        Thread.Sleep(50)
                        intSlept += 50
                    End While

                ElseIf RequestQueue.PeekRequest IsNot Nothing Then

                    objCurrentRequest = Nothing

                    If RequestQueue.GetRequest(objCurrentRequest, blnCancel) Then

                        ' ProcessRequest waits for the task, so this loop does not take the next
                        ' request until the current one is done.
                        ProcessRequest(objCurrentRequest, False)

                    ElseIf blnCancel Then

                        ' GetRequest gave no request but asked for a cancel: only the running work
                        ' is cancelled.
                        ProcessRequest(objCurrentRequest, True, True)

                    End If

                Else

                    ' Idle poll every 50 ms; 1000 idle polls is about 50 seconds between alive
                    ' messages. The counter counts only idle passes and is not reset when work
                    ' arrives.
                    Thread.Sleep(50)
                    intSleepCounter += 1
                    If intSleepCounter = 1000 Then

                        Utilities.WriteLoggerFile("clsControllerManager", "RequestsWorkingProcess", 0, 0,
                          String.Format("House {0} loop is ALIVE!!! Queue count is {1}", m_intControllerNumber, RequestQueue.Count))
                        intSleepCounter = 0

                    End If

                End If

            Catch ex As Exception

                WriteErrorToFile("clsControllerManager", "RequestsWorkingProcess", 0, 0, ex.Message)

            End Try

        End While

    End Sub

    ''' <summary>
    ''' if no running task, tries to start a new task for a request or cancels tasks
    ''' </summary>
    ''' <param name="Request">the request to be processed. if the parameter is null, it means that no request is processed</param>
    ''' <param name="CancelPreviousRequests">whether to cancel the current running request.</param>
    ''' <remarks></remarks>
    Friend Sub ProcessRequest(Request As RNBLRequest, CancelPreviousRequests As Boolean, Optional CancelOnly As Boolean = False)

        'cancel the running task if needed, so it allows the new request to continue
        If CancelPreviousRequests Then

            AbortMainControllerTask()
            RequestQueue.ResetInProcessFlag("ProcessRequest")

        End If

        ' With CancelOnly the request may be Nothing and nothing else happens.
        If Not CancelOnly Then

            ' Stored so HandleNewRequests can compare the next queued request with the running one
            ' by token and kind.
            m_objCurrentRequestInProcess = Request

            ' Properties.First throws if the request has no properties, so every request processed
            ' here needs at least one.
            If IsRoom Then

                Utilities.WriteLoggerFile("clsControllerManager", "ProcessRequest", m_intControllerNumber, 0,
                  String.Format("request of kind '{0}' with menu id '{1}' of room #{2} is now being processed...", Request.Kind.ToString(), Request.Properties.First.RequestedMenuID, RoomNumber),
                  0, config_set.DebugSet.LogRequestsHandling, True)

            Else

                Utilities.WriteLoggerFile("clsControllerManager", "ProcessRequest", m_intControllerNumber, 0,
                  String.Format("request of kind '{0}' with menu id '{1}' from house number {2} is now being processed...", Request.Kind.ToString(), Request.Properties.First.RequestedMenuID, Request.Properties.First.HouseNumber),
                  0, True, True)
            End If


            Select Case Request.Kind
                Case eRequestKind.ControllerMenuLayout

                    Utilities.WriteLoggerFile("clsControllerManager", "ProcessRequest", m_intControllerNumber, 0, "Starting ControllerMenuLayout process.", 0, config_set.DebugSet.LogRequestsHandling)
                    RunTask(AddressOf HandleRequestForControllerMenuLayout, Request)

                ' On a locked Platinum-family controller only a token that matches a user with
                ' access may read. Others get AccessDenied and nothing is read.
                Case eRequestKind.Table, eRequestKind.TableIgnoreCache

                    'handle access denied in case of a Platinum controller
                    If Utilities.IsPLatinumFamily(Controller.ControlType) AndAlso IsLocked AndAlso Not CheckIsTokenCorrespondToUser(Request.TokenID) Then

                        Utilities.WriteLoggerFile("clsControllerManager", "Case clsRNBLEngine.eRequestKind.Table, clsRNBLEngine.eRequestKind.TableIgnoreCache", m_intControllerNumber, 0, 
                            $"ACCESS DENIED! Request: {Request}, CancelPreviousRequests: {CancelPreviousRequests}, CancelOnly: {CancelOnly}, IsLocked: {IsLocked}")

                        NotifyRequestApplicant(Request, eRNBLResult.AccessDenied)

                    Else

                        HandleRequestForControllerTable(Request)

                    End If

                ' If the menu is already cached, no read is started.
                Case eRequestKind.Cache
                    'checks if the table is in the cache, if not, update the cache, otherwise, make sure it will not cancel the current request

                    'check cache


                    If TableManager.GetCacheMenuTableObjectIfAvailable(Request.Properties(0).RequestedMenuID) Is Nothing Then

                        Utilities.WriteLoggerFile("clsControllerManager", "ProcessRequest", m_intControllerNumber, 0, "Starting cache process.", 0, config_set.DebugSet.LogRequestsHandling)
                        RunTask(AddressOf HandleCacheUpdate, Request)


                    End If


                Case eRequestKind.Save

                    ' The same lock check guards Save. In this method only Table and Save requests
                    ' are checked.
                    If Utilities.IsPLatinumFamily(Controller.ControlType) AndAlso IsLocked AndAlso Not CheckIsTokenCorrespondToUser(Request.TokenID) Then

                        NotifyRequestApplicant(Request, eRNBLResult.AccessDenied)

                    Else

                        Utilities.WriteLoggerFile("clsControllerManager", "ProcessRequest", m_intControllerNumber, 0, "Starting save process.", 0, config_set.DebugSet.LogRequestsHandling)
                        HandleSaveRequest(Request)

                    End If

                Case eRequestKind.SendToAll

                    Utilities.WriteLoggerFile("clsControllerManager", "ProcessRequest", m_intControllerNumber, 0, "Starting SaveToAll process.", 0, config_set.DebugSet.LogRequestsHandling)
                    HandleSendToAllRequest(Request)

                Case eRequestKind.StopSiren

                    Utilities.WriteLoggerFile("clsControllerManager", "ProcessRequest", m_intControllerNumber, 0, "Starting StopSiren process.", 0, config_set.DebugSet.LogRequestsHandling)
                    HandleStopSirenRequest(Request)

                Case eRequestKind.SystemUnLock

                    Utilities.WriteLoggerFile("clsControllerManager", "ProcessRequest", m_intControllerNumber, 0, "Starting SystemUnlock process.", 0, config_set.DebugSet.LogRequestsHandling)
                    HandleSystemUnlockRequest(Request)

            End Select

            ' Blocks the caller, normally the worker loop, until the task finishes, so each
            ' controller processes one request at a time; the in-process flag is cleared only
            ' after a normal finish.
            Try
                'wait for the task to finish so we can start new request
                m_objTask.Wait()
                RequestQueue.ResetInProcessFlag("ProcessRequest")
            Catch ex As AggregateException

                WriteErrorToFile("clsControllerManager", "ProcessRequest", m_intControllerNumber, 0, ex.Message)

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Does not cancel anything. It only reports whether cancellation was requested on
    ''' m_cancellationToken, and True tells the caller to stop. The log needs at least one property
    ''' on the current request.
    ''' </summary>
    Private Function CancelMainControllerTask() As Boolean
        Try

            If m_cancellationToken.IsCancellationRequested Then

                Dim strCancelled As String = String.Format("Cancelling the task processing request {0} with command id {1} for house {2}.", m_objCurrentRequestInProcess.Kind,
                                                            m_objCurrentRequestInProcess.Properties(0).RequestedMenuID, m_objCurrentRequestInProcess.Properties(0).HouseNumber)

                Utilities.WriteLoggerFile("clsControllerManager", "CancelMainControllerTask", 0, 0, strCancelled)
                Return True

            End If

            Return False

        Catch ex As Exception

            WriteErrorToFile("clsControllerManager", "CancelMainControllerTask", 0, 0, ex.Message)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' handles cache request ( when connection is established, creates a request for table re-read to be added to the cache )
    ''' </summary>
    ''' <param name="Request"></param>
    ''' <remarks></remarks>
    Private Sub HandleCacheUpdate(Request As RNBLRequest)
        Try

            ' Checked once at the start; a cancel requested after this point is not seen here.
            If CancelMainControllerTask() Then Exit Sub

            ' A copy with the same ID, token, kind, priority, personality and language. Its first
            ' property is the background marker, so the menu to read is passed as an argument
            ' instead.
            Dim objNewRequest As New RNBLRequest(Request.ID, Request.TokenID, Request.Kind, Request.Priority, Request.Personality, Request.ClientLanguage)
            Dim objNewRequestProperty As New RequestProperties
            objNewRequestProperty.RequestedMenuID = BACKGROUND_READ_PROPERTY_ID
            objNewRequestProperty.Value = True
            objNewRequest.Properties.Add(objNewRequestProperty)

            'read table 
            ReadTableMainThread(objNewRequest, Nothing, Request.Properties(0).RequestedMenuID)

        Catch ex As Exception

            WriteErrorToFile("clsControllerManager", "HandleCacheInit", 0, 0, ex.Message)

        End Try

    End Sub

    ''' <summary>
    ''' handles controller menu request
    ''' </summary>
    ''' <param name="Request"></param>
    ''' <remarks></remarks>
    Private Sub HandleRequestForControllerMenuLayout(ByVal Request As RNBLRequest)
        Try
            'dispose the previous unproccessed result
            DisposeObject(m_objRequestReturn)

            m_objRequestReturn = Controller.ExportMenu()
            NotifyRequestApplicant(Request, eRNBLResult.OK_Res)

        Catch ex As Exception
            ' Any failure while exporting is reported to the applicant as ErrorInResult.
            NotifyRequestApplicant(Request, eRNBLResult.ErrorInResult)

        End Try

    End Sub

    ''' <summary>
    ''' handles main screen requests
    ''' </summary>
    ''' <param name="Request">request which need to be processed</param>
    ''' <remarks></remarks>
    Friend Overridable Sub GetMainScreen(ByVal Request As RNBLRequest)
        ' Flag, status and snapshot are taken under one lock. The applicant is notified outside
        ' it, so a slow client callback does not hold the lock.
        Dim objMainScreenData As DataSet
        SyncLock m_objLockMainScreen
            ' AddNewRequest resets this to False when a table request is answered from the cache.
            Controller.IsOnMainScreen = True
            Controller.UpdateConnectionStatusValue(Status.ConnectionStatus)

            objMainScreenData = PrepareDataSetForMainScreen()

        End SyncLock

        WriteLoggerFile("clsControllerManager", "GetMainScreen", Controller.ControlNumber, 0, "Send Result of Main Screen Request From User", 0, config_set.DebugSet.LogRequestResponse)

        NotifyRequestApplicant(Request, eRNBLResult.OK_Res, MainScreenDataSet:=objMainScreenData)
    End Sub

    ''' <summary>
    ''' handles comparison requests
    ''' </summary>
    ''' <param name="Request">request which need to be processed</param>
    ''' <remarks></remarks>
    Friend Overridable Sub GetComparisonScreen(ByVal Request As RNBLRequest)
        Dim objComparisonData As DataSet
        SyncLock m_objLockComparisonScreen
            Controller.UpdateConnectionStatusValue(Status.ConnectionStatus)
            ' Unlike the main screen, the comparison data gets no unused-row filtering.
            objComparisonData = Controller.MainScreenData

        End SyncLock

        WriteLoggerFile("clsControllerManager", "GetComparisonScreen", Controller.ControlNumber, 0, "Send Result of Comparison Request From User", 0, config_set.DebugSet.LogRequestResponse)

        NotifyRequestApplicant(Request, eRNBLResult.OK_Res, MainScreenDataSet:=objComparisonData)

    End Sub

    ''' <summary>
    ''' remove rows of unused parameters from main screen dataset
    ''' </summary>
    ''' <remarks></remarks>
    Friend Function PrepareDataSetForMainScreen() As DataSet
        Try
            Dim objRow As DataRow

            ' DataSet.Copy copies structure and data, so removing rows does not change
            ' Controller.MainScreenData.
            Dim objMainScreenToRet As DataSet = Controller.MainScreenData.Copy

            If Controller.UnUsedMainScreenRows IsNot Nothing Then
                ' The keys are copied into a new list first, so the loop does not enumerate the
                ' controller's collection directly.
                Dim lstUnUsedRows As List(Of String) = New List(Of String)(Controller.UnUsedMainScreenRows)
                For Each strUnusedRowKeyName As String In lstUnUsedRows

                    ' Builds a filter such as "ParameterKeyName='Fan1'". Only the first matching
                    ' DigitalOut row is removed. A key containing a single quote makes the filter
                    ' invalid, and the catch then returns Nothing.
                    objRow = objMainScreenToRet.Tables("DigitalOut").Select(String.Format("{0}='{1}'", "ParameterKeyName", strUnusedRowKeyName)).FirstOrDefault
                    If objRow IsNot Nothing Then objMainScreenToRet.Tables("DigitalOut").Rows.Remove(objRow)

                Next
            End If

            Return objMainScreenToRet

        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "PrepareDataSetForMainScreen", m_intControllerNumber, 0, ex.ToString)
        End Try

        ' Reached only after an exception; GetMainScreen then sends Nothing as the main screen
        ' data.
        Return Nothing
    End Function

    ''' <summary>
    ''' handles fast main screen request
    ''' </summary>
    ''' <param name="Request">request which need to be processed</param>
    ''' <remarks></remarks>
    Friend Sub GetFastMainScreen(ByVal Request As RNBLRequest)
        'If controller is not response with such information / still not supported to get such information, return failure.
        If Not IsControllerSupportFastMainScreen() Then

            ' When fast main screen is not supported the failure is logged and answered.
            Utilities.WriteErrorToFile(
                        "", "", 0, 0, "The request to Fast Main Screen was requested. BUT THERE IS NO SUPPORT TO FAST MAIN SCREEN!")
            NotifyRequestApplicant(Request, eRNBLResult.Failed, MainScreenDataSet:=New DataSet)
        Else

            Dim dsFastMainScreen As DataSet

            ' A lock separate from the regular main screen, so the two requests do not block each
            ' other.
            SyncLock m_objLockFastkMainScreen
                Controller.IsOnMainScreen = True
                dsFastMainScreen = Controller.FastMainScreenData

            End SyncLock
            NotifyRequestApplicant(Request, eRNBLResult.OK_Res, MainScreenDataSet:=dsFastMainScreen)

        End If
    End Sub

    ''' <summary>
    ''' handles main screen requests
    ''' </summary>
    ''' <param name="Request">request which need to be processed</param>
    ''' <remarks></remarks>
    Friend Overridable Sub HandleRequestForMainScreen(ByVal Request As RNBLRequest, Optional OnlyPrepareMainscreen As Boolean = False)

        Try

            Utilities.WriteLoggerFile("clsControllerManager", "HandleRequestForMainScreen", m_intControllerNumber, 0, "Start handling of a main screen request...", 0, config_set.DebugSet.LogMainScreenThread, False, "", False, False, "", config_set.DebugSet.LogMainScreenThread)
            ' Runs even when only preparing, so the data is loaded before program initialization.
            LoadMainScreenData()

            'initialize process state
            m_enumMainScreenProcessState = MainScreenTableReadProcessStates.MainTableReadIdle

            'if called to just prepare the main screen (before prog init), 
            If OnlyPrepareMainscreen Then Utilities.WriteLoggerFile("clsControllerManager", "HandleRequestForMainScreen", m_intControllerNumber, 0, "OnlyPrepareMainscreen is true", 0, config_set.DebugSet.LogMainScreenThread, False, "", False, False, "", config_set.DebugSet.LogMainScreenThread) : Exit Sub

            MainScreenThread(Request, True)

        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "HandleRequestForMainScreen", m_intControllerNumber, 0, ex.ToString)
        End Try
    End Sub

    Friend Sub HandleRequestForFastMainScreen(ByVal Request As RNBLRequest, Optional OnlyPrepareMainscreen As Boolean = False)

        Try

            Utilities.WriteLoggerFile("clsControllerManager", "HandleRequestForFastMainScreen", m_intControllerNumber, 0, "Start handling of a fast main screen request...", 0, False)

            'initialize process state
            m_enumFastMainScreenProcessState = FastMainScreenTableReadProcessStates.MainTableReadIdle

            'if called to just prepare the main screen (before prog init), 
            If OnlyPrepareMainscreen Then Exit Sub

            FastMainScreenThread(Request, True)

        Catch ex As Exception

            WriteErrorToFile("clsControllerManager", "HandleRequestForFastMainScreen", m_intControllerNumber, 0, ex.ToString)

        End Try
    End Sub
#End Region

#Region "Private functions"

    ''' <summary>
    ''' handles regular table requests (not cache or main screen)
    ''' </summary>
    ''' <param name="Request">request which need to be processed</param>
    ''' <remarks></remarks>
    Private Sub HandleRequestForControllerTable(ByVal Request As RNBLRequest)
        Try

            ' Set before the task starts, so the menu in process is known while it runs.
            m_intMenuInProcess = Request.Properties(0).RequestedMenuID

            AddReadPropToRequest(Request, False)

            RunTask(AddressOf ReadTableMainThread, Request)

        Catch ex As Exception

            WriteErrorToFile("clsControllerManager", "HandleRequestForControllerTable", m_intControllerNumber, 0, ex.ToString)

        End Try
    End Sub

    ''' <summary>
    ''' handle save request
    ''' </summary>
    ''' <param name="Request">request which need to be processed</param>
    ''' <remarks></remarks>
    Private Sub HandleSaveRequest(ByVal Request As RNBLRequest)
        Try

            m_enumTransmingTableProcessState = TransmitingTableProcessStates.TransmitingTableReadIdle
            ' If reading RequestedMenuID throws, the value stays 0 instead of the previous menu.
            m_intMenuInProcess = 0
            m_intMenuInProcess = Request.Properties.First.RequestedMenuID
            ' Errors from an earlier save are cleared, so the GUI sees only this save's errors.
            m_dtErrorsForGUI.Clear()

            ' The first property's Value must be a DataSet with at least one table; only Tables(0)
            ' is transmitted.
            m_dtTableToTransmit = Request.Properties.First.Value.Tables(0)

            RunTask(AddressOf TransmitTableToControllerMainThread, Request)

        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "HandleSaveRequest", m_intControllerNumber, 0, ex.ToString)

        End Try

    End Sub

    ''' <summary>
    ''' handle send to all request
    ''' </summary>
    ''' <param name="Request">request which need to be processed</param>
    ''' <remarks></remarks>
    Private Sub HandleSendToAllRequest(ByVal Request As RNBLRequest)
        Try

            ' The same reset as a single save, but the applicant gets OK before any controller has
            ' received the table, so OK does not mean the save succeeded.
            m_enumTransmingTableProcessState = TransmitingTableProcessStates.TransmitingTableReadIdle
            m_intMenuInProcess = 0
            m_intMenuInProcess = Request.Properties.First.RequestedMenuID
            m_dtErrorsForGUI.Clear()

            m_dtTableToTransmit = Request.Properties.First.Value.Tables(0)

            'since there won't be a read of table from controller
            'the applicant won't get any response, so notify here and not in the main thread 
            NotifyRequestApplicant(Request, eRNBLResult.OK_Res)
            'read action and transmition table
            RunTask(AddressOf SendToAllTransmitTableToControllerMainThread, Request)

        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "HandleSaveRequest", m_intControllerNumber, 0, ex.ToString)

        End Try
    End Sub

#End Region


End Class
