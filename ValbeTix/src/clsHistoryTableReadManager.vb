' Reads one controller history table at a time through a polled state machine, and keeps each
' table's rows in per-house files on the PC, in a folder named by the controller's database master
' signature. The constructor starts a background load of the cached table files. SetTable takes a
' named mutex, waits for that load, picks the table's cache object and runs the first step;
' LoadHistoryTable then keeps calling HistoryTableReadProcessStateMachine until the state is IDLE
' again. Controller reads run on background threads that move m_enumState or set the abort flag,
' while the polling thread does the analysis, the signature checks and the final save in
' EndOfProccess, which releases the mutex. A changed master signature rewrites MasterSignature.dat
' and points every cached table at the new folder.
Imports DalnoMex

Public Class clsHistoryTableReadManager
    ''' <summary>
    ''' Name of the file in the house folder whose text is the current master signature; that same
    ''' text is the name of the subfolder holding the table .dat files.
    ''' </summary>
    Const DB_MASTER_SIGNATURE_FILE_NAME As String = "MasterSignature.dat"
    Protected m_boolLogProcess As Boolean
    Protected m_objController As cController
#Region "Process relared members"
    ''' <summary>
    ''' Current step of the read; worker threads set it too, and _NEXT_STATE moves it by adding one,
    ''' so the numeric order of HistoryProcessStates is the step order.
    ''' </summary>
    Protected m_enumState As HistoryProcessStates
    Protected m_enumPreviousState As HistoryProcessStates
    Protected m_dsObjPCHistoryTablesData As DataSet
    Protected m_dtObjPCHistoryTableData As DataTable
    Protected m_strRequestedHistoryTable As String
    Protected m_intTableCommand As Integer
    Protected m_strRequestedHistoryTableLangauge As String
    Protected m_objTable As SolnoLio.cTable
    Protected m_objPropertyTable As SolnoLio.cTable
    ''' <summary>
    ''' Master signature read from MasterSignature.dat and used as the table-file subfolder name; it
    ''' stays Nothing when the file is missing, and VB compares a Nothing string as equal to "".
    ''' </summary>
    Protected m_strControllerDBMasterSignature As String
#End Region
#Region "Error handling"
    Protected Enum HistorErrors
        HistoryTableReadFailed
        HistoryTableReadError
        HistoryTableDoneError
        HistoryTableBlockProcessingError
        PropertyTableReadFailed
        PropertyTableReadError
        PropertyTableDoneError
        PropertyTableMissingIndex
        PropertyTableMissingMasterSignature
        PropertyTableMissingTableSignature
        PropertyTableProcessResultError
        RelatedTablesReadFaild
        RelatedTablesReadError
        RelatedTablesHistorySetupDiff
        LoadHistoryDatabaseFromFileError
        LoadTableDataError
        GeneralSaveCollectResultsToFilesError
        SaveCollectResultsToASCIIError
        SaveCollectResultsToExcelError
        GeneralError
        ArchivingDatabaseError
        ResetExistDatabaseError
        CreateNewDatabaseError
    End Enum
    ''' <summary>
    ''' Errors of the current read; LoadHistoryTable clears it, and SetError adds to it from the
    ''' polling thread and from the worker threads alike.
    ''' </summary>
    Protected m_listObjErrors As New List(Of HistoryErrorObject)
