' Routes client actions to the wrapped Controller and reports the results back. Dashboard loads
' and siren or unlock requests are queued through RunTask. Validation and min/max lookups pass
' Controller the table object from the default indexer Me(TokenID, MenuID, flag). Login and lock
' outcomes go out through OnSystemLockedOK and OnSystemUnLockedOK, and m_dicTokenUsers maps tokens
' to users: UnlockController fills it and LockController empties it. ReadTableMainThread holds
' m_objSyncLockObject while a state machine in m_enumReadingTableProcessState serves a menu from
' cache or reads, converts, caches and reports it, checking for cancellation between steps.
Imports System.Threading
Imports ValbeTix.clsRNBLEngine
Imports DalnoMex
Imports ValbeTix.modGlobals
Imports SolnoLio

Partial Public Class clsControllerManager
    Implements IDisposable

#Region "Event Which Controller Wrap Owns"


#End Region

    ''' <summary>
    ''' The previous request is disposed and replaced, so m_objWEBDashboardRequest holds one
    ''' dashboard request at a time. RunTask is given Nothing, so the row, fields, callback and
    ''' units reach GetControllerWebDashboard only through that stored request.
    ''' </summary>
    Friend Overridable Sub LoadDashboard(HouseDashboardRow As DataRow, DashboardFields As List(Of String), WebDashboardCallback As clsControllerManager.DashboardLoadCallback, DashboardUnits As UnitsHolder)
        ' Disposal has to come before the assignment, because disposing afterwards would release
        ' the new request instead of the old one.
        Utilities.DisposeObject(m_objWEBDashboardRequest)
        m_objWEBDashboardRequest = New WEBDashboardRequest(HouseDashboardRow, DashboardFields, WebDashboardCallback, DashboardUnits)
        Utilities.WriteLoggerFile("clsControllerManager", "LoadDashboard", m_intControllerNumber, 0, "[WEB] Controller received request to start loading information for WEB Dashboard.", 0, config_set.DebugSet.LogRequestsHandling, False, "", False, False, "", False)
        Me.RunTask(AddressOf GetControllerWebDashboard, Nothing)
    End Sub

    ''' <summary>
    ''' Passes Controller the table object for TokenID and MenuID, read with the background flag
    ''' False. The result goes back to the caller even when it carries an error message. If the call
    ''' throws, the error is logged and Nothing is returned, so callers must allow for a Nothing
    ''' result.
    ''' </summary>
    Friend Overridable Function CheckValidation(TokenID As String, RoomNumber As Integer, MenuID As Integer, Value As Object, RowNumber As Short, ColumnNumber As Short, TableData As DataTable) As clsCheckValidationResult


        Try
            ' Assigning to the function name sets the return value. If Controller returns Nothing,
            ' reading ErrorMsg below throws, and the Catch turns that into a Nothing return.
            CheckValidation = Controller.CheckValidation(MenuID, Value, RowNumber, ColumnNumber, TableData, Me(TokenID, MenuID, False), 1)
            If Not String.IsNullOrEmpty(CheckValidation.ErrorMsg) Then
                ' A validation message also goes to the applicant as a Failed notification, with
                ' Nothing in place of a request.
                Me.NotifyRequestApplicant(Nothing, eRNBLResult.Failed, Nothing, CheckValidation.ErrorMsg, Nothing, Nothing, Nothing, 0)
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "CheckValidation", m_intControllerNumber, 0, String.Format("Failed to check validation for menu ID {0} with error: {1}", MenuID, ex.Message), 0, False, "", Nothing, Nothing, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' The table object is the first argument here but not in CheckValidation, so keep the order
    ''' straight when editing. Failures are logged with controller number 0 and the method returns
    ''' Nothing.
    ''' </summary>
    Friend Overridable Function GetMinMaxValue(TokenID As String, RoomNumber As Integer, MenuID As Integer, RowNumber As Short, ColumnNumber As Short, TableData As DataTable, UserUnitSettings As Object) As clsNumricMinMaxValueObject

        Try
            Return Controller.GetMinMaxValue(Me(TokenID, MenuID, False), MenuID, RowNumber, ColumnNumber, TableData, UserUnitSettings)
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "GetMinMaxValue", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try
        ' Reached only when the Controller call threw.
        Return Nothing

    End Function

    ''' <summary>
    ''' The lock is keyed by token and menu ID in the tables manager, and its Boolean answer is
    ''' returned unchanged.
    ''' </summary>
    Friend Overridable Function LockTable(TokenID As String, RoomNumber As Integer, MenuID As Integer) As Boolean
        Return m_objTablesManager.LockTable(TokenID, MenuID)
    End Function

    Friend Overridable Sub UnlockTable(TokenID As String, RoomNumber As Integer, MenuID As Integer)
        m_objTablesManager.UnlockTable(TokenID, MenuID)
    End Sub
    ''' <summary>
    ''' The flag is set before ReadSwitchChange runs, so that it is already in place during the
    ''' read.
    ''' </summary>
    Friend Sub CheckIfSwitchesChanged()
        m_boolIsSwitchesChangeEventCanBeRaised = True
        ReadSwitchChange(False)
    End Sub

    ''' <summary>
    ''' The read with True comes first. The confirmation to Controller then runs under SwitchLock,
    ''' so it does not overlap other code holding that lock.
    ''' </summary>
    Friend Overridable Sub SetConfirmSwitches()
        ReadSwitchChange(True)
        SyncLock SwitchLock
            Controller.SetConfirmSwitchesChange()
        End SyncLock
    End Sub

    Friend Overridable Sub BoomButtonClick()
        Controller.BoomButtonClick()
    End Sub


    Friend Overridable Sub ConfirmTempReminder()
        Controller.ConfirmTempReminder()
    End Sub

    Friend Overridable Sub ConfirmWarning()
        Controller.ConfirmWarning()
    End Sub

