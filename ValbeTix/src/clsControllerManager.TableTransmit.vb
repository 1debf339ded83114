' Sends edited menu tables from the GUI to a controller and keeps the menu table cache in step
' afterwards; it also answers table requests from the cache and builds internal main-screen
' requests. A transmit is a state machine driven by m_enumTransmingTableProcessState under
' m_objSyncLockObject: it converts the DataTable to a structure, then to a buffer, transmits it,
' refreshes the cache, checks the controller signature, and may reload the layout and raise
' MenuUpdated. The caller must set the starting state first. The send-to-all path does this for
' each house and reuses the same method with that house's number, collecting results in
' m_listSendToAllResult instead of notifying the applicant. Request.Properties(0) carries the
' DataSet to send and is overwritten with a numeric code (-22 or -23) on failure.
Imports ValbeTix.clsRNBLEngine
Imports DalnoMex
Imports DalnoMex.Controllers
Imports DalnoMex.Controllers.AlarmsDefinitions
Imports DalnoMex.Menus
Imports DalnoMex.Units
Imports DalnoMex.Units.Accumulators
Imports DalnoMex.Units.AIs
Imports DalnoMex.Units.AOs
Imports DalnoMex.Units.DIs
Imports DalnoMex.Units.DOs
Imports DalnoMex.Units.Rooms
Imports DalnoMex.Units.SPs
Imports DalnoMex.Units.UIs
Imports DalnoMex.Units.VirSensors
Imports System.Threading.Thread
Imports SolnoLio

Imports DalnoMex.Units.ModuForms
Imports System.Threading

Partial Public Class clsControllerManager
    Implements IDisposable

#Region "Definitions"
    'in case of control generic - house number = house number and control number = slave number

    Public Event MenuUpdated As MenuUpdatedEventHandler