#End Region
    ''' <summary>
    ''' Set by _ABORT_PROCESS, often from a worker thread; the state machine checks it after each
    ''' step, switches to ABORT_HISTORY_READ_PROCESS, and the abort case clears it.
    ''' </summary>
    Private m_boolAbortProcess As Boolean
    Private m_boolTableHasMoreThenOneRow As Boolean = False
    Private m_strFarmName As String = ""
    Private m_strCurrentMasterSignature As String = ""
    ''' <summary>
    ''' Set together with newDBMasterSignature in ReadDBPropertyDone when the controller's master
    ''' signature differs from the stored one; ProcessHistoryPropertyTableReadResults acts on it and
    ''' clears it.
    ''' </summary>
    Private m_boolMasterSignatureChanged As Boolean = False


    ''' <summary>
    ''' Cache of per-table file data, keyed by the table name as passed to SetTable or by the .dat
    ''' file name without its extension.
    ''' </summary>
    Private dicLoadedTablesFiles As Generic.Dictionary(Of String, clsMngIns_LoadedTableFilesData)
    ''' <summary>
    ''' Cache object of the table being read; after the startup load it holds the last table loaded,
    ''' and SetTable swaps it for the requested table's entry.
    ''' </summary>
    Private LoadedTableFilesDataMngObj As clsMngIns_LoadedTableFilesData
    Private controllerHistoryFilesPath As String
    Private GlobalHousesHistoryFolder As String
    Private controllerNumber As Integer
    ''' <summary>
    ''' Named mutex, so every instance using this name, in any process, serialises table reads; it
    ''' is held from SetTable until EndOfProccess.
    ''' </summary>
    Private mutexObj As System.Threading.Mutex
    Private cacheLoadTask As System.Threading.Tasks.Task
    Private newDBMasterSignature As String

    ''' <summary>
    ''' Leaves the mutex, paths, dictionary and controller unset; only the other constructor
    ''' prepares them for SetTable.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal controller As cController, LogTheProcess As Boolean)
        ' mutexObj is an instance field, so it is Nothing in every new instance and this block
        ' always runs.
        If mutexObj Is Nothing Then


            mutexObj = New Threading.Mutex(False, "clsHistoryTableReadManager")
            m_objController = controller
            controllerNumber = controller.ControlNumber
            ' The farm name read here becomes a folder level under History and part of the archive
            ' file names.
            m_strFarmName = config_set.global_set(config_set.comm_set.conn_type)
            GlobalHousesHistoryFolder = System.IO.Path.Combine(config_set.global_set.GlobalFolderAvailbleForWritingFiles, "History")
            ' Example: for controller 3 the house folder is <writable folder>\History\<farm
            ' name>\House_3.
            controllerHistoryFilesPath = System.IO.Path.Combine(GlobalHousesHistoryFolder, Me.m_strFarmName, String.Format("House_{0}", controllerNumber))

            dicLoadedTablesFiles = New Generic.Dictionary(Of String, clsMngIns_LoadedTableFilesData)

            ' The manager starts idle; a read only begins when SetTable sets START_PROCESS.
            _IDLE_STATE()
            m_boolLogProcess = config_set.DebugSet.logHistoryReadProcess
            LoadedTableFilesDataMngObj = Nothing
            If m_objController.IsSupportHistoryDatabase Then
                ' Loads the cache on a pool thread, so the constructor returns before the
                ' dictionary is filled; SetTable waits for the load to end.
                cacheLoadTask = System.Threading.Tasks.Task.Run(AddressOf LoadDBFilesToCache)
            End If

        End If
    End Sub
    ''' <summary>
    ''' Fills the cache from the house folder. MasterSignature.dat names the current subfolder, and
    ''' each .dat file in that subfolder becomes one table entry. A missing or blank signature file
    ''' only logs a message and leaves the cache empty, with LoadedTableFilesDataMngObj still
    ''' Nothing, so SetTable makes fresh entries later. Any exception is logged, and the cache keeps
    ''' whatever was added before it.
    ''' </summary>
    Private Sub LoadDBFilesToCache()
        Dim errmsg As String
        Try
            errmsg = String.Empty

            Utilities.WriteLoggerFile("HistoryTableManager", "LoadDBFilesToCache", controllerNumber, 0, String.Format("Create {0} directory ", controllerHistoryFilesPath), 0, m_boolLogProcess)
            ' CreateDirectory does nothing when the folder already exists, so the house folder is
            ' present before any file in it is looked up.
            IO.Directory.CreateDirectory(Me.controllerHistoryFilesPath)

            Dim masterDBSignatureFileName As String = IO.Path.Combine(controllerHistoryFilesPath, DB_MASTER_SIGNATURE_FILE_NAME)
            '1. check if exist the main signature db file
            If IO.File.Exists(masterDBSignatureFileName) Then
                'Each controller has its own Current Sinature ==> its current history databse identifier
                Utilities.WriteLoggerFile("HistoryTableManager", "LoadDBFilesToCache", controllerNumber, 0, String.Format("Read Master DB signature file: {0}", masterDBSignatureFileName), 0, m_boolLogProcess)
                m_strControllerDBMasterSignature = IO.File.ReadAllText(masterDBSignatureFileName)

                If Not String.IsNullOrWhiteSpace(m_strControllerDBMasterSignature) Then
                    Dim currentMasterSignature As String = IO.Path.Combine(Me.controllerHistoryFilesPath, m_strControllerDBMasterSignature)

                    'only load if folder was previously created!
                    If IO.Directory.Exists(currentMasterSignature) Then

                        Dim tablesHistoyDatafiles = IO.Directory.GetFiles(currentMasterSignature, "*.dat").ToList
                        If tablesHistoyDatafiles.Count > 0 Then
                            Utilities.WriteLoggerFile("HistoryTableManager", "LoadDBFilesToCache", controllerNumber, 0, String.Format("Found {0} history files.", tablesHistoyDatafiles.Count), 0, m_boolLogProcess)
                        End If

                        For Each dbFilePath As String In tablesHistoyDatafiles
                            Dim file As New System.IO.FileInfo(dbFilePath)
                            ' Example: "Temperature.dat" gives the key "Temperature"; Replace
                            ' removes every ".dat" in the name.
                            Dim tableName As String = file.Name.Replace(file.Extension, "")
                            LoadedTableFilesDataMngObj = New clsMngIns_LoadedTableFilesData(tableName)
                            LoadedTableFilesDataMngObj.FilePath = currentMasterSignature
                            ' A file that fails validation is still added to the cache; only its
                            ' error message is logged.
                            If Not LoadedTableFilesDataMngObj.LoadAndValidateHistoryTableFiles Then
                                Utilities.WriteErrorToFile("HistoryTableManager", "LoadDBFilesToCache", controllerNumber, 0, LoadedTableFilesDataMngObj.ErrorMsg, 0, False)
                            End If
                            Utilities.WriteLoggerFile("HistoryTableManager", "LoadDBFilesToCache", controllerNumber, 0, String.Format("Add {0} To cache.", tableName), 0, m_boolLogProcess)


                            ' Dictionary.Add throws on a key already present; the Catch below logs
                            ' it, and the rest of the files are not loaded.
                            dicLoadedTablesFiles.Add(tableName, LoadedTableFilesDataMngObj)
                        Next

                    Else
                        ' A named folder that does not exist yet is created empty, so later saves
                        ' into it find it.
                        IO.Directory.CreateDirectory(currentMasterSignature)
                    End If

                Else
                    errmsg = String.Format("Master DB signature file: {0} is empty!!!", masterDBSignatureFileName)
                End If

            Else
                errmsg = String.Format("Master DB signature file: {0} Not found", masterDBSignatureFileName)
            End If

            If Not String.IsNullOrWhiteSpace(errmsg) Then
                Utilities.WriteLoggerFile("HistoryTableManager", "LoadDBFilesToCache", controllerNumber, 0, errmsg, 0, m_boolLogProcess)
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryTableManager", "LoadDBFilesToCache", controllerNumber, 0, String.Format("Failed creating {0}: {1}", controllerHistoryFilesPath, ex.ToString), 0)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the signature only when MasterSignature.dat is absent; unlike
    ''' ResetDBAfterSignatureChangeDetected, it never overwrites an existing file.
    ''' </summary>
    Private Sub CreateControllerMasterSignatureFile(ByVal prmNewMasterDBSignature As String)
        Dim dbFileName As String = IO.Path.Combine(controllerHistoryFilesPath, DB_MASTER_SIGNATURE_FILE_NAME)

        If Not IO.File.Exists(dbFileName) Then
            Try
                Utilities.WriteLoggerFile("HistoryTableManager", "CreateControllerMasterSignatureFile", controllerNumber, 0, String.Format("Create File: {0}", dbFileName), 0, m_boolLogProcess)
                IO.File.WriteAllText(dbFileName, prmNewMasterDBSignature)
            Catch ex As Exception
                Utilities.WriteErrorToFile("HistoryTableManager", "CreateControllerMasterSignatureFile", controllerNumber, 0, ex.ToString, 0, False)
            End Try

        End If
    End Sub

    Public ReadOnly Property ErrorExist As Boolean
        Get
            If m_listObjErrors.Count > 0 Then
                Return True
            End If
            Return False
        End Get
    End Property

    Public ReadOnly Property Errors As List(Of HistoryErrorObject)
        Get
            ' Returns the live list, so callers see later SetError entries and the Clear in
            ' LoadHistoryTable.
            Return m_listObjErrors
        End Get
    End Property
    Protected ReadOnly Property IsOfflineMode As Boolean
        Get
            Return Me.m_objController.IsOfflineMode
        End Get
    End Property

    ''' <summary>
    ''' Starts a read of one table. It takes the mutex, waits for the cache load, selects the
    ''' table's cache object, stores the table objects and runs the first state-machine step on the
    ''' caller's thread. A current cache object with the same name is kept as it is. With none
    ''' current and history-database support on, a new object is made even when the name is already
    ''' a key, and the dictionary keeps its earlier entry. Without support and with none current,
    ''' LoadedTableFilesDataMngObj stays Nothing.
    ''' </summary>
    Public Sub SetTable(ByRef HistoryTableObject As SolnoLio.cTable, ByVal prmHistoryTableName As String, ByVal HistoryLangaugeTable As String)
        ' The mutex is released in EndOfProccess, so it is held for the whole read; SetTable and
        ' LoadHistoryTable have to run on one thread.
        mutexObj.WaitOne()
        ' Wait blocks until LoadDBFilesToCache has ended, so the dictionary is complete before it
        ' is searched; on later calls the task is already done and Wait returns at once.
        If cacheLoadTask IsNot Nothing Then cacheLoadTask.Wait()
        Utilities.WriteLoggerFile("HistoryTableManager", "SetTable", controllerNumber, 0, vbTab & vbTab & "START THE PROCESS Of LOADING TABLE " & prmHistoryTableName, 0, m_boolLogProcess, False, "", False, False, "", m_boolLogProcess)
        m_boolAbortProcess = False
        prmHistoryTableName.Replace(" ", "")
        If Me.LoadedTableFilesDataMngObj IsNot Nothing Then
            If Me.LoadedTableFilesDataMngObj.TableName <> prmHistoryTableName Then
                Utilities.WriteLoggerFile("HistoryTableManager", "SetTable", controllerNumber, 0, vbTab & vbTab & "check if table exists in dictionary " & prmHistoryTableName, 0, m_boolLogProcess, False, "", False, False, "", m_boolLogProcess)
                If Me.dicLoadedTablesFiles.ContainsKey(prmHistoryTableName) Then
                    Utilities.WriteLoggerFile("HistoryTableManager", "SetTable", controllerNumber, 0, vbTab & vbTab & "get table from dictionary " & prmHistoryTableName, 0, m_boolLogProcess, False, "", False, False, "", m_boolLogProcess)
                    Me.LoadedTableFilesDataMngObj = Me.dicLoadedTablesFiles(prmHistoryTableName)
                Else
                    Utilities.WriteLoggerFile("HistoryTableManager", "SetTable", controllerNumber, 0, vbTab & vbTab & "Add table to dictionary " & prmHistoryTableName, 0, m_boolLogProcess)
                    Me.LoadedTableFilesDataMngObj = New clsMngIns_LoadedTableFilesData(prmHistoryTableName)
                    Me.dicLoadedTablesFiles.Add(prmHistoryTableName, LoadedTableFilesDataMngObj)
                End If
            End If
        ElseIf m_objController.IsSupportHistoryDatabase Then
            Me.LoadedTableFilesDataMngObj = New clsMngIns_LoadedTableFilesData(prmHistoryTableName)
            If Not Me.dicLoadedTablesFiles.ContainsKey(prmHistoryTableName) Then
                Me.dicLoadedTablesFiles.Add(prmHistoryTableName, LoadedTableFilesDataMngObj)
            End If
        End If

        ' The first step run below is StartProcess, which goes to READ_OFFLINE_HISTORY_DATA in
        ' offline mode and otherwise moves on to START_READ_CONTROLLER_DB_PROPERTY.
        _START_PROCESS()
        m_enumPreviousState = m_enumState
        m_objTable = HistoryTableObject
        m_strRequestedHistoryTable = prmHistoryTableName
        m_strRequestedHistoryTableLangauge = HistoryLangaugeTable
        ' The property table is reached through the concrete history type named by the table's
        ' container assembly; a table object of any other type makes DirectCast throw here.
        If HistoryTableObject.TableContainerAssemblyName = "PlatinumPro" Then
            m_objPropertyTable = DirectCast(Me.m_objTable, PlatinumPro.cPlatinumProHistoryTable).PropertyTable
        ElseIf HistoryTableObject.TableContainerAssemblyName = "Irrigation" Then
            m_objPropertyTable = DirectCast(Me.m_objTable, Irrigation.cIrrigationHistoryTable).PropertyTable
        Else
            m_objPropertyTable = DirectCast(Me.m_objTable, SolnoLio.cHistoryTable).PropertyTable
        End If
        HistoryTableReadProcessStateMachine()
    End Sub

    ''' <summary>
    ''' Writes the table's rows through the current cache object. It does nothing without
    ''' history-database support and only logs a Nothing table. Exceptions are logged but not added
    ''' to the error list, so a failed save does not keep the read from ending.
    ''' </summary>
    Public Overridable Sub SaveHistoryDB(ByVal HistoryTableDB As DataTable)

        If Me.m_objController.IsSupportHistoryDatabase Then

            If HistoryTableDB Is Nothing Then
                Utilities.WriteErrorToFile("HistoryTableManager", "SaveHistoryDB", controllerNumber, 0, "The Data base Is empty", 0, False)
                Exit Sub
            End If

            Try
                'History Setup should be in BIT form.

                Utilities.WriteLoggerFile("HistoryTableManager", "SaveHistoryDB", controllerNumber, 0, "Save table data (Number rows to save: " & HistoryTableDB.Rows.Count & ")", 0, m_boolLogProcess)

                'saving current history setup
                If m_dsObjPCHistoryTablesData IsNot Nothing AndAlso
                    m_dsObjPCHistoryTablesData.Tables.Contains(HistoryTableDB.TableName) AndAlso
                    HistoryTableDB.TableName = "History Setup" Then
                    HandleHistorySetupTable(HistoryTableDB)
                End If

                ' With history-database support on, SetTable always creates or picks a cache
                ' object, so this reference is set here.
                Me.LoadedTableFilesDataMngObj.SaveDataToFile(HistoryTableDB, False)

            Catch ex As Exception
                'add to log only
                Utilities.WriteErrorToFile("HistoryTableManager", "SaveHistoryDB", controllerNumber, 0, ex.ToString, 0, False)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Moves the cache to the folder of the new master signature. Example: FilePath
    ''' ...\House_3\AB12, with AB12 stored and CD34 new, gives ...\House_3\CD34. With no stored
    ''' signature or no FilePath yet, the new folder is the house folder plus the new signature.
    ''' </summary>
    Private Sub ResetDBAfterSignatureChangeDetected()
        Dim newDBFolderName As String
        If Me.m_strControllerDBMasterSignature = "" Or Me.LoadedTableFilesDataMngObj.FilePath = "" Then
            newDBFolderName = IO.Path.Combine(Me.controllerHistoryFilesPath, Me.newDBMasterSignature)
        Else
            newDBFolderName = Me.LoadedTableFilesDataMngObj.FilePath.Replace(Me.m_strControllerDBMasterSignature, Me.newDBMasterSignature)
        End If

        ' MasterSignature.dat is overwritten first, so the next LoadDBFilesToCache opens the new
        ' folder.
        IO.File.WriteAllText(IO.Path.Combine(Me.controllerHistoryFilesPath, DB_MASTER_SIGNATURE_FILE_NAME), Me.newDBMasterSignature)
        IO.Directory.CreateDirectory(newDBFolderName)
        ' Each table's SaveAndResetData runs while its FilePath still names the old folder; only
        ' after that is it pointed at the new one.
        For Each tableFiles In Me.dicLoadedTablesFiles.Values
            tableFiles.SaveAndResetData()
            tableFiles.FilePath = newDBFolderName
        Next
        ' Updated last, so the next ReadDBPropertyDone compares against the new signature and does
        ' not flag the same change again.
        Me.m_strControllerDBMasterSignature = Me.newDBMasterSignature

    End Sub

    ''' <summary>
    ''' Drives the read started by SetTable on the same thread, stepping the state machine and
    ''' sleeping CollectThreadSleepTime between steps until the state is IDLE. While a worker thread
    ''' runs, the state is WAIT_FOR_READ_ACTION_TO_COMPLETE, which no case handles, so the loop only
    ''' waits for the thread to set the next state or the abort flag. Errors of the previous read
    ''' stay visible until this Clear.
    ''' </summary>
    Public Sub LoadHistoryTable()
        Me.m_listObjErrors.Clear()

        While m_enumState <> HistoryProcessStates.IDLE
            HistoryTableReadProcessStateMachine()
            Threading.Thread.Sleep(config_set.global_set.CollectThreadSleepTime)
        End While
    End Sub

    ''' <summary>
    ''' Runs one step for the current state; each step either sets the state itself or starts a
    ''' worker thread that sets it later.
    ''' </summary>
    Protected Sub HistoryTableReadProcessStateMachine()
        m_enumPreviousState = m_enumState
        Select Case m_enumState
            '========================  START PROCESS   
            Case HistoryProcessStates.START_PROCESS
                StartProcess()
            Case HistoryProcessStates.START_READ_CONTROLLER_DB_PROPERTY
                HistoryStartReadDBPropertyState()
                    '==================================================
                    '===== STEP 1: READ DB PROPERTY TABLE DATA
                    '==================================================
                    'read current History data base name
            Case HistoryProcessStates.READING_CONTROLLER_DB_PROPERTY_DONE
                ReadDBPropertyDone()
            Case HistoryProcessStates.ANALAYZE_DB_PROPERTY_DATA
                ProcessHistoryPropertyTableReadResults()
            '==================================================
            '===== STEP 2: READ PRE BLOCK OF RELATED TABLE DATA
            '==================================================
            Case HistoryProcessStates.PREPARE_FOR_READ_HISTORY_TABLE
                PrepareHistoryTableObject()
            Case HistoryProcessStates.START_READ_CONTROLLER_HISTORY_RELATED_TABLE
                _WAIT_FOR_READ_ACTION_TO_COMPLETE()
                ' RunThread with False keeps the wait state set just above; the thread then sets
                ' READING_CONTROLLER_HISTORY_RELATED_TABLE_DONE or the abort flag.
                RunThread(AddressOf ReadHistoryTableRelatedData, False)
            Case HistoryProcessStates.READING_CONTROLLER_HISTORY_RELATED_TABLE_DONE
                ReadRelatedTableDone()
            '==================================================
            '===== STEP 2a: load table from PC database files into table object
            '==================================================
            Case HistoryProcessStates.LOAD_DATABASE_TO_TABLE_OBJECT
                LoadDataBaseToTableObject()
                '==================================================
                '===== STEP 3: READ DATA FROM CONTROLLER
                '==================================================
            Case HistoryProcessStates.START_READ_CONTROLLER_HISTORY_TABLE_BLOCK
                ' The table's dequeue thread is started once and then kept running across blocks,
                ' so later blocks reuse it.
                If Not DirectCast(m_objTable, SolnoLio.cHistoryTable).DequeueThreadIsRunning Then
                    Call RunThread(AddressOf DirectCast(m_objTable, SolnoLio.cHistoryTable).DequeueData, False)
                End If
                _WAIT_FOR_READ_ACTION_TO_COMPLETE()
                'read current data base data box
