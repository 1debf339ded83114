' Updates one controller's history tables in sequence on a background task.
' SetControllerHistoryTables supplies a map of menu IDs to names, and StartHistoryTablesUpdate, if
' idle and the map is not empty, runs a state machine that asks the controller manager to update
' each table by ID and then waits. The DoneReadingHistoryTable event from EventManagerObj,
' filtered by this instance's controller number, moves it to the next table after a 5-second
' pause. When the last table is done, or the task fails, the state returns to IDLE and the
' manager's DoneUpdateHistoryTables is called.
Imports DalnoMex
''' <summary>
'''  This class should handle the process that update the controller history tables.
''' </summary>
Public Class clsMngIns_HistoryDataUpdater
    Private dicHistoryTables As Dictionary(Of Integer, String)
    Private myControllerManager As clsControllerManager
    Private enumHistoryProcessState As HistoryTablesUpdateStates
    Private currentMenuInProcessIdx As Integer
    ''' <summary>
    ''' Serializes calls to DoneReadingHistoryTable.
    ''' </summary>
    Private lockObj As Object = New Object
    Private logHistoryProcess As Boolean
    Private controllerNumber As Integer

    ''' <summary>
    ''' Consructor
    ''' </summary>
    Public Sub New()
        ' IDLE is the last enum member, so the field would otherwise start as START; it has to be
        ' set explicitly.
        enumHistoryProcessState = HistoryTablesUpdateStates.IDLE

        ' Create new list Of History tables to be Updated
        dicHistoryTables = New Dictionary(Of Integer, String)
        ' Every instance subscribes to the same shared event, so each receives notifications for
        ' all controllers and filters them by number.
        AddHandler EventManagerObj.DoneReadingHistoryTable, AddressOf Me.DoneReadingHistoryTable
    End Sub

    Public Sub New(ByRef prmObjControllerManager As clsControllerManager)
        ' Runs the parameterless constructor first for the state, empty map and event
        ' subscription; the manager must not be Nothing because its ControllerNumber is read at
        ' once.
        Me.New()
        controllerNumber = prmObjControllerManager.ControllerNumber
        ' Set Controller Manager
        myControllerManager = prmObjControllerManager
        logHistoryProcess = config_set.DebugSet.logHistoryReadProcess
    End Sub

    Public Sub SetControllerHistoryTables(prmLstHistoryTablesIDs As Dictionary(Of Integer, String))
        If Not IsNothing(prmLstHistoryTablesIDs) Then
            ' The caller's dictionary is stored by reference, not copied; a Nothing argument
            ' leaves the previous map, empty at construction, in place.
            dicHistoryTables = prmLstHistoryTablesIDs
            Utilities.WriteLoggerFile("HistoryTablesUpdater", "InitHistoryTablesUpdateProcess", controllerNumber, 0, String.Format("Totals History Tables: {0}", dicHistoryTables.Count), 0, True, False, "", False, False, "", True)
        Else
            Utilities.WriteErrorToFile("HistoryTablesUpdater", "InitHistoryTablesUpdateProcess", controllerNumber, 0, "History Tables List IS Empty", 0, False, "", Nothing, 0, Nothing)
        End If
    End Sub

    Public Sub StartHistoryTablesUpdate()
        Try
            If isUpdateHistoryProcessCanStart() Then
                Utilities.WriteLoggerFile("HistoryTablesUpdater", "startHistoryTablesUpdate", controllerNumber, 0, "History tables update has started.", 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)
                enumHistoryProcessState = HistoryTablesUpdateStates.START

                'Start controllers update
                Task.Run(Sub()
                             Try
                                 HistoryTablesUpdateWorkingProcess()
                             Catch ex As Exception
                                 Utilities.WriteErrorToFile("HistoryTablesUpdater", "HistoryTablesUpdateWorkingProcess", controllerNumber, 0, "Error with updating history tables: " & ex.ToString, 0, False, "", Nothing, 0, Nothing)
                                 enumHistoryProcessState = HistoryTablesUpdateStates.IDLE
                                 myControllerManager.DoneUpdateHistoryTables()
                             End Try
                         End Sub)
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryTablesUpdater", "startHistoryTablesUpdate", controllerNumber, 0, "Error with updating history tables: " & ex.ToString, 0, False, "", Nothing, 0, Nothing)
        End Try
    End Sub
    Private Function isUpdateHistoryProcessCanStart() As Boolean
        Dim isUpdateCanStart As Boolean = False

        ' An empty map gives False, so the call returns without starting anything or telling the
        ' manager.
        If enumHistoryProcessState = HistoryTablesUpdateStates.IDLE And dicHistoryTables.Count > 0 Then
            isUpdateCanStart = True
        End If


        Return isUpdateCanStart
    End Function


    Private Sub HistoryTablesUpdateWorkingProcess()
        Dim menuID As Integer
        Dim menuName As String

        Do While Not enumHistoryProcessState = HistoryTablesUpdateStates.IDLE
            Select Case enumHistoryProcessState
                Case HistoryTablesUpdateStates.START
                    'Init the Process
                    currentMenuInProcessIdx = 0
                    enumHistoryProcessState = HistoryTablesUpdateStates.UPDATE_TABLE
                Case HistoryTablesUpdateStates.UPDATE_TABLE
                    ' A Dictionary enumerates Keys and Values in the same order, so one index
                    ' pairs an ID with its name; for {7:"A", 9:"B"} index 1 gives 9 and "B".
                    menuID = dicHistoryTables.Keys.ToList()(currentMenuInProcessIdx)
                    menuName = dicHistoryTables.Values.ToList()(currentMenuInProcessIdx)
                    Utilities.WriteLoggerFile("HistoryTablesUpdater", "HistoryTablesUpdateWorkingProcess", controllerNumber, 0, String.Format("History table: {0} update has started.", menuName), 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)
                    ' The wait state is set before UpdateHistoryTable so a done event raised
                    ' during that call is not overwritten afterwards.
                    enumHistoryProcessState = HistoryTablesUpdateStates.WAIT_FOR_TABLE_TO_FINISH_UPDATE
                    myControllerManager.UpdateHistoryTable(menuID)
                Case HistoryTablesUpdateStates.SET_NEXT_TABLE
                    ' menuName still holds the name set in the last UPDATE_TABLE pass.
                    Utilities.WriteLoggerFile("HistoryTablesUpdater", "HistoryTablesUpdateWorkingProcess", controllerNumber, 0, String.Format("History table: {0} update has Finished.", menuName), 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)
                    If currentMenuInProcessIdx + 1 < dicHistoryTables.Count Then
                        ' The 5000 ms pause falls only between tables, never after the last; three
                        ' tables add two pauses, 10 seconds in all.
                        Threading.Thread.Sleep(5000)
                        currentMenuInProcessIdx += 1
                        enumHistoryProcessState = HistoryTablesUpdateStates.UPDATE_TABLE
                    Else
                        ' Write To Log DONE History tables update process
                        Utilities.WriteLoggerFile("HistoryTablesUpdater", "HistoryTablesUpdateWorkingProcess", 0, 0, "History tables update process has Finished.", 0, logHistoryProcess, False, "", False, False, "", logHistoryProcess)
                        enumHistoryProcessState = HistoryTablesUpdateStates.IDLE
                        ' The manager is told the run ended both here and in the error path of
                        ' StartHistoryTablesUpdate.
                        myControllerManager.DoneUpdateHistoryTables()
                    End If

            End Select
        Loop
    End Sub

    Private Sub DoneReadingHistoryTable(ByVal prmControllerNumber As Integer)
        ' thread Locker
        SyncLock (lockObj)
            ' Only close the correct history file based on key
            If prmControllerNumber = controllerNumber Then
                enumHistoryProcessState = HistoryTablesUpdateStates.SET_NEXT_TABLE
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' IDLE ends the worker loop; any other value keeps it running.
    ''' </summary>
    Private Enum HistoryTablesUpdateStates
        START
        WAIT_FOR_TABLE_TO_FINISH_UPDATE
        SET_NEXT_TABLE
        UPDATE_TABLE
        IDLE
    End Enum

End Class