#Region "Online Gateway related"


    ''' <summary>
    ''' The locked event and the notification happen only when CheckPassword(True) returns True.
    ''' Otherwise no listener is told anything.
    ''' </summary>
    Friend Overridable Sub CheckIsControllerLocked()
        If Controller.CheckPassword(True) Then
            Controller.IsControllerLockedEvent = True
            OnSystemLockedOK(m_intControllerNumber, RoomNumber, True)
        End If
    End Sub

    ''' <summary>
    ''' ControllerLocked is cleared only on a successful login, but OnSystemUnLockedOK is raised
    ''' either way, carrying the outcome, so listeners also see failed attempts.
    ''' </summary>
    Friend Overridable Sub LogIn(userName As String, password As String)
        Dim boolSystemUnlocked As Boolean = Controller.LogIn(userName, password)
        If boolSystemUnlocked Then
            Controller.ControllerLocked = False
        End If
        Me.OnSystemUnLockedOK(m_intControllerNumber, RoomNumber, boolSystemUnlocked)
    End Sub


    ''' <summary>
    ''' Whatever Controller.SystemLocked returns, True or False, is passed straight to
    ''' OnSystemLockedOK.
    ''' </summary>
    Friend Overridable Sub SystemLocked()
        Dim boolIsControllerLocked = Controller.SystemLocked()
        Me.OnSystemLockedOK(m_intControllerNumber, RoomNumber, boolIsControllerLocked)
    End Sub


    Friend Overridable Sub LockController(TokenID As String, RoomNumber As Integer, ClientLanguage As Lang)
        ' Every token mapping is removed, not only TokenID's. CheckIsTokenCorrespondToUser then
        ' answers False for all tokens until UnlockController maps them again.
        m_dicTokenUsers.Clear()
    End Sub

    ''' <summary>
    ''' Returns a Boolean boxed as Object. With an empty user list it returns True and maps no
    ''' token. Otherwise it returns True only when some listed user Equals User, and maps TokenID to
    ''' User. Example: with users A and B and User equal to B, the token maps to B and the result is
    ''' True. With User equal to C, the result is False and the dictionary is unchanged.
    ''' </summary>
    Friend Overridable Function UnlockController(TokenID As String, RoomNumber As Integer, ClientLanguage As Lang, User As clsUser) As Object
        Dim boolFound As Boolean = False
        SyncLock m_lstUsers
            If m_lstUsers.Count = 0 Then
                boolFound = True
                ' Returning from inside the SyncLock still releases the lock on m_lstUsers.
                Return boolFound
            End If
            For Each objUser As clsUser In m_lstUsers
                If objUser.Equals(User) Then
                    ' A TokenID that is already mapped is mapped to User again.
                    m_dicTokenUsers(TokenID) = User
                    boolFound = True
                    Exit For
                End If
            Next
        End SyncLock
        Return boolFound
    End Function


    Private Function CheckIsTokenCorrespondToUser(TokenID As String) As Boolean
        ' True only for tokens mapped by UnlockController since the last LockController call.
        Return m_dicTokenUsers.ContainsKey(TokenID)
    End Function

    Private Sub HandleStopSirenRequest(ByVal Request As RNBLRequest)
        Try

            ' The Try covers only the RunTask call that queues StopSiren with this request.
            RunTask(AddressOf StopSiren, Request)
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "HandleStopSirenRequest", m_intControllerNumber, 0, "Error trying to stop the controller's siren: " & ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try

    End Sub


    Private Sub HandleSystemUnlockRequest(ByVal Request As RNBLRequest)
        Try

            ' The unlock request is handed to LogIn through RunTask together with the request
            ' itself.
            RunTask(AddressOf LogIn, Request)
        Catch ex As Exception
            Utilities.WriteErrorToFile("clsControllerManager", "HandleSystemUnlockRequest", m_intControllerNumber, 0, "Error trying to Unlock Controller: " & ex.Message, 0, False, "", Nothing, Nothing, Nothing)
        End Try

    End Sub