#Disable Warning BC42016 ' Conversion from 'Action' to 'ThreadStart' is not supported.
                RunThread(AddressOf ReadHistoryTableBlockOfData, False)
#Enable Warning BC42016 ' Conversion from 'Action' to 'ThreadStart' is not supported.

                '==================================================
                '===== STEP 4: PROCESAAA DATA 
                '==================================================
            Case HistoryProcessStates.READING_CONTROLLER_HISTORY_TABLE_BLOCK_DONE
                ProcessReceivedBlockOfData()
            Case HistoryProcessStates.WAIT_FOR_SAVING_DATA_TO_COMPLETE
                WaitForSaveDataToFinish()
                '==================================================
                '===== STEP 5: SAVING RESULTS
                '==================================================
            Case HistoryProcessStates.READ_OFFLINE_HISTORY_DATA
                    ReadOfflineData()
                '==================================================
                '===== Abort
                '==================================================
            Case HistoryProcessStates.ABORT_HISTORY_READ_PROCESS
                If Me.m_objTable IsNot Nothing Then Utilities.WriteLoggerFile("HistoryTableManager", "GetTable", controllerNumber, m_objTable.TableCmd, vbTab & "ABORT THE PROCESS OF LOADING TABLE: " & m_strRequestedHistoryTable, 0, m_boolLogProcess)
                ' The abort flag is cleared right after this, so the check at the end of this step
                ' does not send the state back to ABORT_HISTORY_READ_PROCESS.
                HandleAbortState()
                    '==================================================
                    '===== End Of Proccess
                    '==================================================
                m_boolAbortProcess = False
            Case HistoryProcessStates.END_OF_PROCESS
                EndOfProccess()

                '===================================================
                '===== OTHER PROCESSES (NOT OFFLINE, OR ONLINE TABLE READ)
                '===================================================
            Case HistoryProcessStates.SAVE_COLLECT_RESULTS_TO_FILES
                        SaveCollectResultsToFiles()
        End Select
        ' Raised here with the controller number once the state is IDLE; EndOfProccess and
        ' HandleAbortState raise the same event themselves as well.
        If m_enumState = HistoryProcessStates.IDLE Then
            EventManagerObj.Raise_Event(clsEventsManager.Events.History_Table_Read_Finished, controllerNumber)
        End If
        ' An abort flag set during this step, or by a worker thread, overrides whatever state was
        ' just set.
        If m_boolAbortProcess Then
            m_enumState = HistoryProcessStates.ABORT_HISTORY_READ_PROCESS
        End If
    End Sub

    ''' <summary>
    ''' In offline mode the property and block steps are skipped, and one direct read is made
    ''' instead.
    ''' </summary>
    Protected Overridable Sub StartProcess()
        If IsOfflineMode Then
            m_enumState = HistoryProcessStates.READ_OFFLINE_HISTORY_DATA
            Exit Sub
        End If
        _NEXT_STATE()
    End Sub

    ''' <summary>
    ''' The wait state is set before the thread starts, so the thread's own state change cannot be
    ''' overwritten by this assignment.
    ''' </summary>
    Protected Overridable Sub HistoryStartReadDBPropertyState()
        _WAIT_FOR_READ_ACTION_TO_COMPLETE()
        'read current History data base name from controllers
        RunThread(AddressOf ReadHistoryDBPropertyDataFromController, False)
    End Sub

    ''' <summary>
    ''' Runs on a worker thread. On success it sets READING_CONTROLLER_DB_PROPERTY_DONE; on failure
    ''' or an exception it records an error and sets the abort flag, which the polling thread then
    ''' acts on.
    ''' </summary>
    Public Overridable Sub ReadHistoryDBPropertyDataFromController()
        Try
            If m_objPropertyTable Is Nothing Then
                _ABORT_PROCESS()
            Else
                Utilities.WriteLoggerFile("HistoryTableManager", "ReadHistoryDBPropertyDataFromController", controllerNumber, m_objPropertyTable.TableCmd, "START", 0, m_boolLogProcess)
                If m_objPropertyTable.ReadData(Me.controllerNumber) Then
                    m_enumState = HistoryProcessStates.READING_CONTROLLER_DB_PROPERTY_DONE
                Else
                    SetError(HistorErrors.PropertyTableReadFailed)
                    _ABORT_PROCESS()
                End If
            End If
        Catch ex As Exception
            SetError(HistorErrors.PropertyTableReadError, ex.ToString)
            _ABORT_PROCESS()
            Utilities.WriteErrorToFile("HistoryTableManager", "ReadHistoryDBPropertyDataFromController", controllerNumber, 0, ex.ToString, 0, False)
        End Try
    End Sub

    ''' <summary>
    ''' Takes the controller's master signature, table signature and current record index from the
    ''' property table, then sets up the table object to read from the PC's last index up to the
    ''' controller's index. An index of zero ends the read at once; a negative index or an "EMPTY"
    ''' signature records an error and aborts.
    ''' </summary>
    Private Sub ReadDBPropertyDone()
        Dim errormsg As String = ""
        Try

            Utilities.WriteLoggerFile("HistoryTableManager", "ReadDBPropertyDone", controllerNumber, m_objPropertyTable.TableCmd, "Get DB signatures and controlelr index", 0, m_boolLogProcess)
            m_objPropertyTable.CopyData(DataDirection.ControllerToPC)
            m_objPropertyTable.ConvertDataFromStructureToDataTable()

            Dim controllerMasterSignature As String
            Dim controllerTableSignature As String
            Dim controllerHistoryIndex As Integer

            ' Both signatures come from the same property table through its cSignature view;
            ' SignatureType picks which of the two is returned.
            controllerMasterSignature = CType(CType(m_objPropertyTable, SolnoLio.HistoryPropertyBaseTable), SolnoLio.cSignature).GetSignature(SignatureType.DATABASE_SIGNATURE)
            controllerTableSignature = CType(CType(m_objPropertyTable, SolnoLio.HistoryPropertyBaseTable), SolnoLio.cSignature).GetSignature(SignatureType.TABLE_SIGNATURE)
            controllerHistoryIndex = CType(m_objPropertyTable, SolnoLio.HistoryPropertyBaseTable).CurrentControllerTableIndex

            ' Logs the two indexes only when the property table's TableCmd is 150 and a cache
            ' object exists.
            If m_objPropertyTable.TableCmd = 150 AndAlso LoadedTableFilesDataMngObj IsNot Nothing Then
                Utilities.WriteLoggerFile("HistoryTableManager", "ReadDBPropertyDone", controllerNumber, m_objPropertyTable.TableCmd, String.Format("History Table Current index (from {0}): {1}, PC Current Index: {2}", m_objPropertyTable.TableName, controllerHistoryIndex, LoadedTableFilesDataMngObj.LastIndex), 0, m_boolLogProcess)
            End If

            If Me.m_objController.IsSupportHistoryDatabase Then

                ' No record yet (a new history's header is zeros): the table comes with no rows.
                If controllerHistoryIndex = 0 Then
                    m_enumState = HistoryProcessStates.END_OF_PROCESS
                    Exit Sub
                End If
                'validate info
                If controllerHistoryIndex <= 0 Then
                    errormsg = "Invalid Index value received from controller"
                ElseIf controllerMasterSignature = "EMPTY" Or controllerTableSignature = "EMPTY" Then
                    errormsg = "Invalid Signature value received from controller"
                End If

                If String.IsNullOrWhiteSpace(errormsg) Then

                    ' A stored signature of Nothing also counts as different, so the first read
                    ' after a missing MasterSignature.dat always moves to a new folder.
                    If Me.m_strControllerDBMasterSignature <> controllerMasterSignature Then
                        Me.m_boolMasterSignatureChanged = True
                        Me.newDBMasterSignature = controllerMasterSignature
                    End If
                    ' Example: a controller index of 120 and a cache LastIndex of 80 give
                    ' PrepareForRead(120, 80).
                    Me.LoadedTableFilesDataMngObj.CurrentTableIndex = controllerHistoryIndex
                    Me.LoadedTableFilesDataMngObj.CurrentTableSignature = controllerTableSignature

                    'Initialize the corrent table object with the latest data from the controller
                    DirectCast(m_objTable, SolnoLio.cHistoryTable).PrepareForRead(Me.LoadedTableFilesDataMngObj.CurrentTableIndex, Me.LoadedTableFilesDataMngObj.LastIndex)

                    _NEXT_STATE()
                Else
                    SetError(HistorErrors.PropertyTableMissingMasterSignature, String.Format("Invalid Data received: {0}", errormsg))
                    _ABORT_PROCESS()
                    Utilities.WriteLoggerFile("HistoryTableManager", "ReadDBPropertyDone", controllerNumber, m_objPropertyTable.TableCmd, errormsg, 0, m_boolLogProcess)
                End If
            Else
                'Initialize the corrent table object with the latest data from the controller
                DirectCast(m_objTable, SolnoLio.cHistoryTable).PrepareForRead(controllerHistoryIndex, 0)
                ' Without history-database support no cached index is used, so the read above
                ' starts from 0, e.g. PrepareForRead(57, 0) for a controller index of 57.
                _NEXT_STATE()
            End If

        Catch ex As Exception
            SetError(HistorErrors.PropertyTableDoneError, ex.ToString)
            _ABORT_PROCESS()
            Utilities.WriteErrorToFile("HistoryTableManager", "ReadDBPropertyDone", controllerNumber, m_objPropertyTable.TableCmd, ex.ToString, 0, False)
        End Try
    End Sub

    ''' <summary>
    ''' Applies the signature results. A master signature change moves every table to the new
    ''' folder. A table never loaded gets its folder and keeps the controller's table signature as
    ''' its saved one. A table loaded before is reset if its table signature changed and loses its
    ''' last row, and then the read window is set again from the cache's indexes.
    ''' </summary>
    Private Sub ProcessHistoryPropertyTableReadResults()


        Utilities.WriteLoggerFile("HistoryTableManager", "ProcessHistoryPropertyTableReadResults", controllerNumber, m_objPropertyTable.TableCmd, "Process History Property Table Results", 0, m_boolLogProcess)


        If Not Me.m_objController.IsSupportHistoryDatabase Then
            m_enumState = HistoryProcessStates.PREPARE_FOR_READ_HISTORY_TABLE
            Exit Sub
        End If

        '========== MAP: Data base signatures ===========
        If Me.m_boolMasterSignatureChanged Then
            Utilities.WriteLoggerFile("HistoryTableManager", "ProcessHistoryPropertyTableReadResults", controllerNumber, Me.m_objPropertyTable.TableCmd, "Master Signature Changed: Create Controller Master Signature File", 0, True)
            ResetDBAfterSignatureChangeDetected()
            Me.m_boolMasterSignatureChanged = False
            DirectCast(m_objTable, SolnoLio.cHistoryTable).PrepareForRead(Me.LoadedTableFilesDataMngObj.CurrentTableIndex, Me.LoadedTableFilesDataMngObj.LastIndex)
        End If

        ' DateTime.MinValue is taken to mean the cache object has never been loaded, e.g. one that
        ' SetTable has just created.
        If Me.LoadedTableFilesDataMngObj.LastTimeLoaded.Equals(DateTime.MinValue) Then
            Utilities.WriteLoggerFile("HistoryTableManager", "ProcessHistoryPropertyTableReadResults", controllerNumber, Me.m_objPropertyTable.TableCmd, "first time table is loading from controller (either after signature change, cold start, or any other reason)", 0, True)
            SetHistoryDataFilesFolderAndNames()
            Me.LoadedTableFilesDataMngObj.SavedSignature = Me.LoadedTableFilesDataMngObj.CurrentTableSignature
        Else
            If Me.LoadedTableFilesDataMngObj.IsSignatureChanged() Then
                Utilities.WriteLoggerFile("HistoryTableManager", "ProcessHistoryPropertyTableReadResults", controllerNumber, Me.m_objPropertyTable.TableCmd, "Table signature changed", 0, True)
                Me.LoadedTableFilesDataMngObj.SaveAndResetData()
            End If
            ' PrepareForRead is called after RemoveLastRow, so the read window uses the cache's
            ' indexes as they stand once that row is gone.
            Me.LoadedTableFilesDataMngObj.RemoveLastRow()
            DirectCast(m_objTable, SolnoLio.cHistoryTable).PrepareForRead(Me.LoadedTableFilesDataMngObj.CurrentTableIndex, Me.LoadedTableFilesDataMngObj.LastIndex)
        End If
        _NEXT_STATE()
        m_dtObjPCHistoryTableData = Nothing
    End Sub

    ''' <summary>
    ''' Points the current table at the house folder plus the master signature and creates that
    ''' folder; a failure is only logged.
    ''' </summary>
    Private Sub SetHistoryDataFilesFolderAndNames()
        Me.LoadedTableFilesDataMngObj.FilePath = IO.Path.Combine(Me.controllerHistoryFilesPath, Me.m_strControllerDBMasterSignature)
        Try
            System.IO.Directory.CreateDirectory(Me.LoadedTableFilesDataMngObj.FilePath)
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryTableManager", "SetHistoryDataFilesFolderAndNames", controllerNumber, Me.m_objPropertyTable.TableCmd, String.Format("Failed crearing directory :{0}", ex.ToString), 0, False)
        End Try
    End Sub

    ''' <summary>
    ''' Chooses the next step: related tables first when the table has any, straight to block reads
    ''' without history-database support, and otherwise loading the cached rows into the table
    ''' object.
    ''' </summary>
    Protected Overridable Sub PrepareHistoryTableObject()
        Utilities.WriteLoggerFile("HistoryTableManager", "PrepareHistoryTableObject", controllerNumber, m_objTable.TableCmd, "Update table object with it cached data", 0, True)

        'This function checks the existence of other tables the requested table needs in order to be showed in screen
        If CurrentHistoryTableHasRelatedTables() Then
            _READ_RELATED_TABLES()
        ElseIf Not Me.m_objController.IsSupportHistoryDatabase Then
            m_enumState = HistoryProcessStates.START_READ_CONTROLLER_HISTORY_TABLE_BLOCK
        Else
            _LOAD_DATABASE()
        End If
    End Sub

    ''' <summary>
    ''' Runs on a worker thread; the polling thread picks up its result from the state or from the
    ''' abort flag.
    ''' </summary>
    Public Overridable Sub ReadHistoryTableRelatedData()
        Try
            If m_objTable.ReadRelatedTables() Then
                m_enumState = HistoryProcessStates.READING_CONTROLLER_HISTORY_RELATED_TABLE_DONE
            Else
                SetError(HistorErrors.RelatedTablesReadFaild)
                _ABORT_PROCESS()
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryTableManager", "ReadHistoryTableRelatedData", controllerNumber, m_objTable.TableCmd, ex.ToString, 0, False)
            SetError(HistorErrors.RelatedTablesReadError)
            _ABORT_PROCESS()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the polling thread: one blocking read, then the copy and a direct DequeueData call,
    ''' so the rows are handled before END_OF_PROCESS saves them. A failed read sets the abort state
    ''' directly, not through the flag.
    ''' </summary>
    Private Function ReadOfflineData() As Boolean
        Dim boolSuccess = m_objTable.ReadData(controllerNumber)
        If boolSuccess = True Then
            DirectCast(m_objTable, SolnoLio.cHistoryTable).CopyData(DataDirection.ControllerToPC)
            DirectCast(m_objTable, SolnoLio.cHistoryTable).DequeueData()
            m_enumState = HistoryProcessStates.END_OF_PROCESS
        Else
            m_enumState = HistoryProcessStates.ABORT_HISTORY_READ_PROCESS
        End If
        Return boolSuccess
    End Function

    Private Sub ReadRelatedTableDone()
        DirectCast(m_objTable, SolnoLio.cHistoryTable).LoadRelatedTableData()
        _NEXT_STATE()
    End Sub

    ''' <summary>
    ''' Gives the table object the cached rows when the row counts differ, e.g. 0 rows in the table
    ''' and 120 in the cache; equal counts keep the table's own DataTable. An exception is recorded,
    ''' but the state still advances, so the block reads go on.
    ''' </summary>
    Protected Overridable Sub LoadDataBaseToTableObject()
        Try
            If Me.m_objController.IsSupportHistoryDatabase Then
                If Me.LoadedTableFilesDataMngObj.dtData IsNot Nothing AndAlso DirectCast(m_objTable, SolnoLio.cHistoryTable).TableDB.Rows.Count <> Me.LoadedTableFilesDataMngObj.dtData.Rows.Count Then
                    DirectCast(m_objTable, SolnoLio.cHistoryTable).TableDB = Me.LoadedTableFilesDataMngObj.dtData
                End If
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryTableManager", "LoadDataBaseToTableObject", controllerNumber, m_objTable.TableCmd, ex.ToString, 0, False)
            SetError(HistorErrors.LoadTableDataError)
        End Try
        _NEXT_STATE()
    End Sub

    ''' <summary>
    ''' Final step on the polling thread: saves the table, releases the mutex taken in SetTable and
    ''' sets IDLE, which ends the loop in LoadHistoryTable.
    ''' </summary>
    Protected Overridable Sub EndOfProccess()
        SaveHistoryDB(DirectCast(m_objTable, SolnoLio.cHistoryTable).TableDB)
        ' Releases the mutex taken in SetTable on the thread that took it (the dequeue thread saves too).
        mutexObj.ReleaseMutex()
        EventManagerObj.Raise_Event(clsEventsManager.Events.History_Table_Read_Finished)
        _IDLE_STATE()
    End Sub

    Protected Overridable Sub SaveCollectResultsToFiles()
        Exit Sub
    End Sub