#End Region


    ''' <summary>
    ''' Answers a table request from the cache when possible and returns True only when the
    ''' applicant was notified with cached data. Returning False tells the caller to load the table
    ''' another way. This happens when the menu is not cached, when the signature changed, when
    ''' conversion fails, or when an exception is logged.
    ''' </summary>
    Private Function TryReturnMenuTableFromCache(Request As RNBLRequest, MenuID As Integer) As Boolean
        Dim menuTable = TableManager.GetCacheMenuTableObjectIfAvailable(MenuID)
        If menuTable IsNot Nothing Then
            WriteLoggerFile("clsControllerManager", "TryReturnMenuTableFromCache", m_intControllerNumber, menuTable.TableCmd, $"Getting {MenuID} menu id from cache.")
            ' A cached table is still used when CheckIsCacheAvailable is False, as long as the
            ' controller signature is unchanged. Only a changed signature forces a fresh load.
            If Not CheckIsCacheAvailable() Then
                If CheckIsSystemSignatureChanged() Then
                    Return False
                End If
            End If
            Try
                Dim DataToReturnToGUI As New DataSet
                ' For controllers other than cControl_Generic, the controller's current Units are
                ' copied into the cached table before it is converted. This way the data built for
                ' the GUI reflects the live unit set rather than the one stored with the cache
                ' entry.
                If Not TypeOf Controller Is cControl_Generic Then menuTable.CopyUnits(Controller.Units)
                If Controller.ConvertBufferDataToDatatable(menuTable, DataToReturnToGUI, Request.ClientLanguage) Then
                    NotifyRequestApplicant(Request, eRNBLResult.API_SUCCESS, menuTable.MetadataTable, Nothing, Nothing, DataToReturnToGUI)
                    ' The cached table is registered under this request's TokenID as well as the
                    ' menu id. Later calls that look tables up by token and menu, such as the
                    ' transmit path, work with the same object.
                    TableManager.InsertNewTable(Request.TokenID, MenuID, menuTable)
                    Return True
                End If
            Catch exp As ThreadAbortException
                ' A thread abort is recorded with a GUI error code in m_dtErrorsForGUI. Other
                ' exceptions are only written to the error file. Both fall through to return
                ' False.
                WriteErrorToFile("clsControllerManager", "TryReturnMenuTableFromCache", m_intControllerNumber, 0, exp.ToString, , , , m_dtErrorsForGUI, RNBL_ERRORS_CODES.GetData_TableFromCacheFailed)
            Catch exp As Exception
                WriteErrorToFile("clsControllerManager", "TryReturnMenuTableFromCache", m_intControllerNumber, 0, $"Couldn't get menu {m_intMenuInProcess} from the cache: {exp.ToString}")
            End Try
        End If
        Return False
    End Function

    ''' <summary>
    ''' This method checks if the controller's system signature did not changed since last access.
    ''' If the system signature is changed we need to reload the system signature and return True since there is no need to load the table from the cache, 
    ''' since the menu itself will be updated since the system signature was changed.
    ''' </summary>
    ''' <returns>True if the system signature changed and the menu needs to be updated, otherwise False</returns>
    Private Function CheckIsSystemSignatureChanged() As Boolean
        CheckIsSystemSignatureChanged = False 'If the system signature is changed we need to reload the system signature and return True since there is no need to load the table from the cache, since the menu itself will be updated 
        ' Controllers without SupportSignatureBL never report a change, so for them cached menus
        ' are always treated as valid here.
        If Controller.SupportSignatureBL Then
            Controller.ReadControllerSignatureInSettingMode()
            If Controller.ControllerSystemSignatureChanged Then
                Return True
            End If

        End If
    End Function

    ''' <summary>
    ''' Builds an internal realtime request for menu 0 (the main screen) of this controller's own
    ''' house number, using a fresh GUID as token and fixed European/English settings. It then hands
    ''' the request to HandleRequestForMainScreen.
    ''' </summary>
    Public Overridable Sub ProcessRequestMainScreen(token As CancellationToken)
        Try
            Dim Request As New RNBLRequest(Guid.NewGuid.ToString(), "MainScreen", eRequestKind.Table, ePriority.Realtime, ePersonality.European, Lang.English)
            Dim Properties As New RequestProperties
            Properties.RequestedMenuID = 0
            Properties.HouseNumber = m_intControllerNumber
            Request.Properties.Add(Properties)
            HandleRequestForMainScreen(Request, False)
        Catch exp As OperationCanceledException
            WriteErrorToFile("clsControllerManager", "ProcessRequestMainScreen", Controller.ControlNumber, 0, $"MainScreen process was canceled: {exp.ToString}")
        Catch exp As Exception
            WriteErrorToFile("clsControllerManager", "ProcessRequestMainScreen", Controller.ControlNumber, 0, exp.Message)
        End Try

        ' Reached after success, cancellation or any other exception, so the main-screen watchdog
        ' is stopped in every case that enters the Try.
        StopMainScreenWatchDog()
    End Sub

    ''' <summary>
    ''' Same shape as ProcessRequestMainScreen but asks for menu 1 through
    ''' HandleRequestForFastMainScreen. Cancellation is logged as normal information rather than as
    ''' an error.
    ''' </summary>
    Public Sub ProcessRequesFastMainScreen(token As CancellationToken)

        ' Controllers without fast main-screen support return here, before the watchdog stop at
        ' the end of the method is reached.
        If Not IsControllerSupportFastMainScreen() Then Exit Sub


        Try
            Dim Request As New RNBLRequest(Guid.NewGuid.ToString(), "MainScreen", eRequestKind.Table, ePriority.Realtime, ePersonality.European, Lang.English)
            Dim Properties As New RequestProperties
            Properties.RequestedMenuID = 1
            Properties.HouseNumber = m_intControllerNumber
            Request.Properties.Add(Properties)
            HandleRequestForFastMainScreen(Request, False)
        Catch exp As OperationCanceledException
            WriteLoggerFile("clsControllerManager", "ProcessRequesFastMainScreen", 0, 0, $"FastMainScreen proccess was cancelled.")
        Catch exp As Exception
            WriteErrorToFile("clsControllerManager", "ProcessRequesFastMainScreen", 0, 0, exp.Message)
        End Try

        StopMainScreenWatchDog()

    End Sub

