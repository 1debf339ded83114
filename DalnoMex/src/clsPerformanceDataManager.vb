' Collects the timing of each user request piece by piece and writes it as one CSV row per request
' once enough has arrived. Callers invoke WriteData several times for the same request, each time
' passing whichever timestamps they have; the values are merged into a PerformanceData entry held
' in _requests under a resolved menu id. IsAllDataCommandArrived decides from the id's category
' whether the entry is complete, and WriteDataToLogFile then logs the row and drops the entry.
' WriteSystemLoadingAction writes finished start/end pairs straight to a second log. The
' constructor must run first, because it configures log4net and writes both header rows.
Imports System.IO

Public Class clsPerformanceDataManager
    Private Const COMMA = ","
    ''' <summary>
    ''' Both loggers are looked up by name, so the log4net configuration decides which file and
    ''' level each one uses.
    ''' </summary>
    Private Shared ReadOnly PerformanceActivityLog As log4net.ILog = log4net.LogManager.GetLogger("PerformanceLogger")
    Private Shared ReadOnly SystemLoadingPerformanceActivityLog As log4net.ILog = log4net.LogManager.GetLogger("SystemLoadingPerformanceLogger")

    ''' <summary>
    ''' Every method that writes a line takes this lock, so rows from different threads are not
    ''' interleaved within one call.
    ''' </summary>
    Private _syncLockWritterObject As Object = New Object
    ''' <summary>
    ''' These names are pushed into log4net only during construction, so changing them afterwards
    ''' does not move the output.
    ''' </summary>
    Public PerformanceLoggerFileName As String = LogsFolder & "PerformanceActivityLog.csv"
    Public PerformanceMainScreenFileName As String = LogsFolder & "SystemLoadingPerformanceActivityLog.csv"
    ''' <summary>
    ''' Chooses which set of fields completes an ordinary request in IsAllDataCommandArrived; the
    ''' constructor sets it to True.
    ''' </summary>
    Private _isCacheActive As Boolean
    ''' <summary>
    ''' Requests still waiting for fields, keyed by resolved menu id; an entry leaves the dictionary
    ''' when its row is written.
    ''' </summary>
    Private _requests As Dictionary(Of String, PerformanceData)
    ''' <summary>
    ''' Maps a command menu id to the first menu id seen with it, so later calls that carry only the
    ''' command id merge into the same entry.
    ''' </summary>
    Private _commandsMenuIdList As Dictionary(Of String, String)

    Private _commandsUIIndependant As List(Of String)
    Private _commandsConditionIndependent As List(Of String)
    Private _commandsXMLDependent As List(Of String)

    Public Sub New()
        _isCacheActive = True
        _requests = New Dictionary(Of String, PerformanceData)
        ' A host that has not configured log4net gets the two CSV loggers from the log4net.config
        ' shipped in the application folder, writing to the two file names above.
        Dim repository = log4net.LogManager.GetRepository(GetType(clsPerformanceDataManager).Assembly)
        If Not repository.Configured Then
            log4net.GlobalContext.Properties("PerformanceLoggerFileName") = PerformanceLoggerFileName
            log4net.GlobalContext.Properties("PerformanceMainScreenFileName") = PerformanceMainScreenFileName
            log4net.Config.XmlConfigurator.Configure(repository, New FileInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "log4net.config")))
        End If
        WritePerformanceFileHeader()
        WriteMainScreenPerformanceFileHeader()
    End Sub


    ''' <summary>
    ''' Ids in this list count as complete once size and both controller times exist, even with no
    ''' UI times; otherwise they fall through to the general rule.
    ''' </summary>
    Protected ReadOnly Property CommandsUIIndependant As List(Of String)
        Get
            If _commandsUIIndependant Is Nothing Then _commandsUIIndependant = (New String() {"4", "144", "105", "11", "2", "92", "101", "102", "106", "107", "104", "103", "108", "110", "111", "112", "113", "114", "115", "134", "135", "13", "94", "74", "166", "249", "128", "222", "239", "98", "29", "146", "224", "150", "208", "207", "206", "74", "93"}).ToList
            Return _commandsUIIndependant
        End Get
    End Property

    ''' <summary>
    ''' Ids in this list are written on their first call, with an empty total-time column.
    ''' </summary>
    Protected ReadOnly Property CommandsConditionIndependent As List(Of String)
        Get
            If _commandsConditionIndependent Is Nothing Then _commandsConditionIndependent = (New String() {"0", "1"}).ToList
            Return _commandsConditionIndependent
        End Get
    End Property

    Protected ReadOnly Property CommandsXMLDependent As List(Of String)
        Get
            If _commandsXMLDependent Is Nothing Then _commandsXMLDependent = (New String() {"45", "46", "63"}).ToList
            Return _commandsXMLDependent
        End Get
    End Property


    ''' <summary>
    ''' Writes command performance data to log file
    ''' </summary>
    ''' <param name="MenuId">CultureMenuID: Which user request</param>
    Public Sub WriteData(Optional MenuId As String = Nothing, Optional CommandSizeInByte As String = Nothing, Optional ReceivedRequestFromUITime As String = Nothing, Optional RequestStartProcessTime As String = Nothing, Optional TimeRequestSentToController As String = Nothing, Optional TimeResponseReceivedFromController As String = Nothing, Optional RequestDeliveredToUITime As String = Nothing, Optional CommandMenuId As String = Nothing, Optional RelatedObjectsCount As Integer = 0)
        ' Created on first use rather than in the constructor.
        _commandsMenuIdList = If(_commandsMenuIdList Is Nothing, New Dictionary(Of String, String), _commandsMenuIdList)

        Dim mMenuId As String
        Dim mData As PerformanceData

        ' With both ids, the first menu id seen for a command id is kept and "-1" is never mapped.
        ' With only a command id, a mapped one resolves to its menu id: after
        ' WriteData(MenuId:="12", CommandMenuId:="C7"), a call with only CommandMenuId:="C7"
        ' updates entry "12". An unmapped command id is used as the key itself. Callers must pass
        ' at least one id; with neither, mMenuId stays Nothing and ContainsKey throws.
        If MenuId IsNot Nothing And CommandMenuId IsNot Nothing Then
            If CommandMenuId <> "-1" Then If Not _commandsMenuIdList.ContainsKey(CommandMenuId) Then _commandsMenuIdList.Add(CommandMenuId, MenuId)
            mMenuId = MenuId
        ElseIf MenuId Is Nothing And CommandMenuId IsNot Nothing Then
            mMenuId = If(_commandsMenuIdList.ContainsKey(CommandMenuId), _commandsMenuIdList(CommandMenuId), CommandMenuId)
        ElseIf MenuId IsNot Nothing And CommandMenuId Is Nothing Then
            mMenuId = MenuId
        End If

        If _requests.ContainsKey(mMenuId) Then
            mData = _requests(mMenuId)
            ' A start time arriving when this key already has one marks a new request for the
            ' same menu, so the earlier timing is written out before its fields are cleared; the
            ' cleared entry is kept under its key for the new request.
            If Not String.IsNullOrEmpty(mData.RequestStartProcessTime) And RequestStartProcessTime IsNot Nothing Then
                ' WriteDataToLogFile removes the key from _requests, which is why the assignment
                ' below puts the cleared entry back. The row written here may have blank columns.
                WriteDataToLogFile(mData)
                ClearData(mData)
                mData.MenuId = mMenuId
                _requests(mMenuId) = mData
            End If
            ' Each field is filled only while still empty, so the first value to arrive wins and
            ' later ones are ignored until the entry is written or cleared.
            mData.RequestStartProcessTime = If(mData.RequestStartProcessTime = String.Empty And RequestStartProcessTime IsNot Nothing, RequestStartProcessTime, mData.RequestStartProcessTime)
            mData.CommandSizeInByte = If(mData.CommandSizeInByte = String.Empty And CommandSizeInByte IsNot Nothing, CommandSizeInByte, mData.CommandSizeInByte)
            mData.ReceivedRequestFromUITime = If(mData.ReceivedRequestFromUITime = String.Empty And ReceivedRequestFromUITime IsNot Nothing, ReceivedRequestFromUITime, mData.ReceivedRequestFromUITime)
            mData.TimeRequestSentToController = If(mData.TimeRequestSentToController = String.Empty And TimeRequestSentToController IsNot Nothing, TimeRequestSentToController, mData.TimeRequestSentToController)
            mData.TimeResponseReceivedFromController = If(mData.TimeResponseReceivedFromController = String.Empty And TimeResponseReceivedFromController IsNot Nothing, TimeResponseReceivedFromController, mData.TimeResponseReceivedFromController)
            mData.RequestDeliveredToUITime = If(mData.RequestDeliveredToUITime = String.Empty And RequestDeliveredToUITime IsNot Nothing, RequestDeliveredToUITime, mData.RequestDeliveredToUITime)
            ' The first nonzero count is kept.
            mData.RelatedObjectsCount = If(mData.RelatedObjectsCount <> 0, mData.RelatedObjectsCount, RelatedObjectsCount)
        Else
            mData = New PerformanceData
            mData.MenuId = If(MenuId IsNot Nothing, MenuId, mMenuId)
            mData.RequestStartProcessTime = If(RequestStartProcessTime IsNot Nothing, RequestStartProcessTime, String.Empty)
            mData.CommandSizeInByte = If(CommandSizeInByte IsNot Nothing, CommandSizeInByte, String.Empty)
            mData.ReceivedRequestFromUITime = If(ReceivedRequestFromUITime IsNot Nothing, ReceivedRequestFromUITime, String.Empty)
            mData.TimeRequestSentToController = If(TimeRequestSentToController IsNot Nothing, TimeRequestSentToController, String.Empty)
            mData.TimeResponseReceivedFromController = If(TimeResponseReceivedFromController IsNot Nothing, TimeResponseReceivedFromController, String.Empty)
            mData.RequestDeliveredToUITime = If(RequestDeliveredToUITime IsNot Nothing, RequestDeliveredToUITime, String.Empty)
            ' A new entry still has a count of 0, so this always takes the argument.
            mData.RelatedObjectsCount = If(mData.RelatedObjectsCount <> 0, mData.RelatedObjectsCount, RelatedObjectsCount)

            _requests.Add(mMenuId, mData)
        End If

        ' Checked on every call, including the first, so a request can be written as soon as its
        ' last required field arrives.
        If IsAllDataCommandArrived(mData) Then
            WriteDataToLogFile(mData)
        End If
    End Sub

    ''' <summary>
    ''' Clears the object in place, so any reference to it, including the one in _requests, sees the
    ''' empty state.
    ''' </summary>
    Private Sub ClearData(Data As PerformanceData)
        Data.MenuId = String.Empty
        Data.RequestStartProcessTime = String.Empty
        Data.CommandSizeInByte = String.Empty
        Data.ReceivedRequestFromUITime = String.Empty
        Data.TimeRequestSentToController = String.Empty
        Data.TimeResponseReceivedFromController = String.Empty
        Data.RequestDeliveredToUITime = String.Empty
        Data.RelatedObjectsCount = 0
    End Sub

    Public Sub WriteSystemLoadingAction(ActionName As String, ActionStartTime As Date, ActionEndTime As Date)
        Dim mStr As String

        ' For example, an action from 10:00:00.000 to 10:00:01.250 gives
        ' "Load,10:00:00.000,10:00:01.250,..." followed by the duration. An end before the start
        ' gives a negative duration.
        SyncLock _syncLockWritterObject
            ' "HH" is the 24-hour clock. The last column is the TimeSpan
            ' text, such as "00:00:01.2500000".
            mStr = ActionName & COMMA & ActionStartTime.ToString("HH:mm:ss.fff") & COMMA & ActionEndTime.ToString("HH:mm:ss.fff") & COMMA & (ActionEndTime.Subtract(ActionStartTime)).ToString

            SystemLoadingPerformanceActivityLog.Info(mStr)
        End SyncLock
    End Sub

    Private Sub WritePerformanceFileHeader()
        Dim mStr As String
        SyncLock _syncLockWritterObject
            mStr = "Date, MenuID, CommandSizeInByte, TimeReceivedFromUI, RequestStartProcessTime, TimeRequestSentToTheController, TimeResponseReceivedFromController, TimeRequestDeliveredToUI, RelatedObjectsCount, Total Time"
            ' Logged at Fatal, above the Info level used for data rows, so any threshold that lets
            ' data rows through also passes the header. Each new instance adds another header
            ' line.
            PerformanceActivityLog.Fatal(mStr)
        End SyncLock
    End Sub


    Private Sub WriteMainScreenPerformanceFileHeader()
        Dim mStr As String
        SyncLock _syncLockWritterObject
            mStr = "Action Name, Action Start Time, Action End Time, Total Time"
            SystemLoadingPerformanceActivityLog.Fatal(mStr)
        End SyncLock
    End Sub

    ''' <summary>
    ''' Determines when it's all required data has arrived  
    ''' </summary>
    Private Function IsAllDataCommandArrived(Data As PerformanceData) As Boolean
        ' Checks run in order. Condition-independent ids pass at once. UI-independent and
        ' XML-dependent ids pass on their own field sets, or else fall through to the general rule
        ' below. For example, id "4" with size, sent and received times set passes with no UI
        ' times.
        If CommandsConditionIndependent.Contains(Data.MenuId) Then Return True
        If CommandsUIIndependant.Contains(Data.MenuId) Then
            If Not String.IsNullOrEmpty(Data.CommandSizeInByte) And Not String.IsNullOrEmpty(Data.TimeRequestSentToController) And Not String.IsNullOrEmpty(Data.TimeResponseReceivedFromController) Then Return True
        End If
        If CommandsXMLDependent.Contains(Data.MenuId) Then
            If Not String.IsNullOrEmpty(Data.ReceivedRequestFromUITime) And Not String.IsNullOrEmpty(Data.RequestDeliveredToUITime) And Not String.IsNullOrEmpty(Data.RequestStartProcessTime) Then Return True
        End If

        ' With the cache active, a request is complete with the UI receive, UI deliver and start
        ' times. Otherwise all six timestamps are needed.
        If _isCacheActive Then
            If Not String.IsNullOrEmpty(Data.ReceivedRequestFromUITime) And Not String.IsNullOrEmpty(Data.RequestDeliveredToUITime) And Not String.IsNullOrEmpty(Data.RequestStartProcessTime) Then
                Return True
            End If
        Else
            If Not String.IsNullOrEmpty(Data.CommandSizeInByte) And Not String.IsNullOrEmpty(Data.ReceivedRequestFromUITime) And Not String.IsNullOrEmpty(Data.TimeRequestSentToController) And Not String.IsNullOrEmpty(Data.TimeResponseReceivedFromController) And Not String.IsNullOrEmpty(Data.RequestDeliveredToUITime) And Not String.IsNullOrEmpty(Data.RequestStartProcessTime) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Write data to CSV file
    ''' </summary>
    Private Sub WriteDataToLogFile(Data As PerformanceData)
        Dim mStr As String
        Dim mTotalTime As String
        SyncLock _syncLockWritterObject
            Try
                'proccessing
                If Not CommandsConditionIndependent.Contains(Data.MenuId) Then
                    If Data.ReceivedRequestFromUITime <> String.Empty AndAlso Data.RequestDeliveredToUITime <> String.Empty Then
                        ' DateTime.Parse uses the current culture. Text it cannot parse throws
                        ' into the Catch below.
                        mTotalTime = DateTime.Parse(Data.RequestDeliveredToUITime).Subtract(DateTime.Parse(Data.ReceivedRequestFromUITime)).ToString()
                    ElseIf Data.TimeRequestSentToController <> String.Empty AndAlso Data.TimeResponseReceivedFromController <> String.Empty Then
                        mTotalTime = DateTime.Parse(Data.TimeResponseReceivedFromController).Subtract(DateTime.Parse(Data.TimeRequestSentToController)).ToString()
                    End If
                End If
                mStr = Date.Today.ToShortDateString & COMMA & Data.MenuId & COMMA & Data.CommandSizeInByte & COMMA & Data.ReceivedRequestFromUITime & COMMA & Data.RequestStartProcessTime & COMMA & Data.TimeRequestSentToController & COMMA & Data.TimeResponseReceivedFromController & COMMA & Data.RequestDeliveredToUITime & COMMA & Data.RelatedObjectsCount.ToString() & COMMA & mTotalTime
                PerformanceActivityLog.Info(mStr)
                ' Reached only after a successful write, so a failed row leaves its entry pending
                ' in _requests.
                _requests.Remove(Data.MenuId)
            Catch ex As Exception
                Dim mTable As DataTable = Nothing
                ' The error is recorded through Utilities and not rethrown, so WriteData callers
                ' never see it.
                Utilities.WriteErrorToFile("clsPerformanceDataManager", "WriteDataToLogFile", 0, 0, ex.Message, 0, False, "", mTable, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            End Try
        End SyncLock
    End Sub
End Class

''' <summary>
''' Holds one request's timing values as text, parsed only when the total time is computed. An empty
''' string means the value has not arrived yet.
''' </summary>
Public Class PerformanceData
    Property MenuId As String
    Property CommandSizeInByte As String
    Property ReceivedRequestFromUITime As String
    Property RequestStartProcessTime As String
    Property TimeRequestSentToController As String
    Property TimeResponseReceivedFromController As String
    Property RequestDeliveredToUITime As String
    Property RelatedObjectsCount As Integer
End Class