#Region "Process Relared Delegates"
    ''' <summary>
    ''' Clears the PC dataset only when it exists, then passes it to DisposeObject.
    ''' </summary>
    Public Sub FreeObject()
        If m_dsObjPCHistoryTablesData IsNot Nothing Then m_dsObjPCHistoryTablesData.Clear()
        Utilities.DisposeObject(m_dsObjPCHistoryTablesData)
    End Sub

    ''' <summary>
    ''' An exception counts as having related tables, so the related-table read runs and settles it.
    ''' </summary>
    Protected Function CurrentHistoryTableHasRelatedTables() As Boolean
        Try
            If m_objTable.RelatedObjects Is Nothing Then Return False
            Return m_objTable.RelatedObjects.Count > 0
        Catch ex As Exception
            SetError(HistorErrors.GeneralError, ex.ToString)
            Utilities.WriteErrorToFile("HistoryTableManager", "TableRequireRelatedData", controllerNumber, m_objTable.TableCmd, ex.ToString, 0, False)
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Always True in this class; overriding classes may supply their own check.
    ''' </summary>
    Protected Overridable Function CheckRelatedTableData() As Boolean
        Return True
    End Function

    ''' <summary>
    ''' If the History setup has being change that we need to save the data file name according to the new signature. 
    ''' in addition, we need to save the history setup in the file archive.
    ''' </summary>
    ''' <param name="HistoryTableDB">table that shows bit set to decide which elements will be save in file </param>
    ''' <remarks></remarks>
    Private Sub HandleHistorySetupTable(ByVal HistoryTableDB As DataTable)
        'History Setup
        If m_dsObjPCHistoryTablesData.Tables.Contains("History View") Then
            ' Counts the "YES" cells in the setup's first row, ignoring case; an empty setup table
            ' throws at Rows(0), and the Catch in SaveHistoryDB logs it and skips that table's
            ' file save.
            Dim cc As Integer = 0
            For i As Integer = 0 To HistoryTableDB.Columns.Count - 1
                If HistoryTableDB.Rows(0).Item(i).ToString.ToUpper = "YES" Then
                    cc = cc + 1
                End If
            Next
            ' Example: 6 "YES" cells match a History View with 7 columns; 5 would not match, and
            ' the old dataset would be archived.
            If cc <> m_dsObjPCHistoryTablesData.Tables("History View").Columns.Count - 1 Then     'Need to subctruct 1 becuse of the data column in the UI not exist in the controller.
                Utilities.WriteLoggerFile("HistoryTableManager", "SaveHistoryDB", controllerNumber, 0, "History Setup has being change and it is now different then the one exist in the DB. Save the old Setup in the archive and start a new saving. ", 0, m_boolLogProcess)
                ' HistoryFolder is joined by plain concatenation, so the archive path comes out
                ' right only when it ends with a separator; the file is named
                ' H<controller>_<master signature>.xml.
                My.Computer.FileSystem.CreateDirectory(HistoryFolder & "Archive\" & Me.m_strFarmName)
                m_dsObjPCHistoryTablesData.WriteXml(HistoryFolder & "Archive\" & Me.m_strFarmName & "\" & "H" & controllerNumber & "_" & Me.m_strControllerDBMasterSignature & ".xml")
                m_dsObjPCHistoryTablesData.Tables.Remove("History View")
            End If

            ' The setup table is removed from the dataset whenever History View exists, whether or
            ' not an archive was written.
            m_dsObjPCHistoryTablesData.Tables.Remove(HistoryTableDB.TableName)
        End If
        'End of history setup
    End Sub
#End Region
#Region "Process Relared Threads' code"
    ''' <summary>
    ''' Runs on a worker thread for each block and sets READING_CONTROLLER_HISTORY_TABLE_BLOCK_DONE
    ''' on success.
    ''' </summary>
    Private Sub ReadHistoryTableBlockOfData()
        Try
            If m_objTable.ReadData(controllerNumber) Then
                m_enumState = HistoryProcessStates.READING_CONTROLLER_HISTORY_TABLE_BLOCK_DONE
            Else
                ' A failed block read with rows already held is not an abort: the table's read is
                ' stopped, so that its dequeue thread saves the received rows and ends, and the read
                ' ends with the error.
                SetError(HistorErrors.HistoryTableReadFailed)
                If DirectCast(m_objTable, SolnoLio.cHistoryTable).TableDB IsNot Nothing AndAlso DirectCast(m_objTable, SolnoLio.cHistoryTable).TableDB.Rows.Count > 0 Then
                    DirectCast(m_objTable, SolnoLio.cHistoryTable).StopProcess()
                    _WAIT_FOR_SAVING_DATA_TO_COMPLETE()
                Else
                    _ABORT_PROCESS()
                End If
            End If
        Catch ex As Exception
            SetError(HistorErrors.HistoryTableReadError)
            Utilities.WriteErrorToFile("HistoryTableManager", "ReadHistoryTableBlockOfData", controllerNumber, 0, ex.ToString, 0, False)
            _ABORT_PROCESS()
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the polling thread after each block. The table object turns the block into rows;
    ''' then the read ends if DoneReadProcess says so, and otherwise the next block is requested.
    ''' Example: a PC index of 40 before and 55 after asks for the next block, while 40 after raises
    ''' the exception and aborts.
    ''' </summary>
    Private Sub ProcessReceivedBlockOfData()
        Try
            Dim pcIndex As Long = DirectCast(m_objTable, SolnoLio.cHistoryTable).PCTableIndex
            DirectCast(m_objTable, SolnoLio.cHistoryTable).ProcessReceivedBlockOfData()
            Dim p() As Integer = {0, 0}
            p(1) = 100
            If DirectCast(m_objTable, SolnoLio.cHistoryTable).DoneReadProcess() Then
                _NEXT_STATE()
            ElseIf DirectCast(m_objTable, SolnoLio.cHistoryTable).PCTableIndex <= pcIndex Then
                ' The next block is asked from the PC index its records leave: a block whose records
                ' did not move it on (no record indexes) would be asked again without end.
                Throw New IO.InvalidDataException("The block's records did not move the PC index on from " & pcIndex)
            Else
                _GET_NEXT_BLOCK()
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryTableManager", "ProcessReceivedBlockOfData", controllerNumber, 0, ex.ToString, 0, False)
            SetError(HistorErrors.HistoryTableBlockProcessingError)
            _ABORT_PROCESS()
        End Try
    End Sub

    ''' <summary>
    ''' Checked on every loop; the state stays WAIT_FOR_SAVING_DATA_TO_COMPLETE until the table
    ''' reports its saving done, and then END_OF_PROCESS saves and releases the mutex.
    ''' </summary>
    Private Sub WaitForSaveDataToFinish()
        If DirectCast(m_objTable, SolnoLio.cHistoryTable).DoneSavingData() Then
            _PROCESS_FINISHED()
        End If
    End Sub
#End Region
#Region "Process Relared Functions and Subs"
    Protected Overridable Sub SetReferenceToHistoryCommand()
        m_objController.SetReferenceToHistoryCommand(m_objTable, m_strRequestedHistoryTable)
    End Sub

    ''' <summary>
    ''' Chooses how an aborted read ends: rows already received are handed to the table's saving
    ''' first, otherwise the read ends directly. Every branch leads to END_OF_PROCESS, so the mutex
    ''' taken in SetTable is released.
    ''' </summary>
    Protected Overridable Sub HandleAbortState()

        If m_boolTableHasMoreThenOneRow Then
            _PROCESS_FINISHED()
        ElseIf SomeDataReceivedFromController() Then
            DirectCast(m_objTable, SolnoLio.cHistoryTable).StopProcess()
            _WAIT_FOR_SAVING_DATA_TO_COMPLETE()
        Else
            'only if in C:\ReadyNet\Cach folder not exist file for the requested table
            'that means that no data has being collected and we can start a new collect process. 
            If m_listObjErrors.Count = 0 Then
                ' _PROCESS_FINISHED runs right after this, so the state leaves this method as
                ' END_OF_PROCESS either way.
                _IDLE_STATE()
            End If
            _PROCESS_FINISHED()
        End If
        EventManagerObj.Raise_Event(clsEventsManager.Events.History_Table_Read_Finished)
    End Sub

    ''' <summary>
    ''' True only with history-database support and a table holding at least one row; any exception
    ''' counts as no data.
    ''' </summary>
    Private Function SomeDataReceivedFromController() As Boolean
        Try

            If Not m_objController.IsSupportHistoryDatabase Then
                Return False
            End If

            If (IsNothing(DirectCast(m_objTable, SolnoLio.cHistoryTable).TableDB)) Then
                Return False
            End If
            If (DirectCast(m_objTable, SolnoLio.cHistoryTable).TableDB.Rows.Count > 0) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Return False
        End Try
    End Function