#Region "Read Data From Cotnroller"

    ''' <summary>
    ''' Appends a property tagged with the reserved BACKGROUND_READ_PROPERTY_ID that carries the
    ''' background flag in Value. Because it is appended, Properties(0), which other methods read
    ''' for the house number and data, is left in place.
    ''' </summary>
    Private Sub AddReadPropToRequest(Request As RNBLRequest, IsBackground As Boolean)
        Dim Properties As New RequestProperties
        Properties.RequestedMenuID = BACKGROUND_READ_PROPERTY_ID
        Properties.Value = IsBackground
        Request.Properties.Add(Properties)
    End Sub

#End Region

#Region "Write table to Cotnroller"

    ''' <summary>
    ''' The layout is reloaded before ExportMenu is called, so MenuUpdated listeners receive the
    ''' menu built from the fresh layout, tagged with this controller number and RoomNumber.
    ''' </summary>
    Private Sub ReloadFocusedControllerMenu()
        Controller.LoadControllerLayout()

        RaiseEvent MenuUpdated(m_intControllerNumber, RoomNumber, Controller.ExportMenu)
    End Sub
    ''' <summary>
    ''' Fallback for menu ids that are set-point items. Only the AffectedMenus of the first
    ''' set-point value (Values(0)) are collected. Those menus are removed from the cache outright,
    ''' whereas the regular path only blanks their signatures.
    ''' </summary>
    Private Sub ClearTableAffectedSetPointMenusFromCache(MenuID As Integer)
        Dim SetPointMainMenuItem = Controller.Menu.FindSetPointItem(MenuID)

        Dim AffectedMenusList As New List(Of Integer)
        If SetPointMainMenuItem IsNot Nothing Then
            For j As Integer = 0 To SetPointMainMenuItem.m_objSetPointPage.Values(0).AffectedMenus.Length - 1
                AffectedMenusList.Add(SetPointMainMenuItem.m_objSetPointPage.Values(0).AffectedMenus(j))
            Next
        End If
        ' An empty list skips the cache call. This happens when no set-point item matches or the
        ' first value lists no affected menus.
        If AffectedMenusList.Count > 0 Then
            TableManager.RemoveIrreleventCachedMenu(AffectedMenusList)
        End If
    End Sub

    ''' <summary>
    ''' Invalidates the cached tables of every menu that the given menu affects, by setting their
    ''' Signature to Nothing while leaving them in CachedTables. Menu ids not found as regular items
    ''' go to the set-point variant instead.
    ''' </summary>
    Private Sub ClearTableAffectedMenusFromCache(MenuID As Integer)
        Try
            Dim cct As cTable
            Dim MainMenu As cMenu = Controller.Menu.FindItem(MenuID)

            If MainMenu Is Nothing Then
                ClearTableAffectedSetPointMenusFromCache(MenuID)
                Exit Sub
            End If

            For j As Integer = 0 To MainMenu.AffectedMenus.Length - 1
                Dim AffectedMenuID As Integer
                ' Each entry is converted on its own so one bad id does not stop the rest. For
                ' example, AffectedMenus {"12", "x", "30"} blanks the signatures of 12 and 30 and
                ' logs a conversion error for "x".
                Try
                    AffectedMenuID = Convert.ToInt32(MainMenu.AffectedMenus(j))
                    cct = Nothing
                    ' Affected menus that are not currently cached leave cct as Nothing and are
                    ' skipped.
                    Controller.CacheTableManager.CachedTables.TryGetValue(AffectedMenuID, cct)
                    If cct IsNot Nothing Then
                        cct.Signature = Nothing
                    End If
                Catch ex As Exception
                    WriteErrorToFile("clsControllerManager", "ClearTableAffectedMenusFromCache", m_intControllerNumber, MenuID, $"Problem with converting menu id {MainMenu.AffectedMenus(j)} from string to integer: {ex.Message}.")
                End Try
            Next
        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "ClearTableAffectedMenusFromCache", m_intControllerNumber, MenuID, "Couldn't clear the table affected menus from cache: " + ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Runs the transmit state machine for the menu in m_intMenuInProcess. The loop runs until
    ''' EXIT_TRANSMIT_SEQUENCE, so the caller must set a starting state other than EXIT first;
    ''' otherwise nothing is sent and no result is reported. A nonzero HouseNumber overrides
    ''' Properties(0).HouseNumber. IsSendToAll switches reporting from NotifyRequestApplicant to
    ''' m_listSendToAllResult.
    ''' </summary>
    Private Sub TransmitTableToControllerMainThread(Request As RNBLRequest, Optional HouseNumber As Integer = 0, Optional IsSendToAll As Boolean = False)
        Dim err As Boolean = False
        Dim strError As String = ""
        Dim m_IntResult As Integer = 0

        ' The lock serializes transmits on this manager because the state, the success flag and
        ' the send-to-all result list are shared fields.
        SyncLock m_objSyncLockObject
            m_boolIsSavedSuccessful = False

            ' The table for this token and menu must already be registered, because cct.TableCmd
            ' is read on the next line.
            Dim cct = Me(Request.TokenID, m_intMenuInProcess, False)

            WriteLoggerFile("clsControllerManager", "TransmitTableToControllerMainThread", m_intControllerNumber, cct.TableCmd, "START the process of TRANSMIT data to controller. Menu #:" & m_intMenuInProcess.ToString, , , True)

            ' Menu 0 is the dashboard and cannot be transmitted. The request gets code -22, and
            ' since the success flag was just cleared, the IIf always yields API_ERROR.
            If m_intMenuInProcess = 0 Then
                WriteErrorToFile("clsControllerManager", "TransmitTableToControllerMainThread", m_intControllerNumber, cct.TableCmd, "DISASTER - This is a DashBoard", , True)
                m_IntResult = -22
                m_enumTransmingTableProcessState = TransmitingTableProcessStates.EXIT_TRANSMIT_SEQUENCE
                Request.Properties.Item(0).Value = m_IntResult
                NotifyRequestApplicant(Request, IIf(m_boolIsSavedSuccessful, eRNBLResult.API_SUCCESS, eRNBLResult.API_ERROR))
                Exit Sub
            Else
                Try
                    ' Normal path: GET_NEXT, then CONVERT_DATA_TABLE_TO_STRUCTURE, then
                    ' CONVERT_STRUCTURE_TO_BUFFER, then START_TRANSMIT_TABLE, then
                    ' CHECK_SIGNATURE, then optionally RELOAD_DATA_AFTER_TABLE_UPDATE, then
                    ' UI_INFO_WAS_UPDATED, then EXIT. Any step failure goes to the error point and
                    ' then to EXIT.
                    While Not m_enumTransmingTableProcessState = TransmitingTableProcessStates.EXIT_TRANSMIT_SEQUENCE

                        Select Case m_enumTransmingTableProcessState

                            Case TransmitingTableProcessStates.TRANSMIT_DATA_GET_NEXT_TABLE_TO_TRANSMIT

                                GetNextTableForTransmit()

                            Case TransmitingTableProcessStates.TRANSMIT_DATA_CONVERT_DATA_TABLE_TO_STRUCTURE

                                WriteLoggerFile("clsControllerManager", "TRANSMIT_DATA_CONVERT_DATA_TABLE_TO_STRUCTURE", m_intControllerNumber, 0, , , config_set.DebugSet.LogStandardTableRead, True)
                                ' The Controller transmit methods return True on failure, so a
                                ' True err sends the machine to the error point with a message
                                ' naming the step.
                                err = Controller.TransmitProcessConvertDataTableToStructure(m_dtTableToTransmit, cct)
                                If err Then
                                    m_enumTransmingTableProcessState = TransmitingTableProcessStates.TRANSMIT_DATA_GET_EXIT_IN_ERROR_POINT
                                    strError = "Failed to TRANSMIT_DATA_CONVERT_DATA_TABLE_TO_STRUCTURE"
                                Else
                                    m_enumTransmingTableProcessState = TransmitingTableProcessStates.TRANSMIT_DATA_CONVERT_STRUCTURE_TO_BUFFER
                                    WriteLoggerFile("clsControllerManager", "TRANSMIT_DATA_CONVERT_DATA_TABLE_TO_STRUCTURE", m_intControllerNumber, cct.TableCmd, "TRANSMIT_DATA_CONVERT_DATA_TABLE_TO_STRUCTURE OK", , config_set.DebugSet.LogStandardTableRead)
                                End If

                            Case TransmitingTableProcessStates.TRANSMIT_DATA_CONVERT_STRUCTURE_TO_BUFFER

                                WriteLoggerFile("clsControllerManager", "TRANSMIT_DATA_CONVERT_STRUCTURE_TO_BUFFER", m_intControllerNumber, , , , config_set.DebugSet.LogStandardTableRead, True)
                                err = Controller.TransmitProcessConvertStructureToBuffer(cct)
                                If err Then
                                    m_enumTransmingTableProcessState = TransmitingTableProcessStates.TRANSMIT_DATA_GET_EXIT_IN_ERROR_POINT
                                    strError = "Failed to TRANSMIT_DATA_CONVERT_STRUCTURE_TO_BUFFER"
                                Else
                                    m_enumTransmingTableProcessState = TransmitingTableProcessStates.TRANSMIT_DATA_START_TRANSMIT_TABLE
                                    WriteLoggerFile("clsControllerManager", "TRANSMIT_DATA_CONVERT_STRUCTURE_TO_BUFFER", m_intControllerNumber, cct.TableCmd, "TRANSMIT_DATA_CONVERT_STRUCTURE_TO_BUFFER OK", , config_set.DebugSet.LogStandardTableRead)
                                End If

                            Case TransmitingTableProcessStates.TRANSMIT_DATA_START_TRANSMIT_TABLE

                                WriteLoggerFile("clsControllerManager", "TRANSMIT_DATA_START_TRANSMIT_TABLE", m_intControllerNumber, , , , config_set.DebugSet.LogStandardTableRead, True)
                                ' In send-to-all each house number is passed in explicitly, while
                                ' a single transmit uses the house from the request's first
                                ' property.
                                If Not HouseNumber = 0 Then
                                    err = Controller.TransmitProcessDoTransmit(cct, HouseNumber)
                                Else
                                    err = Controller.TransmitProcessDoTransmit(cct, Request.Properties(0).HouseNumber)
                                End If
                                If err Then
                                    m_enumTransmingTableProcessState = TransmitingTableProcessStates.TRANSMIT_DATA_GET_EXIT_IN_ERROR_POINT
                                    strError = "Failed to TRANSMIT_DATA_START_TRANSMIT_TABLE"
                                Else

                                    ' The applicant is told the send succeeded as soon as the
                                    ' controller accepts the data, before the cache refresh and
                                    ' signature check that follow.
                                    If Not IsSendToAll Then
                                        NotifyRequestApplicant(Request, eRNBLResult.TRANSMIT_DATA_SEND_SUCCESS)
                                    Else
                                        m_listSendToAllResult.Add(eRNBLResult.API_SUCCESS, "Transmit Data Success")
                                    End If
                                    Try
                                        If Not IsSendToAll Then
                                            ' Cache refresh runs only for single transmits. In
                                            ' send-to-all the loop does it per house through
                                            ' OnClearTableFromCache after each transmit.
                                            If CheckIsCacheAvailable() Then
                                                ClearTableAffectedMenusFromCache(m_intMenuInProcess)
                                                If Controller.MenuManager.IsTableMenuCacheAvailable(m_intMenuInProcess) Then
                                                    TableManager.RemoveCachedMenu(m_intMenuInProcess)
                                                    If m_objTablesSignatures IsNot Nothing Then
                                                        ' The signature list is offset by one from TableCmd.
                                                        ' For example, TableCmd 5 reads Data(6), which needs
                                                        ' Data.Count of at least 7; otherwise the signature
                                                        ' is left unchanged.
                                                        If m_objTablesSignatures.Data.Count > cct.TableCmd + 1 Then
                                                            cct.Signature = m_objTablesSignatures.Data(cct.TableCmd + 1)
                                                        End If
                                                    End If
                                                    cct.DataForGUI.Tables("Data")?.Clear()
                                                    ' Properties(0).Value must still hold the DataSet
                                                    ' the GUI sent. The helper columns RowNum and
                                                    ' GroupName are removed from that DataSet itself
                                                    ' before its Data table is merged into the cached
                                                    ' GUI data, so the caller's DataSet loses them too.
                                                    Dim ds = DirectCast(Request.Properties(0).Value, DataSet)
                                                    If ds.Tables("Data").Columns.Contains("RowNum") Then
                                                        ds.Tables("Data")?.Columns.Remove("RowNum")
                                                    End If
                                                    If ds.Tables("Data").Columns.Contains("GroupName") Then
                                                        ds.Tables("Data")?.Columns.Remove("GroupName")
                                                    End If

                                                    cct.DataForGUI.Tables("Data")?.Merge(ds.Tables("Data"))
                                                    ' The refreshed table is stored back as the cached
                                                    ' copy of this menu, so the next cached read returns
                                                    ' the values just written.
                                                    TableManager.SetCacheMenuTableObject(m_intMenuInProcess, cct)
                                                End If
                                            End If
                                        End If
                                        m_enumTransmingTableProcessState = TransmitingTableProcessStates.CHECK_SIGNATURE
                                        WriteLoggerFile("clsControllerManager", "TRANSMIT_DATA_START_TRANSMIT_TABLE", m_intControllerNumber, cct.TableCmd, "TRANSMIT_DATA_START_TRANSMIT_TABLE OK", , config_set.DebugSet.LogStandardTableRead)
                                    Catch exp As Exception
                                        WriteErrorToFile("clsControllerManager", "TransmitTableToControllerMainThread", m_intControllerNumber, 0, exp.ToString, , , , m_dtErrorsForGUI, RNBL_ERRORS_CODES.GetData_TableFromCacheFailed)
                                        m_enumTransmingTableProcessState = TransmitingTableProcessStates.CHECK_SIGNATURE
                                    End Try

                                End If

                            Case TransmitingTableProcessStates.CHECK_SIGNATURE

                                ' The default next state is UI_INFO_WAS_UPDATED. Only a changed
                                ' controller signature, with no cache available, routes to a full
                                ' reload. In send-to-all this step does nothing; the loop calls
                                ' OnCheckSignatureAfterSendToAll per house instead.
                                m_enumTransmingTableProcessState = TransmitingTableProcessStates.UI_INFO_WAS_UPDATED
                                If Not IsSendToAll Then
                                    If CheckIsCacheAvailable() Then
                                        'Dont reload data from controller
                                        GetControllerStatus(Request)
                                    Else
                                        If Controller.SupportSignatureBL Then
                                            Controller.ReadControllerSignatureInSettingMode()
                                            If Controller.ControllerSignatureChanged Then
                                                m_enumTransmingTableProcessState = TransmitingTableProcessStates.RELOAD_DATA_AFTER_TABLE_UPDATE
                                            End If
                                        End If
                                    End If
                                End If

                            ' Reloads controller data and then the menu layout, raising
                            ' MenuUpdated. In send-to-all mode both are skipped, but the state
                            ' still advances.
                            Case TransmitingTableProcessStates.RELOAD_DATA_AFTER_TABLE_UPDATE

                                If Not IsSendToAll Then
                                    ReloadControllerDataAfterTransmitTable()
                                    ReloadFocusedControllerMenu()
                                    m_enumTransmingTableProcessState = TransmitingTableProcessStates.UI_INFO_WAS_UPDATED
                                End If
                                m_enumTransmingTableProcessState = TransmitingTableProcessStates.UI_INFO_WAS_UPDATED
                            Case TransmitingTableProcessStates.UI_INFO_WAS_UPDATED

                                ' This is the only place the success flag becomes True, so it is
                                ' True only after every step has passed.
                                m_boolIsSavedSuccessful = True
                                m_enumTransmingTableProcessState = TransmitingTableProcessStates.EXIT_TRANSMIT_SEQUENCE

                            Case TransmitingTableProcessStates.TRANSMIT_DATA_GET_EXIT_IN_ERROR_POINT

                                ' The menu's cached copy is dropped on failure, so the cache holds
                                ' no table for a menu whose transmit did not complete.
                                TableManager.RemoveCachedMenu(m_intMenuInProcess)
                                m_boolIsSavedSuccessful = False
                                WriteErrorToFile("clsControllerManager", "TransmitTableToControllerMainThread", m_intControllerNumber, 0, strError, , , , m_dtErrorsForGUI, RNBL_ERRORS_CODES.TransmitTableFailed)

                                m_enumTransmingTableProcessState = TransmitingTableProcessStates.EXIT_TRANSMIT_SEQUENCE
                                ' Code -23 marks a failed step. It replaces the DataSet in
                                ' Properties(0), which is how the send-to-all loop detects the
                                ' failure.
                                m_IntResult = -23
                                Request.Properties.Item(0).Value = m_IntResult
                                If Not IsSendToAll Then
                                    NotifyRequestApplicant(Request, eRNBLResult.TRANSMIT_DATA_SEND_FAIL)
                                Else
                                    m_listSendToAllResult.Add(eRNBLResult.API_ERROR, strError)
                                End If

                        End Select

                    End While
                Catch ex As Exception
                    ' An unexpected exception yields code -22 and notifies the applicant even in
                    ' send-to-all mode, adding nothing to m_listSendToAllResult. The Keys(0) read
                    ' in the send-to-all loop then fails, and its handler reports API_ERROR for
                    ' that house.
                    m_IntResult = -22

                    WriteErrorToFile("clsControllerManager", "TransmitTableToControllerMainThread", m_intControllerNumber, 0, ex.ToString, , , , m_dtErrorsForGUI, RNBL_ERRORS_CODES.TransmitTableFailed)
                    Request.Properties.Item(0).Value = m_IntResult
                    NotifyRequestApplicant(Request, eRNBLResult.TRANSMIT_DATA_SEND_FAIL)
                End Try
            End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Fills propHelperList with every target house number. Houses are removed as they start, so
    ''' the list holds the houses not yet processed, which the cancel branch reports.
    ''' </summary>
    Private Sub CopySendToAllHousesToHelperList(Request As RNBLRequest)
        For i As Integer = 0 To Request.Properties.Count - 1
            propHelperList.Add(Request.Properties(i).HouseNumber)
        Next
    End Sub
    ''' <summary>
    ''' Transmits the same table to each house in Request.Properties, one at a time, reporting each
    ''' result through OnSendToAllStatus. A call with IsCancel True stops a run in progress and
    ''' reports every unstarted house as cancelled.
    ''' </summary>
    Friend Sub SendToAllTransmitTableToControllerMainThread(Request As RNBLRequest, Optional IsCancel As Boolean = False)
        Dim HouseNum As Integer
        Try
            ' A one-entry dictionary so the cancel report can pass its key and text the same way
            ' as the per-house results.
            Dim SendToAllCancelResult As New Dictionary(Of eRNBLResult, String)
            SendToAllCancelResult.Add(eRNBLResult.API_CANCEL, "SendToAll Canceled")
            If Not IsCancel Then
                propHelperList.Clear()
                CopySendToAllHousesToHelperList(Request)
                numberOfHouses = Request.Properties.Count
                ' The DataSet is saved before the loop because a failing transmit overwrites
                ' Properties(0).Value with a number. If the value is not a DataSet, TryCast gives
                ' Nothing and nothing is restored.
                Dim SavedDataSet = TryCast(Request.Properties(0).Value, DataSet)
                With Me
                    ' The shared field propToSendToAll is the loop counter, so the current house
                    ' index is visible outside this method, and the cancel branch can end the loop
                    ' by changing it.
                    For .propToSendToAll = 0 To Request.Properties.Count - 1
                        Try
                            HouseNum = Request.Properties(.propToSendToAll).HouseNumber
                            m_listSendToAllResult.Clear()
                            ' Each house starts the state machine from the beginning with an empty
                            ' result list, so Keys(0) below is that house's own outcome.
                            m_enumTransmingTableProcessState = TransmitingTableProcessStates.TRANSMIT_DATA_GET_NEXT_TABLE_TO_TRANSMIT
                            ' The house is removed before its transmit, so a cancel arriving
                            ' during it does not report it as cancelled.
                            propHelperList.Remove(HouseNum)
                            If SavedDataSet IsNot Nothing Then Request.Properties(0).Value = SavedDataSet
                            TransmitTableToControllerMainThread(Request, HouseNum, True)
                            OnSendToAllStatus(HouseNum, m_listSendToAllResult.Keys(0), m_listSendToAllResult.Values(0))
                            ' A numeric value means a failure code (-22 or -23) replaced the
                            ' saved DataSet, so the cache refresh and signature check are
                            ' skipped. Properties(0) is shared by every house, so the saved
                            ' DataSet is put back there before each house's transmit.
                            If IsNumeric(Request.Properties(0).Value) Then Continue For
                            ' After a successful transmit this house's cache is refreshed from the
                            ' restored DataSet, and then its signature is checked.
                            OnClearTableFromCache(HouseNum, Request.TokenID, m_intMenuInProcess, DirectCast(Request.Properties(0).Value, DataSet))
                            OnCheckSignatureAfterSendToAll(HouseNum, Request)
                        Catch ex As Exception
                            OnSendToAllStatus(HouseNum, eRNBLResult.API_ERROR, "Failed to TRANSMIT_DATA_START_TRANSMIT_TABLE")
                            WriteErrorToFile("clsControllerManager", "SendToAllTransmitTableToControllerMainThread", 0, 0, ex.ToString)
                        End Try
                    Next
                End With
            Else
                ' Setting the counter to the house count pushes the running loop's next increment
                ' past its last index. No further house starts, though the current transmit
                ' finishes.
                Me.propToSendToAll = numberOfHouses
                For i As Integer = 0 To propHelperList.Count - 1
                    OnSendToAllStatus(propHelperList(i), SendToAllCancelResult.Keys(0), SendToAllCancelResult.Values(0))
                Next
            End If
        Catch ex As Exception
            WriteErrorToFile("clsControllerManager", "SendToAllTransmitTableToControllerMainThread", 0, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Only advances the state to the conversion step. The table to send is taken from
    ''' m_dtTableToTransmit, which this method does not set.
    ''' </summary>
    Private Sub GetNextTableForTransmit()
        m_enumTransmingTableProcessState = TransmitingTableProcessStates.TRANSMIT_DATA_CONVERT_DATA_TABLE_TO_STRUCTURE
    End Sub

    ''' <summary>
    ''' Per-house form of the cache refresh done inside a single transmit. Unlike that path, it
    ''' skips the refresh when no table is registered for the token and menu, and it takes the
    ''' DataSet as a parameter instead of reading Properties(0).
    ''' </summary>
    Friend Sub ClearTableAffectedMenusFromCache(HouseNumber As Integer, TokenID As String, MenuID As Integer, SavedDataSet As DataSet)
        Dim cct = Me(TokenID, MenuID, False)
        If CheckIsCacheAvailable() Then
            ClearTableAffectedMenusFromCache(MenuID)
            If Controller.MenuManager.IsTableMenuCacheAvailable(MenuID) Then
                If cct IsNot Nothing Then
                    TableManager.RemoveCachedMenu(MenuID)
                    If m_objTablesSignatures IsNot Nothing Then
                        If m_objTablesSignatures.Data.Count > cct.TableCmd + 1 Then
                            cct.Signature = m_objTablesSignatures.Data(cct.TableCmd + 1)
                        End If
                    End If
                    cct.DataForGUI.Tables("Data")?.Clear()
                    Dim ds = SavedDataSet
                    ' The passed DataSet is changed in place; the RowNum and GroupName columns are
                    ' removed from it before it is merged into the cached GUI data.
                    If ds.Tables("Data").Columns.Contains("RowNum") Then
                        ds.Tables("Data")?.Columns.Remove("RowNum")
                    End If
                    If ds.Tables("Data").Columns.Contains("GroupName") Then
                        ds.Tables("Data")?.Columns.Remove("GroupName")
                    End If
                    cct.DataForGUI.Tables("Data")?.Merge(ds.Tables("Data"))
                    TableManager.SetCacheMenuTableObject(MenuID, cct)
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Standalone form of the CHECK_SIGNATURE and RELOAD steps. With a cache it only fetches
    ''' controller status. Without one it reloads data and the menu layout directly when the
    ''' controller's signature changed, and does nothing for controllers without SupportSignatureBL.
    ''' </summary>
    Friend Sub CheckSignature(Request As RNBLRequest)
        If CheckIsCacheAvailable() Then
            'Dont reload data from controller
            GetControllerStatus(Request)
        Else
            If Controller.SupportSignatureBL Then
                Controller.ReadControllerSignatureInSettingMode()
                If Controller.ControllerSignatureChanged Then
                    ReloadControllerDataAfterTransmitTable()
                    ReloadFocusedControllerMenu()
                End If
            End If
        End If
    End Sub

#End Region


End Class
