' Base class for history tables that are read from a controller record by record. StartReadProcess
' raises a reading flag, and StopProcess clears it; InitializeTable hooks StopProcess to the event
' manager's application-end and abort events. While the flag is up or records are queued,
' DequeueData calls the subclass's AddReceivedRecordToDB, then calls RemoveRowsReadAgain and hands
' m_dtObjTableDB to the save delegate. In offline-save mode, each converted block's bytes and
' record count are accumulated in memory, written as a hex file plus a count file once reading is
' done, and loaded back by ReadDataFromOffline. CreateHistoryDBTable builds the table's columns
' from m_strListDBTableColumnsNames, which can first be extended in metadata order.
Imports DalnoMex

Partial Public MustInherit Class cHistoryTable
    Inherits cTable

    ''' <summary>
    ''' Fixed column names: CreateHistoryDBTable types RecordIndex as UInt32 and all others as
    ''' String, and ConvertDataFromStructureToDataTable removes RecordIndex before copying rows to
    ''' the grid.
    ''' </summary>
    Protected Const GrowthDayColumn As String = "GrowthDay"
    Protected Const RecordIndex As String = "RecordIndex"

    Protected m_objHistoryRecord As Object
    Protected m_objQueueRecord As Object
    Protected m_objTableRecordToAdd As DataRow
    Protected m_dtObjTableDB As DataTable
    Protected m_strTableSignature As String
    Protected m_intCurrentPCIndex As Long
    Protected m_intTotalNofRecordsToComplete As Integer
    Protected m_intTotalNofRecords As Integer = 0
    Protected m_intNofRecordsInBlockSizeInBytes As Integer
    Protected m_intNofRecordsInBlock As Integer
    Protected m_intHistoryIndex As Integer
    Protected m_intCurrentControllerIndex As Long
    ''' <summary>
    ''' Raised by StartReadProcess and cleared by StopProcess; DoneReadProcess returns its negation,
    ''' and DequeueData keeps looping while it is True.
    ''' </summary>
    Protected m_boolReadingInProcess As Boolean = False
    Protected m_actionObjSaveHistoryTableDatabase As Action(Of DataTable)
    Protected m_boolLogReadHistory As Boolean = False
    Protected m_boolIsBreeder As Boolean = False
    ''' <summary>
    ''' Starts with the two fixed columns, and OrganizeColumnsFromMDT only appends, so metadata
    ''' columns always come after GrowthDay and RecordIndex.
    ''' </summary>
    Protected m_strListDBTableColumnsNames As New List(Of String)({GrowthDayColumn, RecordIndex})
    Protected m_objRecordsQueue As Queue(Of Object)

    ''' <summary>
    ''' Set at the start of DequeueData and cleared when it finishes or fails; DoneSavingData
    ''' reports False while it is set.
    ''' </summary>
    Protected m_boolDequeueThreadIsRunning As Boolean = False

    Protected m_intListAddedIndexes As New List(Of Object)
    Protected m_intControllerIndexAtFirstBufferEntry As Integer = 0
    Protected m_intCalcGrowthDayAtControllerBufferFirstEntry As Integer = 0

    Protected m_boolIsColumnOrderSetByMetadata As Boolean = False
    Protected m_strListOrganiseColumnsToIgnore As New List(Of String)
    Protected m_objPropertyTable As HistoryPropertyBaseTable
    Protected m_boolControllerBufferSpin As Boolean

    Protected MustOverride Sub AddReceivedRecordToDB()

#Region "Properties"
    Public ReadOnly Property PropertyTable As Object
        Get
            Return m_objPropertyTable
        End Get
    End Property

    ''' <summary>
    ''' The total number of rows that need to d/l from the controller till the end of the read process.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TotalNofRecordsToComplete() As Integer
        Get
            Return m_intTotalNofRecordsToComplete
        End Get
        Set(ByVal value As Integer)
            m_intTotalNofRecordsToComplete = value
        End Set
    End Property

    Public ReadOnly Property AddedIndexes() As List(Of Object)
        Get
            Return m_intListAddedIndexes
        End Get
    End Property

    Public ReadOnly Property DequeueThreadIsRunning() As Boolean
        Get
            Return m_boolDequeueThreadIsRunning
        End Get
    End Property

    Public Property SaveHistoryTableDatabaseFunction() As Action(Of DataTable)
        Get
            Return m_actionObjSaveHistoryTableDatabase
        End Get
        Set(ByVal value As Action(Of DataTable))
            m_actionObjSaveHistoryTableDatabase = value
        End Set
    End Property

    Public Overridable ReadOnly Property TableSignature() As String
        Get
            Return ""
        End Get
    End Property

    Public Overridable Property CurrentControllerTableIndex As Long
        Get
            Return m_intCurrentControllerIndex
        End Get
        Set(ByVal value As Long)
            m_intCurrentControllerIndex = value
        End Set
    End Property

    Public Overridable Property PCTableIndex As Long
        Get
            Return m_intCurrentPCIndex
        End Get
        Set(ByVal value As Long)
            ' The stored index is one less than the value set, so setting 10 makes the getter
            ' return 9.
            m_intCurrentPCIndex = value - 1
        End Set
    End Property

    Public Overridable Property TableDB() As DataTable

        Get
            Return m_dtObjTableDB
        End Get

        Set(ByVal value As DataTable)
            ' A Nothing table or one with no columns is ignored, and the previous table is kept.
            If value IsNot Nothing Then
                If value.Columns.Count > 0 Then
                    ' The old table is disposed before the new one replaces it.
                    Utilities.DisposeObject(m_dtObjTableDB)
                    m_dtObjTableDB = value

                    ' For "History Setup" the table is only stored, and the PC index is left
                    ' unchanged.
                    If m_dtObjTableDB.TableName = "History Setup" Then Exit Property

                    If m_dtObjTableDB.Rows.Count > 0 Then
                        ' A non-empty "History View" loaded while buffer spin is set resumes from
                        ' its last row. If the last row's RecordIndex is 250, m_intCurrentPCIndex
                        ' becomes 250, with no minus one as in PCTableIndex.
                        If m_dtObjTableDB.TableName = "History View" And m_boolControllerBufferSpin = True Then
                            m_intCurrentPCIndex = CLng(m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count - 1).Item(RecordIndex))
                        End If
                    End If
                End If
            End If
        End Set

    End Property

    Public Property LogReadHistory As Boolean
        Get
            Return m_boolLogReadHistory
        End Get
        Set(ByVal value As Boolean)
            m_boolLogReadHistory = value
        End Set
    End Property

    Public Property IsBreeder As Boolean
        Get
            Return m_boolIsBreeder
        End Get
        Set(ByVal value As Boolean)
            m_boolIsBreeder = value
        End Set
    End Property

    Public Overridable ReadOnly Property SaveRelatedTableToDB As Boolean
        Get
            Return False
        End Get
    End Property

    Public Overridable ReadOnly Property RelatedTableDBTableNames() As List(Of String)
        Get
            Return Nothing
        End Get
    End Property

    Protected ReadOnly Property OfflineBlocksFileName As String
        Get
            ' For controller 3 and command 12 this gives "3\12_blocks.hex" under
            ' modConsts.OfflineFolder. The file holds the record count written by
            ' SaveHistoryDataToOfflineIfRequired.
            Return String.Format("{0}{1}\{2}_blocks.hex", modConsts.OfflineFolder, m_intControllerID, m_intTableCommandID)
        End Get
    End Property

    Public Property boolIsBreeder As Object

#End Region

    Public Overridable Sub LoadAlarmsFile(ByVal SelectedLanguage As Lang, ByVal FullFileName As String)

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Each initialization starts a new offline byte buffer with a record count of zero.
        ClearOfflineMembers()

        ' Remove_Handler detaches these same two handlers, and Dispose calls it.
        AddHandler _EventManager.ApplicationEndRequest, AddressOf StopProcess
        AddHandler _EventManager.AbortCollectingProcess, AddressOf StopProcess

    End Sub

    Public Sub New()
        m_objRecordsQueue = New Queue(Of Object)
        m_intCurrentPCIndex = 0
    End Sub

#Region "History Table Command"

    Public Sub StartReadProcess()
        Utilities.WriteLoggerFile("cHistoryTable", "StartReadProcess", m_intControllerID, m_intTableCommandID, "START READ PROCESS", 0, m_boolLogReadHistory, False, "", False, m_boolLogReadHistory, "")
        m_boolReadingInProcess = True
    End Sub

    Public Function DoneReadProcess() As Boolean
        If m_boolReadingInProcess = False Then Return True
        Return False
    End Function

    Public Function DoneSavingData() As Boolean
        If m_boolDequeueThreadIsRunning Then Return False
        Return True
    End Function

    Public Sub ProcessReceivedBlockOfData()
        ' When reading has ended, the call writes the accumulated offline data to disk instead of
        ' converting a block.
        If DoneReadProcess() Then
            SaveHistoryDataToOfflineIfRequired()
            Exit Sub
        End If
        Utilities.WriteLoggerFile("cHistoryTable", "ProcessReceivedBlockOfData", m_intControllerID, m_intTableCommandID, "C O N V E R T   the received block from bytes array to datatable format", 0, m_boolLogReadHistory, False, "", False, False, "")
        Try
            CopyData(DataDirection.FromBytesToDataTable)
            ' The block converted by CopyData is appended to the offline buffer only when
            ' SaveDataToOfflineIfRequired's conditions hold.
            SaveDataToOfflineIfRequired(conv_buf)
        Catch exp As Exception
            ' The rethrown exception carries the original's full ToString text as its message.
            Throw New Exception(exp.ToString)
        Finally

        End Try
    End Sub

#End Region

#Region "Offline"

    ''' <summary>
    ''' Added data buffer to the offline data buffer.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_lstOfflineDataBuffer As List(Of Byte)

    ''' <summary>
    ''' Number of records in the offline data.
    ''' </summary>
    ''' <remarks></remarks>
    Private m_intNumOfOfflineRecords As Integer

    ''' <summary>
    ''' Clear the offline members.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub ClearOfflineMembers()
        m_intNumOfOfflineRecords = 0
        m_lstOfflineDataBuffer = New List(Of Byte)
    End Sub

    ''' <summary>
    ''' Saves data to offline buffer.
    ''' </summary>
    ''' <param name="data_buffer">The data to add.</param>
    ''' <remarks></remarks>
    Protected Overrides Sub SaveDataToOfflineIfRequired(ByVal data_buffer() As Byte)
        Try
            If IsSaveToOffline = True AndAlso IsOfflineMode = False Then
                ' Only the first m_intHistoryIndex bytes are kept, or the whole buffer if it is
                ' shorter. If m_intHistoryIndex is 0, no bytes are added, but the record count
                ' still grows.
                m_lstOfflineDataBuffer.AddRange(data_buffer.Take(m_intHistoryIndex))

                ' Two blocks of 20 records each leave 40 here, and that number is what goes into
                ' the blocks file.
                m_intNumOfOfflineRecords += m_intNofRecordsInBlock
            End If
        Catch ex As Exception
            ' Failures are only logged, so the read goes on without the block being kept offline.
            Utilities.WriteErrorToFile("cHistoryTable", "SaveDataToOfflineIfRequired", m_intControllerID, TableCmd, "Failed to save data to offline: " & ex.ToString, 0, False, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Saved the data from offline buffer to the data file.
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub SaveHistoryDataToOfflineIfRequired()
        Try
            If IsSaveToOffline = True AndAlso IsOfflineMode = False Then
                Dim String_data_buffer As String
                Dim strFileName As String

                ' The whole accumulated buffer is written as one hex string.
                String_data_buffer = Utilities.BytesToHex(m_lstOfflineDataBuffer.ToArray)

                strFileName = Me.OfflineDataFileName

                Utilities.CreateDirectory(IO.Path.GetDirectoryName(strFileName))

                ' WriteAllText overwrites any earlier offline file for this table.
                IO.File.WriteAllText(strFileName, String_data_buffer)

                'Save num of blocks
                IO.File.WriteAllText(OfflineBlocksFileName, CStr(m_intNumOfOfflineRecords))
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cHistoryTable", "SaveHistoryDataToOfflineIfRequired", m_intControllerID, TableCmd, "Failed to save history data to offline: " & ex.ToString, 0, False, "", Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Read data from offline file.
    ''' </summary>
    ''' <param name="data_buffer">The data buffer filled with offline records.</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overrides Function ReadDataFromOffline(ByRef data_buffer As Byte()) As Boolean
        Try
            ' Both files must exist; if either is missing, the error is logged and False is
            ' returned with data_buffer unchanged.
            If IO.File.Exists(OfflineDataFileName) AndAlso IO.File.Exists(OfflineBlocksFileName) Then

                Dim strBlocks As String

                Dim strBuff As String
                strBuff = IO.File.ReadAllText(OfflineDataFileName)

                data_buffer = Utilities.HexToBytes(strBuff)

                strBlocks = IO.File.ReadAllText(OfflineBlocksFileName)

                ' The saved total record count (40 in the two-block example) becomes
                ' m_intNofRecordsInBlock. A non-numeric file makes Parse throw, and the catch
                ' returns False after data_buffer has already been replaced.
                m_intNofRecordsInBlock = Integer.Parse(strBlocks)

                Return True
            Else
                Utilities.WriteErrorToFile("cTable", "ReadFromOffline", m_intControllerID, m_intTableCommandID, "Can't find offline data file.", 0, False, "", Nothing)
                Return False
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cTable", "ReadFromOffline", m_intControllerID, m_intTableCommandID, "Failed to read offline table from file: " & ex.Message, 0, False, "", Nothing)
            Return False
        End Try
    End Function


#End Region

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' The column is removed from the stored table itself, so it is gone from TableDB
        ' afterwards too.
        If m_dtObjTableDB.Columns.Contains(RecordIndex) Then m_dtObjTableDB.Columns.Remove(RecordIndex)
        dg_table.CopyOverRows(m_dtObjTableDB)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 1
    End Sub


    Public Overridable Sub LoadRelatedTableData()
    End Sub

    Public Overridable Function VerifyRelatedTableData(ByVal RelatedTableData As Object, Optional RelatedTableSavedData As DataTable = Nothing) As Boolean
        ' By default any related data is accepted.
        Return True
    End Function

    Public Sub StopProcess()
        m_boolReadingInProcess = False
    End Sub

    ''' <summary>
    ''' Create DB table for the history/log table (transfers current history data only)
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub CreateHistoryDBTable()

        'Order the columns per metadata
        If m_boolIsColumnOrderSetByMetadata Then OrganizeColumnsFromMDT()

        Utilities.WriteLoggerFile("cHistoryTable", "CreateHistoryDBTable", m_intControllerID, m_intTableCommandID, "clear table DB and and build it column structure", 0, m_boolLogReadHistory, False, "", False, False, "")
        ' A fresh, empty table replaces the current one, so earlier rows are dropped.
        m_dtObjTableDB = New DataTable(m_strTableName)
        Dim ColType As Type

        For Each colName As String In m_strListDBTableColumnsNames
            ' Every column is a String except RecordIndex, which is a UInt32.
            ColType = Type.GetType("System.String")
            If colName = RecordIndex Then
                ColType = Type.GetType("System.UInt32")
            End If
            Dim fieldIndex2 As New DataColumn(colName, ColType)
            ' Adding a name that is already present throws; the error is logged, that column is
            ' skipped, and the remaining names are still added.
            Try
                m_dtObjTableDB.Columns.Add(fieldIndex2)
            Catch ex As Exception
                Utilities.WriteErrorToFile("cHistoryTable", "CreateHistoryDBTable", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Call the delegate sub in order to save the complete db to the disk
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub SaveHistoryTableDatabase()
        Utilities.WriteLoggerFile("cHistoryTable", "SaveHistoryTableDatabase", m_intControllerID, m_intTableCommandID, "Call the delegate sub in order to save the complete db to the disk", 0, m_boolLogReadHistory, False, "", False, False, "")
        Try
            ' With no delegate assigned, nothing is saved. Exceptions from the delegate propagate,
            ' and DequeueData's catch handles them.
            If m_actionObjSaveHistoryTableDatabase IsNot Nothing Then m_actionObjSaveHistoryTableDatabase(m_dtObjTableDB)
        Catch exp As Exception
            Throw
        End Try
    End Sub

    Protected Overridable Function AllRecordsReceived() As Boolean
        ' True only when the remaining count is zero after CalculatedRecords has run.
        Call CalculatedRecords()
        If m_intTotalNofRecordsToComplete = 0 Then Return True
        Return False
    End Function

    Private Sub OrganizeColumnsFromMDT()
        Utilities.WriteLoggerFile("cHistoryTable", "OrganizeColumnsFromMDT", m_intControllerID, m_intTableCommandID, "Organize DB Table by metadata order", 0, m_boolLogReadHistory, False, "", False, False, "")
        ' Declared as Object, so Add and the loop below are late-bound. The list keeps names
        ' ordered by FromCol: FromCol 5 "X_B" and FromCol 2 "X_A" are appended as "A", then "B".
        Dim srtList As Object = New SortedList(Of Integer, String)
        For Each Row As DataRow In MetadataTable.Rows
            Dim columnIndex As String = Row("FieldName").ToString
            If String.IsNullOrEmpty(columnIndex) Then Continue For
            ' Removes the first "_" segment together with its "_". For
            ' example, "T_Temp_Avg" becomes "Temp_Avg". A non-empty FieldName without "_" throws
            ' here, outside the Try.
            columnIndex = columnIndex.Remove(0, columnIndex.Split("_"c)(0).Length + 1)
            ' The name is upper-cased before the lookup, so ignore entries only match if they are
            ' stored in upper case.
            If m_strListOrganiseColumnsToIgnore.Contains(columnIndex.ToUpper) Then Continue For

            Try
                ' A duplicate FromCol key, or one that can't become an Integer, throws; the error
                ' is logged and that field is left out.
                srtList.Add(Row("FromCol"), columnIndex)
            Catch ex As Exception
                Utilities.WriteErrorToFile("DequeueData", Me.GetType.Name, Nothing, Nothing, ex.ToString, 0, False, "", Nothing)
            End Try
        Next
        For Each pair As KeyValuePair(Of Integer, String) In srtList
            ' Names are appended without clearing the list first, so calling this again adds them
            ' again.
            m_strListDBTableColumnsNames.Add(pair.Value)
        Next
    End Sub

    Public Sub DequeueData()
        ' The flag is set before taking the lock, so DoneSavingData already returns False while
        ' this call waits for another DequeueData to finish.
        If m_boolDequeueThreadIsRunning = False Then
            m_boolDequeueThreadIsRunning = True
        End If

        ' Locking the instance means concurrent DequeueData calls run one after another.
        SyncLock Me

            Try
                ' The queue count converts to Boolean, true when non-zero. The loop therefore runs
                ' until reading has stopped and the queue is empty, sleeping 1 ms per pass.
                While m_boolReadingInProcess Or (m_objRecordsQueue.Count)
                    If (m_objRecordsQueue.Count > 0) Then
                        AddReceivedRecordToDB()
                    End If
                    System.Threading.Thread.Sleep(1)
                End While
                ' Rows are filtered only after the loop ends, so the save gets the finished table.
                RemoveRowsReadAgain()
                SaveHistoryTableDatabase()

                m_boolDequeueThreadIsRunning = False
            Catch ex As Exception
                ' On any failure, the queued records are discarded and the flag is cleared, so
                ' DoneSavingData returns True even though no save took place.
                If (m_objRecordsQueue IsNot Nothing) Then
                    m_objRecordsQueue.Clear()
                End If

                Utilities.WriteErrorToFile("DequeueData", Me.GetType.Name, Nothing, Nothing, ex.ToString, 0, False, "", Nothing)
                m_boolDequeueThreadIsRunning = False
            End Try


        End SyncLock
    End Sub

    ''' <summary>
    ''' Does nothing here, so ProcessReceivedBlockOfData converts a block only in subclasses that
    ''' override it.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    Public Overrides Sub Remove_Handler()
        Try
            RemoveHandler _EventManager.ApplicationEndRequest, AddressOf StopProcess
            RemoveHandler _EventManager.AbortCollectingProcess, AddressOf StopProcess
        Catch ex As Exception

        End Try
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The base disposal runs first, then the event handlers are removed and the lists are
        ' cleared; any exception from these steps is swallowed.
        MyBase.Dispose(disposing)

        Remove_Handler()

        Try
            Utilities.DisposeObject(m_actionObjSaveHistoryTableDatabase)

            m_strListDBTableColumnsNames.Clear()
            Utilities.DisposeObject(m_strListDBTableColumnsNames)

            m_objRecordsQueue.Clear()
            Utilities.DisposeObject(m_objRecordsQueue)

            m_intListAddedIndexes.Clear()
            Utilities.DisposeObject(m_intListAddedIndexes)
        Catch ex As Exception

        End Try
    End Sub

End Class
