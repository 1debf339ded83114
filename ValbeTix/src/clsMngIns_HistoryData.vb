' Runs a periodic history-table update across the registered controller managers, one controller
' at a time. A System.Timers.Timer fires after the configured interval, and if no cycle is running
' and at least one manager is registered, the timer is stopped and a background task walks a state
' machine through the list. For each manager it calls StartHistoryTablesUpdate, waits until the
' DoneUpdatingControllerHistoryTables event from EventManagerObj moves the state on, pauses for
' the configured gap, and advances. After the last manager, or on an error in the task, the state
' returns to IDLE and the timer is restarted.
Imports DalnoMex
Public Class clsMngIns_HistoryData
    Private timerObj As System.Timers.Timer
    Private lstControllersManagers As List(Of clsControllerManager)
    Private enumHistoryUpdateProcessState As HistoryUpdateStates
    Private currentControllerInProcess As clsControllerManager
    Private historyUpdateInterval As Integer
    ''' <summary>
    ''' Gap after each controller finishes before the next one starts, in milliseconds; compared
    ''' with stopwatchObj in the wait state.
    ''' </summary>
    Private waitTimeBetweenControllerHistoryUpdateInMiliSec
    Private stopwatchObj As Stopwatch
    Private logHistoryProcess As Boolean

    ''' <summary>
    ''' Constructor
    ''' </summary>
    ''' <param name="prmHistoryUpdateIntervalInMinutes"></param>
    ''' <param name="prmWaitTimeBetweenControllerHistoryUpdateInSec"></param>
    ''' <param name="prmLogHistoryProcess"></param>
    Public Sub New(ByVal prmHistoryUpdateIntervalInMinutes As Integer, ByVal prmWaitTimeBetweenControllerHistoryUpdateInSec As Integer, ByVal prmLogHistoryProcess As Boolean)
        ' Both settings become milliseconds: 5 minutes gives 5*60*1000 = 300000 for the timer
        ' interval, and 30 seconds gives 30000 for the gap.
        waitTimeBetweenControllerHistoryUpdateInMiliSec = prmWaitTimeBetweenControllerHistoryUpdateInSec * 1000
        historyUpdateInterval = prmHistoryUpdateIntervalInMinutes * 60 * 1000
        logHistoryProcess = prmLogHistoryProcess
        timerObj = New System.Timers.Timer(historyUpdateInterval)
        AddHandler timerObj.Elapsed, AddressOf startControllersHistoryUpdate
        ' Subscribed to the shared EventManagerObj; the worker loop moves past a controller only
        ' when this event is raised.
        AddHandler EventManagerObj.DoneUpdatingControllerHistoryTables, AddressOf Me.DoneUpdatingControllerHistoryTables

        ' Create Controllers managers list
        lstControllersManagers = New List(Of clsControllerManager)
        stopwatchObj = New Stopwatch
        Utilities.WriteLoggerFile("HistoryDataUpdateManager", "", 0, 0, String.Format("Start History Data Update Manager. Intervals sets to: Process Intervals: {0} Minutes. Wait time before continue to next controller set to {1} Sec.", prmHistoryUpdateIntervalInMinutes, prmWaitTimeBetweenControllerHistoryUpdateInSec), 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)
    End Sub

    ''' <summary>
    ''' Method add new controller manager to "Starts History Update" Manager
    ''' </summary>
    ''' <param name="prmControllerManager"></param>
    Public Sub AddController(ByRef prmControllerManager As clsControllerManager)

        ' Managers are matched by ControllerNumber, so a second manager with the same number is
        ' ignored.
        For Each controllerMgr As clsControllerManager In lstControllersManagers

            If controllerMgr.ControllerNumber = prmControllerManager.ControllerNumber Then
                ' Add controller manager just once
                Exit Sub
            End If
        Next

        lstControllersManagers.Add(prmControllerManager)
        Utilities.WriteLoggerFile("HistoryDataUpdateManager", "AddController", 0, 0, String.Format("Add controller {0}. Number Of Controller is {1}.", prmControllerManager.ControllerNumber, lstControllersManagers.Count), 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)

    End Sub


    Public Sub StartManager()
        timerObj.Enabled = True
        ' The timer keeps its default AutoReset, so Elapsed fires every interval until a cycle
        ' stops it.
        timerObj.Start()
        Utilities.WriteLoggerFile("HistoryDataUpdateManager", "StartManager", 0, 0, "", 0, True, False, "", False, False, "", True)
    End Sub

    Private Sub startControllersHistoryUpdate(Source As Object, e As System.Timers.ElapsedEventArgs)
        Try
            Utilities.WriteLoggerFile("HistoryDataUpdateManager", "startHistoryTablesUpdate", 0, 0, "History tables update timer elapsed.", 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)
            ' A tick can arrive while a cycle is still running; the state check makes such ticks
            ' log and return without starting a second cycle.
            If isUpdateHistoryProcessCanStart() Then
                timerObj.Enabled = False
                timerObj.Stop()
                Utilities.WriteLoggerFile("HistoryDataUpdateManager", "startHistoryTablesUpdate", 0, 0, "History tables update has started.", 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)
                enumHistoryUpdateProcessState = HistoryUpdateStates.START

                'Start controllers update
                Task.Run(Sub()
                             Try
                                 HistoryUpdateWorkingProcess()
                             Catch ex As Exception
                                 Utilities.WriteErrorToFile("HistoryDataUpdateManager", "HistoryUpdateWorkingProcess", 0, 0, "Error with updating history tables: " & ex.ToString, 0, False, "", Nothing, 0, Nothing)
                                 ' On failure the stopwatch and state are reset and the timer
                                 ' restarted, so the next tick can begin a fresh cycle instead of
                                 ' the manager staying in a non-idle state.
                                 stopwatchObj.Reset()
                                 enumHistoryUpdateProcessState = HistoryUpdateStates.IDLE
                                 timerObj.Enabled = True
                                 timerObj.Start()
                             End Try
                         End Sub)
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryDataUpdateManager", "startHistoryTablesUpdate", 0, 0, "Error with updating history tables: " & ex.ToString, 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub
    Private Function isUpdateHistoryProcessCanStart() As Boolean
        Dim isUpdateCanStart As Boolean = False

        ' The state field is not set in the constructor; it starts at IDLE because IDLE is the
        ' enum's first member and an unset field holds 0.
        If enumHistoryUpdateProcessState = HistoryUpdateStates.IDLE And lstControllersManagers.Count > 0 Then
            isUpdateCanStart = True
        End If


        Return isUpdateCanStart
    End Function

    Private Sub HistoryUpdateWorkingProcess()
        ' The index is local and starts at 0, so each cycle begins again with the first registered
        ' manager.
        Dim currentControllerMngIdx As Integer = 0
        ' The loop does not sleep; in WAIT_FOR_CONTROLLER_TO_FINISH_UPDATE it keeps iterating with
        ' no action until the done-event handler, running on another thread, changes the state.
        Do While Not enumHistoryUpdateProcessState = HistoryUpdateStates.IDLE

            Select Case enumHistoryUpdateProcessState
                Case HistoryUpdateStates.START
                    'Init the Process
                    currentControllerInProcess = lstControllersManagers(currentControllerMngIdx)
                    enumHistoryUpdateProcessState = HistoryUpdateStates.UPDATE_CONTROLLER
                    Utilities.WriteLoggerFile("HistoryDataUpdateManager", "HistoryUpdateWorkingProcess", currentControllerInProcess.ControllerNumber, 0, "Set History tables update Process For Controller.", 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)

                Case HistoryUpdateStates.UPDATE_CONTROLLER
                    ' The state moves to waiting before StartHistoryTablesUpdate is called, so a
                    ' done event raised during or right after that call is not overwritten by a
                    ' later assignment.
                    enumHistoryUpdateProcessState = HistoryUpdateStates.WAIT_FOR_CONTROLLER_TO_FINISH_UPDATE
                    currentControllerInProcess.StartHistoryTablesUpdate()
                    Utilities.WriteLoggerFile("HistoryDataUpdateManager", "HistoryUpdateWorkingProcess", currentControllerInProcess.ControllerNumber, 0, "Start History tables update Process.", 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)

                Case HistoryUpdateStates.SET_NEXT_CONTROLLER
                    ' With three managers the index goes 0, 1, 2; at 2, 2+1 < 3 is false, so the
                    ' cycle ends instead of reading past the list.
                    If currentControllerMngIdx + 1 < lstControllersManagers.Count Then
                        currentControllerMngIdx += 1
                        currentControllerInProcess = lstControllersManagers(currentControllerMngIdx)
                        enumHistoryUpdateProcessState = HistoryUpdateStates.UPDATE_CONTROLLER
                        Utilities.WriteLoggerFile("HistoryDataUpdateManager", "HistoryUpdateWorkingProcess", currentControllerInProcess.ControllerNumber, 0, "Set Next Controller.", 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)
                    Else
                        enumHistoryUpdateProcessState = HistoryUpdateStates.IDLE
                        Utilities.WriteLoggerFile("HistoryDataUpdateManager", "HistoryUpdateWorkingProcess", currentControllerInProcess.ControllerNumber, 0, "DONE History tables update Process.", 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)
                        ' Restarting here means the next cycle begins a full interval after the
                        ' last controller finishes.
                        timerObj.Enabled = True
                        timerObj.Start()
                    End If

                Case HistoryUpdateStates.WAIT_BEFORE_CONTINUE_TO_NEXT_CONTROLLER
                    ' The stopwatch was started by the done-event handler; with a 30-second gap
                    ' the state stays here until more than 30000 ms have passed, then it is reset
                    ' for the next controller.
                    If stopwatchObj.ElapsedMilliseconds > waitTimeBetweenControllerHistoryUpdateInMiliSec Then
                        stopwatchObj.Stop()
                        stopwatchObj.Reset()
                        enumHistoryUpdateProcessState = HistoryUpdateStates.SET_NEXT_CONTROLLER
                    End If

                Case HistoryUpdateStates.WAIT_FOR_CONTROLLER_TO_FINISH_UPDATE

            End Select
        Loop
    End Sub

    ''' <summary>
    ''' Moves the loop into the wait state whatever prmControllerNumber holds, and starts the
    ''' stopwatch that the wait state reads.
    ''' </summary>
    Private Sub DoneUpdatingControllerHistoryTables(prmControllerNumber As Integer)
        Utilities.WriteLoggerFile("HistoryDataUpdateManager", "DoneUpdatingControllerHistoryTables", currentControllerInProcess.ControllerNumber, 0, "DONE History tables update For Controller.", 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)
        enumHistoryUpdateProcessState = HistoryUpdateStates.WAIT_BEFORE_CONTINUE_TO_NEXT_CONTROLLER
        stopwatchObj.Start()
    End Sub

    ''' <summary>
    ''' IDLE stays first so the unset state field starts idle.
    ''' </summary>
    Private Enum HistoryUpdateStates
        IDLE
        WAIT_FOR_CONTROLLER_TO_FINISH_UPDATE
        WAIT_BEFORE_CONTINUE_TO_NEXT_CONTROLLER
        SET_NEXT_CONTROLLER
        UPDATE_CONTROLLER
        START
    End Enum

End Class
