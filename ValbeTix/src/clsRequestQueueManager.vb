' Keeps pending RNBL requests in a priority queue and hands them to a consumer one at a time.
' AddRequest replaces any queued request that the user comparer matches, pushes the new one and
' may raise NewRequest so the consumer calls GetRequest. GetRequest pops the next request and
' marks the manager busy; while busy it refuses every call, and a 10-second failsafe eventually
' clears the flag. When the work is done, ReturnRequest fires the request's callback, then pops
' every queued duplicate at the same priority and answers each one with the same result. Only
' ResetInProcessFlag clears the busy flag, so the consumer must call it, or wait for the failsafe,
' before the next request can be taken.
Imports System.Runtime.CompilerServices
Imports CSharpLibraries
Imports ValbeTix.clsRNBLEngine
Imports Newtonsoft.Json
Imports System.Threading
Imports DalnoMex.Utilities

Friend Class clsRequestQueueManager
    Implements IDisposable

    ''' <summary>
    ''' Raised by AddRequest to tell the consumer that there is work to fetch with GetRequest.
    ''' </summary>
    Public Event NewRequest()
    Private m_objQueue As New PriorityQueue(Of clsRNBLEngine.RNBLRequest)
    Private m_listRequestsToAbort As New List(Of String)

    Private m_objRequest As clsRNBLEngine.RNBLRequest
    Private m_boolInProcess As Boolean = False
    ''' <summary>
    ''' Used by ReturnRequest to find queued requests that can share one result.
    ''' </summary>
    Private m_objRequestsComparer As New clsRNBLEngine.RNBLRequestEqualityComparer

    ''' <summary>
    ''' Used by AddRequest to find a queued request that the new one replaces.
    ''' </summary>
    Private m_objUserRequestsComparer As New clsRNBLEngine.UserRnblRequestEqualityComparer
    ''' <summary>
    ''' Created by the first GetRequest call refused while busy. It is set back to Nothing once a
    ''' call gets past the busy check.
    ''' </summary>
    Private m_failsafeStopwatch As System.Diagnostics.Stopwatch
    ''' <summary>
    ''' Set from the last popped request and used only in logging and the failsafe message.
    ''' </summary>
    Private m_intMenuIdInProcess As Integer
    Private m_intHouseInProcess As Integer

    ReadOnly Property Queue As PriorityQueue(Of clsRNBLEngine.RNBLRequest)
        Get
            Return m_objQueue
        End Get
    End Property

    ReadOnly Property [Count] As Integer
        Get
            Return m_objQueue.Count
        End Get
    End Property

    ''' <summary>
    ''' Returns the request ID even when queuing fails, because errors are only logged.
    ''' </summary>
    Function AddRequest(ByVal NewRequest As clsRNBLEngine.RNBLRequest) As String
        Try

            ' With no match the request is simply pushed. With a match the older entry is removed
            ' first, so the new request takes its place instead of queuing beside it. If the
            ' removal reports failure, the request is still pushed.
            If m_objQueue.GetItemCount(NewRequest, m_objUserRequestsComparer) = 0 Then
                m_objQueue.Push(NewRequest.Priority, NewRequest)
            Else
                If Not (m_objQueue.Remove(NewRequest, m_objUserRequestsComparer)) Then
                    WriteErrorToFile("clsRequestQueueManager", "AddRequest", NewRequest.Properties(0).HouseNumber, 0, "There was a problem to remove primary user requests from the queue.")
                End If
                m_objQueue.Push(NewRequest.Priority, NewRequest)
            End If
            WriteLoggerFile("clsRequestQueueManager", "AddRequest", NewRequest.Properties(0).HouseNumber, 0, $"Request name is {NewRequest.Kind.ToString()}. Menu id is {NewRequest.Properties.Item(0).RequestedMenuID}. Request priority {NewRequest.Priority.ToString()}. House number is {NewRequest.Properties.Item(0).HouseNumber}.", 0, config_set.DebugSet.LogQueueManagment)
            ' The event fires when the queue was empty before this add or when the priority is not
            ' Low. For example, a third Low request added behind two others leaves Count at 3 and
            ' raises nothing; the consumer is expected to drain it.
            If m_objQueue.Count = 1 OrElse NewRequest.Priority <> ePriority.Low Then
                RaiseEvent NewRequest()
                WriteLoggerFile("clsRequestQueueManager", "AddRequest", NewRequest.Properties(0).HouseNumber, 0, "NewRequest event was raised.", 0, config_set.DebugSet.LogQueueManagment)
            End If

        Catch ex As Exception
            WriteErrorToFile("clsRequestQueueManager", "AddRequest", CByte(NewRequest.Properties(0).HouseNumber), 0, ex.Message)
        End Try

        Return NewRequest.ID
    End Function

    ''' <summary>
    ''' Stores the ID once, and a repeated ID is ignored.
    ''' </summary>
    Sub AbortRequest(ByVal RequestID As String)
        If Not m_listRequestsToAbort.Contains(RequestID) Then
            m_listRequestsToAbort.Add(RequestID)
        End If

    End Sub

    Sub ClearAllRequest()
        m_objQueue.PopAll()
    End Sub

    ''' <summary>
    ''' Returns True only when a request was popped, and it then marks the manager busy. It returns
    ''' False while busy, when Pop yields Nothing, or on error. IsRequestCanceled becomes True only
    ''' on the call where the failsafe fires.
    ''' </summary>
    Function GetRequest(ByRef RequestReturned As clsRNBLEngine.RNBLRequest, Optional ByRef IsRequestCanceled As Boolean = False) As Boolean

        Try
            IsRequestCanceled = False
            ' Failsafe trace: the first refused call starts the stopwatch, and refused calls
            ' before 10000 ms just return False. The first refused call at 10000 ms or later
            ' clears the flag, sets IsRequestCanceled and still returns False. The next call then
            ' passes the busy check and can pop.
            If m_boolInProcess Then
                If m_failsafeStopwatch Is Nothing Then
                    m_failsafeStopwatch = New Stopwatch
                    m_failsafeStopwatch.Start()
                ElseIf m_failsafeStopwatch.ElapsedMilliseconds >= 10000 Then
                    WriteErrorToFile("clsRequestQueueManager", "GetRequest", m_intHouseInProcess, 0, $"Waited too much for request {m_intMenuIdInProcess} release in house {m_intHouseInProcess}, reseting process flag.")
                    ResetInProcessFlag("GetRequest")
                    IsRequestCanceled = True
                End If
                WriteLoggerFile("clsRequestQueueManager", "GetRequest", m_intHouseInProcess, 0, $"Another request is currently in process.", 0, config_set.DebugSet.LogQueueManagment)
                Return False
            End If

            ' Discarding the stopwatch means the next busy period is timed from zero.
            If m_failsafeStopwatch IsNot Nothing Then m_failsafeStopwatch.Stop()
            m_failsafeStopwatch = Nothing

            ' A Nothing result is logged as an aborted request and leaves the busy flag unset.
            RequestReturned = m_objQueue.Pop()

            If Not RequestReturned Is Nothing Then
                WriteLoggerFile("clsRequestQueueManager", "GetRequest", RequestReturned.Properties(0).HouseNumber, 0, $"Requests count in queue is {m_objQueue.Count}. House number {RequestReturned.Properties(0).HouseNumber}. Thread id {Thread.CurrentThread.ManagedThreadId}.", 0, config_set.DebugSet.LogQueueManagment)
                m_intHouseInProcess = RequestReturned.Properties(0).HouseNumber
                m_intMenuIdInProcess = RequestReturned.Properties(0).RequestedMenuID
                ' From here every GetRequest call returns False until ResetInProcessFlag runs or
                ' the failsafe fires.
                m_boolInProcess = True
                Return True
            Else
                WriteLoggerFile("clsRequestQueueManager", "GetRequest", m_intHouseInProcess, 0, $"The current request has been aborted.", 0, config_set.DebugSet.LogQueueManagment)
                Return False
            End If

        Catch ex As Exception
            WriteErrorToFile("clsRequestQueueManager", "GetRequest", CByte(m_intHouseInProcess), 0, ex.Message)
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Returns the head of the queue without removing it or touching the busy flag.
    ''' </summary>
    Function PeekRequest() As clsRNBLEngine.RNBLRequest
        Return m_objQueue.Peek
    End Function

    ''' <summary>
    ''' Removes and returns the queued requests that the request comparer treats as equal to
    ''' OriginalRequest at its priority.
    ''' </summary>
    Private Function GetAllSameRequests(ByVal OriginalRequest As clsRNBLEngine.RNBLRequest) As IEnumerable(Of RNBLRequest)
        Return m_objQueue.PopAllEquals(OriginalRequest, OriginalRequest.Priority, m_objRequestsComparer)
    End Function

    ''' <summary>
    ''' The consumer calls this after finishing a request so that GetRequest can pop the next one.
    ''' </summary>
    Sub ResetInProcessFlag(<CallerMemberName> Optional caller As String = Nothing)
        m_boolInProcess = False
    End Sub


    ''' <summary>
    ''' Parameters is shared by all callbacks fired here. For each duplicate, slot 3 is overwritten
    ''' with that duplicate's ID before its callback fires, so each caller gets its own identifier.
    ''' The caller's array therefore ends up holding the last duplicate's ID, and it needs at least
    ''' four elements whenever duplicates exist.
    ''' </summary>
    Function ReturnRequest(ByVal Request As clsRNBLEngine.RNBLRequest, ByVal Result As eRNBLResult, ByVal ParamArray Parameters() As Object) As List(Of clsRNBLEngine.RNBLRequest)
        FireRNBLCallback(Request.Callback, Request.Kind, Result, Parameters)
        Dim lstSameRequests = GetAllSameRequests(Request)
        For Each objSameRequest In lstSameRequests
            Parameters(3) = objSameRequest.ID
            FireRNBLCallback(objSameRequest.Callback, objSameRequest.Kind, Result, Parameters)
        Next
        ' The duplicates have already left the queue and been answered. The sequence is cast to
        ' List for the caller.
        Return CType(lstSameRequests, List(Of clsRNBLEngine.RNBLRequest))
    End Function

    ''' <summary>
    ''' The callback is late-bound and called through invoke. The argument list depends on
    ''' RequestKind, and Parameters(0) is always passed as Status, which is logged as the house. Any
    ''' exception, including a wrong argument shape, is logged and not rethrown.
    ''' </summary>
    Private Sub FireRNBLCallback(Callback As Object, RequestKind As eRequestKind, Result As eRNBLResult, ParamArray Parameters() As Object)
        Try
            Dim Status As Object = Parameters(0)
            Dim iTableNumber As Integer = -999
            ' -999 marks a missing or non-numeric table number in the logs.
            If Parameters.Length > 2 Then If IsNumeric(Parameters(2)) Then iTableNumber = CInt(Parameters(2))

            Dim objTablesDataSet As DataSet = Nothing
            ' For table requests the DataSet is taken from Parameters(4).
            If Parameters.Length > 3 And (RequestKind = eRequestKind.Table Or RequestKind = eRequestKind.TableIgnoreCache) Then
                objTablesDataSet = CType(Parameters(4), DataSet)
            End If
            ' An empty or missing table DataSet is logged as an error, but the callback still
            ' fires with it.
            If Parameters.Length > 3 AndAlso (RequestKind = eRequestKind.Table Or RequestKind = eRequestKind.TableIgnoreCache) AndAlso (IsNothing(objTablesDataSet) OrElse IsNothing(objTablesDataSet.Tables) OrElse objTablesDataSet.Tables.Count = 0) Then
                WriteErrorToFile("clsRequestQueueManager", "FireRNBLCallback", Status, 0, $"Table {iTableNumber} data set is empty")
            End If
            ' Argument positions differ by kind. For example, ControllerStatus logs slot 2 as the
            ' identifier and slot 3 as the data. StopSiren writes slot 2 to the performance log
            ' and passes slots 1 and 3 to the callback.
            Select Case RequestKind
                Case eRequestKind.ControllerMenuLayout
                    Dim strControllerMenuLayout As String = $"{JsonConvert.SerializeObject(Parameters(2))}"
                    WriteLoggerFile("clsRequestQueueManager", "FireRNBLCallback", 0, 0, $"{Date.Now.ToString("HH:mm:ss.fff")} - Sending ControllerMenuLayout Callback with the following params: Identifier = {Parameters(3)} | House = {Status} | Room = {Parameters(1)} | Result = {Result}", 0, config_set.DebugSet.LogRequestResponse, True, "RequestLog", True, True)

                    Callback.invoke(Result, Status, Parameters(1), Parameters(2), Parameters(3))
                Case eRequestKind.ControllersMenuLayout
                    Callback.invoke(Result, Status)
                Case eRequestKind.ControllerStatus
                    Dim strControllerStatus As String = $"{JsonConvert.SerializeObject(Parameters(3))}"
                    WriteLoggerFile("clsRequestQueueManager", "FireRNBLCallback", 0, 0, $"{Date.Now.ToString("HH:mm:ss.fff")} - Sending ControllerStatus Callback with the following params: Identifier = {Parameters(2)} | House = {Status} | Room = {Parameters(1)} | Result = {Result} |  Data = {strControllerStatus}", 0, config_set.DebugSet.LogRequestResponse, True, "RequestLog", True, True)
                    Callback.invoke(Result, Status, Parameters(1), Parameters(2), Parameters(3))
                Case eRequestKind.SiteControllersInfo
                    Dim lstStruct As String = $"{JsonConvert.SerializeObject(Parameters(1))}"
                    Dim strHousesStatus = $"{JsonConvert.SerializeObject(Parameters(2))}"
                    WriteLoggerFile("clsRequestQueueManager", "FireRNBLCallback", 0, 0, $"{Date.Now.ToString("HH:mm:ss.fff")} - Sending SiteControllersInfo Callback with the following params: Identifier = {Status} | Result = {Result} |  Data = {lstStruct} | Houses Status = {strHousesStatus}", 0, config_set.DebugSet.LogRequestResponse, True, "RequestLog", True, True)

                    Callback.invoke(Result, Status, Parameters(1), Parameters(2))
                Case eRequestKind.SendToAll
                    WriteLoggerFile("clsRequestQueueManager", "SendToAll", 0, 0, $"{Date.Now.ToString("HH:mm:ss.fff")} - Sending SendToAll Callback with the following params: Identifier = {Parameters(3)} | House = {Status} | Room = {Parameters(1)} | MenuID = {Parameters(2)} | Result = {Result}", 0, config_set.DebugSet.LogRequestResponse, True, "RequestLog", True, True)

                    Callback.invoke(Result, Status, Parameters(1), Parameters(2), Parameters(3))
                Case eRequestKind.Save
                    WriteLoggerFile("clsRequestQueueManager", "Save", 0, 0, $"{Date.Now.ToString("HH:mm:ss.fff")} - Sending Save Callback with the following params: Identifier = {Parameters(3)} | House = {Status} | Room = {Parameters(1)} | MenuID = {Parameters(2)} | Result = {Result}", 0, config_set.DebugSet.LogRequestResponse, True, "RequestLog", True, True)

                    Callback.invoke(Result, Status, Parameters(1), Parameters(2), Parameters(3))
                Case eRequestKind.Table, eRequestKind.TableIgnoreCache
                    Dim strTableData As String
                    If Not IsNothing(objTablesDataSet) Then strTableData = $"{JsonConvert.SerializeObject(objTablesDataSet)}"
                    WriteLoggerFile("clsRequestQueueManager", "FireRNBLCallback", CByte(Status), iTableNumber, $"Sending Table Callback with the following params: Identifier: {Parameters(3)} Result: {Result} data: {strTableData}", 0, config_set.DebugSet.LogRequestsHandling, False, "", False, True, "", config_set.DebugSet.LogRequestsHandling)
                    Callback.invoke(Result, Status, Parameters(1), Parameters(2), Parameters(3), Parameters(4))
                Case eRequestKind.Search, eRequestKind.SearchRange
                    Callback.invoke(Result, Status)
                Case eRequestKind.StopSiren
                    Dim sReqID As String = Parameters(2)
                    WriteToPerformanceLog(sReqID, , , , , , Date.Now.ToString("hh:mm:ss.fff"))
                    Callback.invoke(Result, Status, Parameters(1), Parameters(3))
                ' An unhandled kind throws here and is caught below, so its callback is never
                ' invoked.
                Case Else
                    Throw New NotImplementedException($"Request kind '{RequestKind.ToString()}' callback case is not implemeneted")
            End Select
        Catch Ex As Exception
            WriteErrorToFile("clsRequestQueueManager", "FireRNBLCallback", 0, 0, $"Firing callback of kind '{RequestKind.ToString()}' has failed: {Ex.Message}")
            ' The parameter count is logged because most failures here come from the argument
            ' positions not matching the kind.
            WriteErrorToFile("clsRequestQueueManager", "FireRNBLCallback", 0, 0, $"Number Of parameters '{Parameters.Length}' ")
        End Try
    End Sub


#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                DisposeObject(m_objQueue)
                DisposeObject(m_objRequest)
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