#End Region
#Region "State Changing and Thread Running Functions"
    ''' <summary>
    ''' Starts the given work on a background thread, so a running read does not keep the process
    ''' alive; with AdvancedState set, the state first moves one step. The callers here pass False
    ''' and set the wait state themselves.
    ''' </summary>
    Protected Sub RunThread(ByVal ThreadSub As Threading.ThreadStart, Optional AdvancedState As Boolean = True)
        If AdvancedState Then _NEXT_STATE()
        Dim T As New Threading.Thread(ThreadSub)
        T.IsBackground = True
        T.Start()
    End Sub

    ''' <summary>
    ''' Adds one to the state, so it depends on the enum's numeric order, e.g.
    ''' READING_CONTROLLER_DB_PROPERTY_DONE (4) goes to ANALAYZE_DB_PROPERTY_DATA (5).
    ''' </summary>
    Protected Sub _NEXT_STATE()
        m_enumState += 1
    End Sub

    Protected Sub _LOAD_DATABASE()
        m_enumState = HistoryProcessStates.LOAD_DATABASE_TO_TABLE_OBJECT
    End Sub

    Protected Sub _READ_RELATED_TABLES()
        m_enumState = HistoryProcessStates.START_READ_CONTROLLER_HISTORY_RELATED_TABLE
    End Sub

    ''' <summary>
    ''' Only sets the flag; the state changes at the end of the next state-machine step.
    ''' </summary>
    Protected Sub _ABORT_PROCESS()
        m_boolAbortProcess = True
    End Sub

    Protected Sub _WAIT_FOR_READ_ACTION_TO_COMPLETE()
        m_enumState = HistoryProcessStates.WAIT_FOR_READ_ACTION_TO_COMPLETE
    End Sub

    Protected Sub _WAIT_FOR_SAVING_DATA_TO_COMPLETE()
        m_enumState = HistoryProcessStates.WAIT_FOR_SAVING_DATA_TO_COMPLETE
    End Sub

    Protected Sub _GET_NEXT_BLOCK()
        m_enumState = HistoryProcessStates.START_READ_CONTROLLER_HISTORY_TABLE_BLOCK
    End Sub

    Protected Sub _PROCESS_FINISHED()
        m_enumState = HistoryProcessStates.END_OF_PROCESS
    End Sub

    Protected Sub _START_PROCESS()
        m_enumState = HistoryProcessStates.START_PROCESS
    End Sub

    Protected Sub _IDLE_STATE()
        m_enumState = HistoryProcessStates.IDLE
    End Sub

    Protected Sub _SAVE_COLLECT_TO_FILES_STATE()
        m_enumState = HistoryProcessStates.SAVE_COLLECT_RESULTS_TO_FILES
    End Sub