#End Region

#Region "Read Write Table Data From Controller Manager"

    ''' <summary>
    ''' Reads one menu table either for a client, using m_intMenuInProcess, or as a background cache
    ''' fill, using m_backCurrentMenuID. A background fill is marked by a request property whose
    ''' menu ID is BACKGROUND_READ_PROPERTY_ID. The whole read holds m_objSyncLockObject, so reads
    ''' on one instance never overlap. A cancellation exit notifies no applicant, and the ByRef
    ''' Table receives m_backCurrentTableObj after conversion.
    ''' </summary>
    Private Sub ReadTableMainThread(Request As RNBLRequest, Optional ByRef Table As cTable = Nothing, Optional MenuId As Integer = -1)
        Dim objTableObj As cTable = Nothing
        Dim boolIsBackgroundCacheTableRead As Boolean = False
        Dim boolDoneLoadingMenuHouseCacheOnThread As Boolean = False

        ' A cancellation this early leaves before the lock and the Try, so the cache-loading flag
        ' in Finally is left untouched.
        If CancelMainControllerTask() Then Exit Sub

        SyncLock m_objSyncLockObject

            Try
                ' The property Value is converted to Boolean. Any lookup or conversion error is
                ' logged, and the read then proceeds as a client read.
                Dim objBackgroundCacheProperty As RequestProperties = Request.Properties.Where(Function(prop) prop.RequestedMenuID = BACKGROUND_READ_PROPERTY_ID).FirstOrDefault
                If objBackgroundCacheProperty IsNot Nothing Then
                    boolIsBackgroundCacheTableRead = objBackgroundCacheProperty.Value
                End If

            Catch ex As Exception
                Utilities.WriteErrorToFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
            End Try


            'Check if cache is available (= Not in gateway)
            'If not gateway and not background cache load -> continue here
            If Request.Kind <> eRequestKind.TableIgnoreCache AndAlso (Not boolIsBackgroundCacheTableRead And CheckIsCacheAvailable()) Then
                ' IsOnMainScreen is cleared before the cache attempt. A cache hit returns here,
                ' outside the later Try, so the Finally that sets
                ' m_boolDoneGatewayBackgroundCacheLoading does not run.
                Controller.IsOnMainScreen = False
                If TryReturnMenuTableFromCache(Request, m_intMenuInProcess) Then Return
            End If
            ' This runs before m_backCurrentMenuID takes the new MenuId, so the ID removed is the
            ' one left by an earlier call. Example: with pending list {5, 7}, current ID 5 and
            ' MenuId 7, menu 5 is removed, the log shows 1, and the current ID becomes 7.
            If m_listIntBackgroundedCacheMenus.Contains(m_backCurrentMenuID) Then
                Utilities.WriteLoggerFile("clsControllerManager", "ReadTableMainThread", Controller.ControlNumber, 0, String.Format("Done reading menu {0} for cache - remove it from list (item in list after remove: {1})",
                                                                                                                                   m_backCurrentMenuID, m_listIntBackgroundedCacheMenus.Count - 1), 0, True, True, "", False, True, "", False)
                m_listIntBackgroundedCacheMenus.Remove(m_backCurrentMenuID)
            End If
            ' An empty list, including one that was empty from the start, sets the done flag.
            ' Finally uses that flag outside the Client configuration.
            If m_listIntBackgroundedCacheMenus.Count = 0 Then
                boolDoneLoadingMenuHouseCacheOnThread = True
                Utilities.WriteLoggerFile("clsControllerManager", "ReadTableMainThread", Controller.ControlNumber, 0, "D O N E      L O A D I N G      M E N U      H O U S E      C A C H E", 0, True, True, "", False, True, "", False)
            End If

            ' The default -1 keeps the background menu ID as it was.
            If MenuId <> -1 Then
                m_backCurrentMenuID = MenuId
            End If

            Try

                ' The states chain through Select Case until one sets Stop_Reading or a
                ' cancellation check exits. SetReferenceToRequestedControllerMenu decides the
                ' state after Create_New_Object.
                m_enumReadingTableProcessState = ReadWriteTablesStates.Create_New_Object
                Do Until m_enumReadingTableProcessState = ReadWriteTablesStates.Stop_Reading
                    Select Case m_enumReadingTableProcessState


                        Case ReadWriteTablesStates.Create_New_Object
                            If CancelMainControllerTask() Then Exit Sub

                            If boolIsBackgroundCacheTableRead Then
                                ' For a background fill, the controller reference is set first,
                                ' and only then is the table object fetched through the indexer
                                ' for the same menu.
                                m_enumReadingTableProcessState = Controller.SetReferenceToRequestedControllerMenu(Me(Request.TokenID, m_backCurrentMenuID, boolIsBackgroundCacheTableRead), m_backCurrentMenuID)
                                If CancelMainControllerTask() Then Exit Sub
                                objTableObj = Me(Request.TokenID, m_backCurrentMenuID, boolIsBackgroundCacheTableRead)

                            Else
                                'Regular switch menu read request from a client

                                Controller.IsOnMainScreen = False
                                ' A client read resets the GUI data holder before pointing the
                                ' controller at m_intMenuInProcess.
                                InitializeGUIDataObject()
                                Controller.InitDataHolderObject(m_dtDataForGUI)
                                m_enumReadingTableProcessState = Controller.SetReferenceToRequestedControllerMenu(Me(Request.TokenID, m_intMenuInProcess, boolIsBackgroundCacheTableRead), m_intMenuInProcess)
                                If CancelMainControllerTask() Then Exit Sub
                                objTableObj = Me(Request.TokenID, m_intMenuInProcess, boolIsBackgroundCacheTableRead)

                            End If


                        Case ReadWriteTablesStates.Check_If_Object_Is_Table
                            If CancelMainControllerTask() Then Exit Sub
                            ' Read_Table is the default. Tables whose size must come from the
                            ' controller first pass through Get_Table_Command_Size.
                            m_enumReadingTableProcessState = ReadWriteTablesStates.Read_Table
                            If objTableObj.ReadTableSizeFromController Then
                                m_enumReadingTableProcessState = ReadWriteTablesStates.Get_Table_Command_Size
                            End If
                            If CancelMainControllerTask() Then Exit Sub

                        Case ReadWriteTablesStates.Get_Table_Command_Size
                            If CancelMainControllerTask() Then Exit Sub
                            'Get TableSize + Table Type (RT or DT)
                            If Controller.GetCommandSize(objTableObj) Then
                                m_enumReadingTableProcessState = ReadWriteTablesStates.Read_Table
                            Else
                                ' A failed size query with TableSize 0 counts as an unavailable
                                ' menu: reading stops, a client gets MenuNotAvailable with the
                                ' metadata, and a background fill says nothing. A non-zero size
                                ' goes to the failure state instead.
                                If objTableObj.TableSize = 0 Then

                                    m_enumReadingTableProcessState = ReadWriteTablesStates.Stop_Reading
                                    If Not boolIsBackgroundCacheTableRead Then
                                        NotifyRequestApplicant(Request, eRNBLResult.MenuNotAvailable, objTableObj.MetadataTable, Nothing, Nothing, Nothing, Nothing, 0)
                                    End If
                                Else
                                    Utilities.WriteErrorToFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, objTableObj.TableCmd, "Failed To Read Command Size.", 0, False, "", Nothing, Nothing, Nothing)
                                    m_enumReadingTableProcessState = ReadWriteTablesStates.Failure_to_read_table_from_controller
                                End If
                            End If

                        Case ReadWriteTablesStates.Read_Table
                            If CancelMainControllerTask() Then Exit Sub
                            ' IIf evaluates both values and only picks which menu ID to log.
                            Dim objLoggedMenuID As Object = IIf(boolIsBackgroundCacheTableRead, m_backCurrentMenuID, m_intMenuInProcess)
                            Utilities.WriteLoggerFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, 0, String.Format("Start reading table {0} from controller.", objLoggedMenuID), 0, True, True, "", False, True, "", False)

                            Try


                                If objTableObj Is Nothing Then
                                    m_enumReadingTableProcessState = ReadWriteTablesStates.Failure_to_read_table_from_controller
                                End If

                                ' Resetting first means a failure message shown later comes only
                                ' from this read.
                                Controller.ResetLastTableError()


                                If CancelMainControllerTask() Then Exit Sub
                                Dim ReadSuccess As Boolean = Controller.ReadTable(objTableObj)
                                If CancelMainControllerTask() Then Exit Sub

                                If Not ReadSuccess Then
                                    m_enumReadingTableProcessState = ReadWriteTablesStates.Failure_to_read_table_from_controller
                                    Utilities.WriteErrorToFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, objTableObj.TableCmd, "Failed reading table from controller.", 0, False, "", Nothing, Nothing, Nothing)
                                Else
                                    m_enumReadingTableProcessState = ReadWriteTablesStates.Read_Related_Tables
                                    Utilities.WriteLoggerFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, objTableObj.TableCmd, "Done reading table from controller.", 0, False, False, "", False, False, "", False)
                                End If
                            Catch ex As Exception
                                m_enumReadingTableProcessState = ReadWriteTablesStates.Failure_to_read_table_from_controller
                                If objTableObj IsNot Nothing Then
                                    Utilities.WriteErrorToFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, objTableObj.TableCmd, "Failed reading table from controller: " & ex.ToString(), 0, False, "", Nothing, Nothing, Nothing)
                                End If
                            End Try
                            Utilities.WriteLoggerFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, 0, String.Format("Finished reading table {0} from controller.", objLoggedMenuID), 0, True, True, "", False, True, "", False)


                        Case ReadWriteTablesStates.Read_Related_Tables
                            If CancelMainControllerTask() Then Exit Sub
                            m_enumReadingTableProcessState = ReadWriteTablesStates.Convert_Buffer_To_DataTable
                            ' Related tables are read only when the list holds at least one entry.
                            ' The performance log records the table command and that count.
                            If objTableObj.RelatedObjects IsNot Nothing AndAlso objTableObj.RelatedObjects.Count > 0 Then
                                Utilities.WriteToPerformanceLog(Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, Nothing, objTableObj.TableCmd, objTableObj.RelatedObjects.Count)
                                m_enumReadingTableProcessState = ReadWriteTablesStates.Read_Related_Tables_Main_Cont
                            End If

                        Case ReadWriteTablesStates.Read_Related_Tables_Main_Cont

                            If CancelMainControllerTask() Then Exit Sub
                            ' Any failure reading related tables sends the whole read to the
                            ' failure state.
                            If objTableObj.ReadRelatedTables Then
                                m_enumReadingTableProcessState = ReadWriteTablesStates.Convert_Buffer_To_DataTable
                            Else
                                m_enumReadingTableProcessState = ReadWriteTablesStates.Failure_to_read_table_from_controller
                            End If

                        Case ReadWriteTablesStates.Check_Need_Sync
                            If CancelMainControllerTask() Then Exit Sub
                            m_enumReadingTableProcessState = ReadWriteTablesStates.Check_If_Object_Is_Table
                            ' A re-sync happens only when no cache is available, the controller
                            ' supports signatures, and the signature read in setting mode returns
                            ' True.
                            If Not CheckIsCacheAvailable() AndAlso Controller.SupportSignatureBL AndAlso Controller.ReadControllerSignatureInSettingMode() Then
                                If CancelMainControllerTask() Then Exit Sub
                                m_enumReadingTableProcessState = ReadWriteTablesStates.Read_Last_Table_After_SYNC
                            End If

                        Case ReadWriteTablesStates.Read_Last_Table_After_SYNC
                            If CancelMainControllerTask() Then Exit Sub

                            ' Controller data is reloaded first and the focused menu second. The
                            ' machine then rechecks the same objTableObj.
                            ReloadControllerDataAfterTransmitTable()
                            If CancelMainControllerTask() Then Exit Sub
                            ReloadFocusedControllerMenu()
                            If CancelMainControllerTask() Then Exit Sub
                            m_enumReadingTableProcessState = ReadWriteTablesStates.Check_If_Object_Is_Table

                        Case ReadWriteTablesStates.Convert_Buffer_To_DataTable
                            If CancelMainControllerTask() Then Exit Sub
                            ' A background fill stores the converted object in
                            ' m_backCurrentTableObj and stops whether or not conversion succeeded,
                            ' without notifying anyone.
                            If boolIsBackgroundCacheTableRead Then
                                m_backCurrentTableObj = objTableObj
                                m_enumReadingTableProcessState = ReadWriteTablesStates.Stop_Reading
                                If Controller.ConvertBufferDataToDatatable(m_backCurrentTableObj, m_dsDataForGUI, Request.ClientLanguage) Then

                                    'empty source cache in table manager

                                    If CancelMainControllerTask() Then Exit Sub
                                    ' The cached entry is replaced by removing it and then setting
                                    ' it again. The signature byte comes from index TableCmd + 1:
                                    ' TableCmd 12 needs index 13, so Data.Count must be at least
                                    ' 14, or the object keeps its existing Signature.
                                    If Controller.MenuManager.IsTableMenuCacheAvailable(m_backCurrentMenuID) Then

                                        TableManager.RemoveCachedMenu(m_backCurrentMenuID)
                                        If m_objTablesSignatures IsNot Nothing AndAlso m_objTablesSignatures.Data.Count > m_backCurrentTableObj.TableCmd + 1 Then
                                            Dim byteCurrentSignature As Byte = m_objTablesSignatures.Data(m_backCurrentTableObj.TableCmd + 1)
                                            m_backCurrentTableObj.Signature = byteCurrentSignature
                                        End If
                                        TableManager.SetCacheMenuTableObject(m_backCurrentMenuID, m_backCurrentTableObj)
                                    End If
                                ElseIf IsNothing(m_dsDataForGUI) OrElse IsNothing(m_dsDataForGUI.Tables) OrElse m_dsDataForGUI.Tables.Count = 0 Then
                                    ' This logs only a failed conversion that leaves the data set
                                    ' missing or empty. A failed conversion with tables present is
                                    ' not logged.
                                    Utilities.WriteErrorToFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, 0, String.Format("Data set for UI TABLE: {0} is EMPTY", m_backCurrentMenuID), 0, False, "", Nothing, Nothing, Nothing)
                                End If

                            Else

                                ' A successful client conversion refreshes the cache the same way
                                ' as a background fill, then sends API_SUCCESS with the metadata.
                                If Controller.ConvertBufferDataToDatatable(objTableObj, m_dsDataForGUI, Request.ClientLanguage) Then
                                    If CancelMainControllerTask() Then Exit Sub
                                    If Controller.MenuManager.IsTableMenuCacheAvailable(m_intMenuInProcess) Then
                                        TableManager.RemoveCachedMenu(m_intMenuInProcess)
                                        If m_objTablesSignatures IsNot Nothing AndAlso m_objTablesSignatures.Data.Count > objTableObj.TableCmd + 1 Then
                                            Dim byteCurrentSignature As Byte = m_objTablesSignatures.Data(objTableObj.TableCmd + 1)
                                            objTableObj.Signature = byteCurrentSignature
                                        End If
                                        TableManager.SetCacheMenuTableObject(m_intMenuInProcess, objTableObj)
                                    End If
                                    NotifyRequestApplicant(Request, eRNBLResult.API_SUCCESS, objTableObj.MetadataTable, Nothing, Nothing, Nothing, Nothing, 0)
                                    'Update GUI 
                                    m_enumReadingTableProcessState = ReadWriteTablesStates.Stop_Reading
                                    ' In the Client configuration a table marked RefreshTable goes
                                    ' back to Read_Table through ReadRefreshMenu. It is then
                                    ' re-read and re-notified each cycle until a cancellation or a
                                    ' failure.
                                    If m_enumInterfaceConfiguration = eInterfaceConfiguration.Client AndAlso objTableObj.RefreshTable Then
                                        m_enumReadingTableProcessState = ReadWriteTablesStates.ReadRefreshMenu
                                    End If
                                    If CancelMainControllerTask() Then Exit Sub
                                Else
                                    m_enumReadingTableProcessState = ReadWriteTablesStates.Failure_to_read_table_from_controller
                                End If
                            End If
                            ' Both branches pass the caller m_backCurrentTableObj, which only the
                            ' background branch assigns in this method.
                            Table = m_backCurrentTableObj


                        Case ReadWriteTablesStates.ReadRefreshMenu
                            If CancelMainControllerTask() Then Exit Sub
                            m_enumReadingTableProcessState = ReadWriteTablesStates.Read_Table

                        Case ReadWriteTablesStates.Failure_to_read_table_from_controller, ReadWriteTablesStates.Failure_To_Start_Reading_Buffer
                            If CancelMainControllerTask() Then Exit Sub
                            ' Only client reads get a GUI error row: code -22 when no table object
                            ' exists, otherwise -999998 with the controller's last error or a
                            ' generic text. A Failed notification follows. Background failures end
                            ' silently.
                            If Not boolIsBackgroundCacheTableRead Then
                                If objTableObj Is Nothing Then
                                    AddErrorToGUI(-22, Date.Now, "Can't find the menu requested", "Can't find menu")
                                Else
                                    If String.IsNullOrEmpty(Controller.LastTableError) Then
                                        AddErrorToGUI(-999998, Date.Now, "Can't create table due to an application error.", "Table Error")
                                    Else
                                        AddErrorToGUI(-999998, Date.Now, Controller.LastTableError, "Table Error")
                                    End If
                                End If

                                NotifyRequestApplicant(Request, eRNBLResult.Failed, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
                            End If

                            m_enumReadingTableProcessState = ReadWriteTablesStates.Stop_Reading

                    End Select

                Loop
            Catch ex As ThreadAbortException
                ' An aborted thread is logged to the GUI error table without notifying the
                ' applicant. The runtime rethrows ThreadAbortException after this handler and
                ' Finally.
                Utilities.WriteErrorToFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, 0, ex.ToString(), 0, False, "", m_dtErrorsForGUI, 22, Nothing)
            Catch ex As Exception
                ' Unlike the failure state, any other exception notifies Failed even during a
                ' background fill.
                Utilities.WriteErrorToFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, 0, ex.ToString, 0, False, "", m_dtErrorsForGUI, 22, Nothing)
                NotifyRequestApplicant(Request, eRNBLResult.Failed, Nothing, Nothing, Nothing, Nothing, Nothing, 0)
                m_enumReadingTableProcessState = ReadWriteTablesStates.Stop_Reading
            Finally
                ' The Client configuration always marks background cache loading done. Other
                ' configurations do so only once the pending menu list is empty. This also runs
                ' after cancellation exits inside the Try.
                If m_enumInterfaceConfiguration = eInterfaceConfiguration.Client Then
                    m_boolDoneGatewayBackgroundCacheLoading = True
                Else
                    If boolDoneLoadingMenuHouseCacheOnThread Then
                        m_boolDoneGatewayBackgroundCacheLoading = True
                    End If

                End If
                Utilities.WriteLoggerFile("clsControllerManager", "ReadTableMainThread", m_intControllerNumber, 0, "ReadTableMainThread finished.", 0, True, False, "", False, False, "", False)
            End Try
        End SyncLock

    End Sub

#End Region

End Class