#End Region
#Region "History Read Process States"
    ''' <summary>
    ''' The values give the step order for _NEXT_STATE, so renumbering changes every one-step move.
    ''' WAIT_FOR_READ_ACTION_TO_COMPLETE (3) sits between 2 and 4 but is never reached by adding
    ''' one, because steps set it directly.
    ''' </summary>
    Protected Enum HistoryProcessStates
        IDLE
        START_PROCESS
        START_READ_CONTROLLER_DB_PROPERTY = 2
        WAIT_FOR_READ_ACTION_TO_COMPLETE = 3
        READING_CONTROLLER_DB_PROPERTY_DONE = 4
        ANALAYZE_DB_PROPERTY_DATA = 5

        PREPARE_FOR_READ_HISTORY_TABLE = 6

        START_READ_CONTROLLER_HISTORY_RELATED_TABLE = 7
        READING_CONTROLLER_HISTORY_RELATED_TABLE_DONE = 8

        LOAD_DATABASE_TO_TABLE_OBJECT = 9

        START_READ_CONTROLLER_HISTORY_TABLE_BLOCK = 10
        READING_CONTROLLER_HISTORY_TABLE_BLOCK_DONE = 11
        WAIT_FOR_SAVING_DATA_TO_COMPLETE = 12

        END_OF_PROCESS = 13

        SAVE_COLLECT_RESULTS_TO_FILES = 14
        ABORT_HISTORY_READ_PROCESS = 15
        READ_OFFLINE_HISTORY_DATA = 16

    End Enum
#End Region
#Region "Error Handling for History Table Read"
    ''' <summary>
    ''' Records the state name at the time of the error, the code and the table name; HouseID takes
    ''' the cache object's CurrentTableIndex, and HouseName is set to an empty string when a
    ''' controller exists.
    ''' </summary>
    Protected Sub SetError(ByVal ErrorCode As HistorErrors, Optional ByVal ErrorDescription As String = "")
        Dim historyError As New HistoryErrorObject
        historyError.CollectState = m_enumState.ToString
        historyError.ErrorCode = ErrorCode
        If LoadedTableFilesDataMngObj IsNot Nothing Then
            historyError.HouseID = LoadedTableFilesDataMngObj.CurrentTableIndex
        End If
        If Me.m_objController IsNot Nothing Then
            historyError.HouseName = ""
        End If
        historyError.Table = m_strRequestedHistoryTable
        m_listObjErrors.Add(historyError)
    End Sub
#End Region

End Class
