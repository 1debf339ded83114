' Turns scale history blocks received from the controller into rows of a per-scale history table,
' keeping a daily weight gain for each scale slot. CopyData reads each record of a block from
' conv_buf into a ScaleHistoryRecordData, works out each slot's gain against the last weight
' remembered for that slot, and queues the record. AddReceivedRecordToDB later dequeues one record
' at a time and writes its values into the DataTable under columns named from slot and field.
' Assigning a table with rows to TableDB reloads the remembered weights from its last row, adds
' missing Weight columns and can recompute gains. InitializeTable and each of these steps branch
' on MemoryVersion below 23, which selects the older five-slot layout, or on the newer nine-slot
' layout.
Imports DalnoMex

Public Class HistoryScales
    Inherits cPlatinumProHistoryTable
#Region " Members "
    'The Scale data types
    Private Enum FemaleMaleTypes
        ''' <summary>
        ''' Slot numbering for the newer layout when the mode is neither Sexed nor Male_Female. Each
        ''' member has the same number as the ScalesTypesNew member in its place, so the two enums
        ''' index the same array positions and differ only in the names they give columns.
        ''' </summary>
        Female1 = 0
        Male1
        Female2
        Male2
        Female3
        Male3
        Female4
        Male4
        Common
        TotalScales
    End Enum

    ''' <summary>
    ''' Slot numbering for memory versions below 23: four scale slots plus Common, so TotalScales is
    ''' 5 and arrays built with TotalScales - 1 have indices 0 to 4.
    ''' </summary>
    Private Enum ScalesTypes
        Scale1Female1 = 0
        Scale2Male1
        Female2
        Male2
        Common
        TotalScales
    End Enum
    ''' <summary>
    ''' Slot numbering for memory version 23 and above, whose names are used for columns in Sexed
    ''' and Male_Female modes; eight scale slots plus Common give TotalScales = 9.
    ''' </summary>
    Private Enum ScalesTypesNew
        Scale1Female1 = 0
        Scale2Male1
        Female2
        Male2
        Female3
        Male3
        Female4
        Male4
        Common
        TotalScales
    End Enum

    'The structure that represent the total history record that is received from controller
    Private Structure ScaleHistoryRecordData
        ''' <summary>
        ''' One decoded history record: the growth day, the controller's record index and, per slot,
        ''' the raw scale values and the daily gain worked out from them.
        ''' </summary>
        Public GrowthDay As Int16
        Public RecordIndex As UShort
        Public DailyGain() As Single
        Public ControllerScaleData() As ControllerScaleHistoryData

        ''' <summary>
        ''' VB array bounds are upper indices, so NofScales = 4 gives five entries (0 to 4) and
        ''' NofScales = 8 gives nine; callers pass TotalScales - 1 for that reason.
        ''' </summary>
        Public Sub New(ByVal NofScales As Integer)
            DailyGain = New Single(NofScales) {}
            ControllerScaleData = New ControllerScaleHistoryData(NofScales) {}
        End Sub

        ''' <summary>
        ''' Stores the gain for one slot. Slots it is never called for keep the default 0, which is
        ''' what the first record and zero-weight readings leave behind.
        ''' </summary>
        Public Sub UpdateDailyGain(ByVal Scale As Integer, ByVal DailyGain As Single)
            Me.DailyGain(Scale) = DailyGain
        End Sub
    End Structure

    'The structure that represent the Controller scale history record from controller
    Private Structure ControllerScaleHistoryData
        ''' <summary>
        ''' The six UShort values of one slot. GetScaleData reads them in this declaration order, so
        ''' the order here must match the order in the buffer.
        ''' </summary>
        Public Type As UShort
        Public CV As UShort
        Public Uniformity As UShort
        Public NumOfWeights As UShort
        Public StandardDev As UShort
        Public Weight As UShort
    End Structure

    ''' <summary>
    ''' Last per-scale slot that the older daily-gain column check walks before it handles Common:
    ''' Scale2Male1, or Male2 in Male_Female mode; set in InitializeTable.
    ''' </summary>
    Private m_enumToScale As ScalesTypes
    ''' <summary>
    ''' Same bound for the newer layout: Male2, or Male4 in Male_Female mode.
    ''' </summary>
    Private m_enumToScaleNew As ScalesTypesNew
    'The array of the latest weights received function of the scale replacement time
    Dim m_ListSngLastWeightValue(4) As Single
    ''' <summary>
    ''' Nine-entry counterpart (indices 0 to 8) for the newer layout. Both arrays keep raw weights
    ''' between CopyData calls, so gains chain across blocks and across a table reload that seeds
    ''' them.
    ''' </summary>
    Dim m_ListSngLastWeightValueNew(8) As Single
    Private m_listStrMultiLanguageFileColumnsKey As New List(Of String)({"ScaleHistoryColumnsHeader_Sexed", "ScaleHistoryColumnsHeader_Mixed", "ScaleHistoryColumnsHeader_Female", "ScaleHistoryColumnsHeader_Male"})

    ''' <summary>
    ''' Total column count per scale mode, filled by InitializeTable. SetRowsAndColsNum indexes it
    ''' by the numeric value of m_enumScaleMode, so entry n must belong to the mode whose value is
    ''' n.
    ''' </summary>
    Private m_listIntNOFColumnsPerScaleMode As New List(Of Integer)

    ''' <summary>
    ''' Column-name pattern used with (slot name, field, "_"), so slot Female2 and field CV give
    ''' "Female2_CV".
    ''' </summary>
    Const recordFormat As String = "{0}{2}{1}"
#End Region

    ''' <summary>
    ''' Assigning a table with rows also reloads the remembered weights and checks the Weight
    ''' columns. A null or empty table is stored without that step, since the check reads the last
    ''' row.
    ''' </summary>
    Public Overrides Property TableDB As DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(ByVal value As DataTable)
            MyBase.TableDB = value
            If value IsNot Nothing AndAlso value.Rows.Count <> 0 Then
                CheckAndAddDailyGainColumns()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The command id is also passed with every error this class writes to file.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_intTableCommandID = 96
    End Sub

    ''' <summary>
    ''' Picks the layout from MemoryVersion, builds a template record only to measure struct_size
    ''' and the record size, then creates the history table. The column counts added here are read
    ''' back by SetRowsAndColsNum.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Older layout: two entries in the column-count list and a five-slot template record.
        If MemoryVersion < 23 Then
            m_enumToScale = ScalesTypes.Scale2Male1
            If m_enumScaleMode = ScaleMode.Male_Female Then
                m_enumToScale = ScalesTypes.Male2
            End If
            m_listIntNOFColumnsPerScaleMode.Add(19)
            m_listIntNOFColumnsPerScaleMode.Add(31)
            m_objHistoryRecord = New ScaleHistoryRecordData(ScalesTypes.TotalScales - 1)
        Else

            m_enumToScaleNew = ScalesTypesNew.Male2
            If m_enumScaleMode = ScaleMode.Male_Female Then
                m_enumToScaleNew = ScalesTypesNew.Male4
            End If
            ' Newer layout: four column counts (31, 55, 31, 31) added in mode order.
            m_listIntNOFColumnsPerScaleMode.Add(31)
            m_listIntNOFColumnsPerScaleMode.Add(55)
            m_listIntNOFColumnsPerScaleMode.Add(31)
            m_listIntNOFColumnsPerScaleMode.Add(31)
            ' Both branches size the template to nine slots, because FemaleMaleTypes.TotalScales
            ' and ScalesTypesNew.TotalScales are both 9.
            Select Case m_enumScaleMode
                Case ScaleMode.Sexed, ScaleMode.Male_Female
                    m_objHistoryRecord = New ScaleHistoryRecordData(FemaleMaleTypes.TotalScales - 1)
                Case Else
                    m_objHistoryRecord = New ScaleHistoryRecordData(ScalesTypesNew.TotalScales - 1)
            End Select
        End If

        ' The record size comes from this template, so it must already be built for the active
        ' layout.
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        m_strTableName = "Scale History"
        select_last_row = True
        m_boolIsColumnOrderSetByMetadata = True
        ' GrowthDay is kept out of column reorganising.
        m_strListOrganiseColumnsToIgnore.AddRange({"GROWTHDAY"})
        m_intRecordSize = struct_size
        ' The template has served its purpose once its size is taken, and is disposed before the
        ' table is created.
        Utilities.DisposeObject(m_objHistoryRecord)
        CreateHistoryDBTable()
    End Sub

    ''' <summary>
    ''' Decodes one received block by memory version; both paths leave m_intHistoryIndex at the
    ''' offset just past the last record read.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If MemoryVersion < 23 Then
            CopyData_1(data_direction)
        Else
            CopyData_2(data_direction)
        End If

    End Sub

    ''' <summary>
    ''' Decodes m_intNofRecordsInBlock records of the older layout from conv_buf. startIndex is the
    ''' running offset shared by the converter calls and GetScaleData, so the read order below is
    ''' the buffer layout: GrowthDay, RecordIndex, then six values per slot.
    ''' </summary>
    Public Sub CopyData_1(ByVal data_direction As DataDirection)

        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim startIndex As Integer = 1
        Dim ControllerScale As ScalesTypes

        For records_index As Integer = 0 To m_intNofRecordsInBlock - 1


            ' A decoding failure is logged and the loop goes on; the partly filled record is still
            ' queued below.
            Try
                m_objHistoryRecord = New ScaleHistoryRecordData(ScalesTypes.TotalScales - 1)
                Dim tempControllerScaleData As ControllerScaleHistoryData
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, startIndex)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, startIndex)
                ' Visits slots 0 to 4. In Sexed mode, after Scale2Male1 the offset skips two slot
                ' blocks and index is set to Male2, so Next goes straight to Common: slots 0, 1
                ' and 4 are read and Female2 and Male2 keep default values.
                For index As ScalesTypes = ScalesTypes.Scale1Female1 To ScalesTypes.TotalScales - 1
                    ControllerScale = index
                    tempControllerScaleData = m_objHistoryRecord.ControllerScaleData(ControllerScale)
                    GetScaleData(tempControllerScaleData, startIndex)
                    m_objHistoryRecord.ControllerScaleData(ControllerScale) = tempControllerScaleData
                    ' Runs after the slot is stored back, because the gain reads the weight from
                    ' m_objHistoryRecord.
                    CalculateDailyGain(index)
                    If m_enumScaleMode = ScaleMode.Sexed And index = ScalesTypes.Scale2Male1 Then
                        Dim currentStartIndex As Integer = startIndex
                        ' The skip equals two slot structures, the size of the two unread slots.
                        startIndex = currentStartIndex + (Utilities.sizeof(m_objHistoryRecord.ControllerScaleData(index)) * 2)
                        index = ScalesTypes.Male2
                    End If
                Next
            Catch ex As Exception
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try
            ' A queueing failure ends the block: the record is disposed, the error logged and
            ' rethrown, so later records are not decoded.
            Try
                ' Holds the record index of the record being queued; after the block it holds the
                ' last one's.
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Catch ex As Exception
                Utilities.DisposeObject(m_objHistoryRecord)
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
                Throw New Exception(ex.ToString)
            End Try
            Utilities.DisposeObject(m_objHistoryRecord)
        Next

        ' Tells the caller where decoding stopped in conv_buf.
        m_intHistoryIndex = startIndex

    End Sub

    ''' <summary>
    ''' Decodes records of the newer layout. Every record has nine slot blocks in every mode; the
    ''' mode only picks which enum types the loop variable, and both loops visit indices 0 to 8.
    ''' </summary>
    Public Sub CopyData_2(ByVal data_direction As DataDirection)

        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim startIndex As Integer = 1
        Dim ControllerScaleNew As ScalesTypesNew
        Dim ControllerFemaleMale As FemaleMaleTypes

        For records_index As Integer = 0 To m_intNofRecordsInBlock - 1

            ' Same per-record steps, error logging and queueing as CopyData_1; only the slot walk
            ' differs.
            Try
                ' The record always has nine slots here, matching the nine slot blocks read per
                ' record.
                m_objHistoryRecord = New ScaleHistoryRecordData(ScalesTypesNew.TotalScales - 1)
                Dim tempControllerScaleData As ControllerScaleHistoryData
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, startIndex)
                Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, startIndex)

                Select Case m_enumScaleMode
                    Case ScaleMode.Sexed, ScaleMode.Male_Female
                        For index As ScalesTypesNew = ScalesTypesNew.Scale1Female1 To ScalesTypesNew.TotalScales - 1
                            ControllerScaleNew = index
                            tempControllerScaleData = m_objHistoryRecord.ControllerScaleData(ControllerScaleNew)
                            GetScaleData(tempControllerScaleData, startIndex)
                            m_objHistoryRecord.ControllerScaleData(ControllerScaleNew) = tempControllerScaleData
                            CalculateDailyGain2(index)
                        Next
                    Case Else
                        For index As FemaleMaleTypes = FemaleMaleTypes.Female1 To FemaleMaleTypes.TotalScales - 1
                            ControllerFemaleMale = index
                            tempControllerScaleData = m_objHistoryRecord.ControllerScaleData(ControllerFemaleMale)
                            GetScaleData(tempControllerScaleData, startIndex)
                            m_objHistoryRecord.ControllerScaleData(ControllerFemaleMale) = tempControllerScaleData
                            ' The FemaleMaleTypes value converts to ScalesTypesNew by number, so
                            ' the gain lands at the same array position as in the other branch.
                            CalculateDailyGain2(index)
                        Next
                End Select
            Catch ex As Exception
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try

            Try
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Catch ex As Exception
                Utilities.DisposeObject(m_objHistoryRecord)
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
                Throw New Exception(ex.ToString)
            End Try

            Utilities.DisposeObject(m_objHistoryRecord)
        Next

        m_intHistoryIndex = startIndex

    End Sub

    ''' <summary>
    ''' Reads one slot's six values in declaration order, advancing the caller's offset through the
    ''' ByRef index. It always reads from the buffer, whatever direction CopyData was given. A
    ''' failure is logged and swallowed, leaving the fields read so far and the offset where reading
    ''' stopped.
    ''' </summary>
    Private Sub GetScaleData(ByRef OutputRecordData As ControllerScaleHistoryData, ByRef index As Integer)

        Try

            Utilities.ElementConverterA(conv_buf, OutputRecordData.Type, DataDirection.FromBufferToVariable, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.CV, DataDirection.FromBufferToVariable, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.Uniformity, DataDirection.FromBufferToVariable, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.NumOfWeights, DataDirection.FromBufferToVariable, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.StandardDev, DataDirection.FromBufferToVariable, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.Weight, DataDirection.FromBufferToVariable, index)

        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub

#Region " Table Functions "
    ''' <summary>
    ''' Column count comes from the list built in InitializeTable; row count is the stored table's
    ''' current size.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = m_listIntNOFColumnsPerScaleMode(m_enumScaleMode)
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
    End Sub

    ''' <summary>
    ''' Works on a copy so RecordIndex can be left out of the grid while the stored table keeps it.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Dim dt As DataTable = m_dtObjTableDB.Copy
        dt.Columns.Remove("RecordIndex")
        dg_table.CopyOverRows(dt)
    End Sub
#End Region

#Region " Add Record To Table "
    ''' <summary>
    ''' Each call removes one record from m_objRecordsQueue and adds one row.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()

        If MemoryVersion < 23 Then
            AddReceivedRecordToDB_1()
        Else
            AddReceivedRecordToDB_2()
        End If

    End Sub

    ''' <summary>
    ''' Builds one row from the oldest queued record in the older layout. Each value goes into its
    ''' "&lt;slot&gt;_&lt;field&gt;" column only when that column exists, so slots a mode's table
    ''' lacks are simply left out.
    ''' </summary>
    Protected Sub AddReceivedRecordToDB_1()

        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' The record index is also collected in m_intListAddedIndexes.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))


        ' Weight-type values show three decimals, or two when the unit is US pounds.
        Dim string_format As String = "{0:0.000}"

        If weight_unit = WeightUnits.US_Lb Then
            string_format = "{0:0.00}"
        End If

        ' Declared As Object, so the field reads below are late bound.
        Dim my_temp_scale_data As Object
        Dim col_name As String

        For represent_scale As ScalesTypes = ScalesTypes.Scale1Female1 To ScalesTypes.Common
            my_temp_scale_data = m_objQueueRecord.ControllerScaleData(represent_scale)

            col_name = String.Format(recordFormat, represent_scale.ToString(), "CV", "_")
            If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.CV
            End If

            col_name = String.Format(recordFormat, represent_scale.ToString(), "Uniformity", "_")
            If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.Uniformity
            End If

            col_name = String.Format(recordFormat, represent_scale.ToString(), "NumOfWeights", "_")
            If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.NumOfWeights
            End If

            col_name = String.Format(recordFormat, represent_scale.ToString(), "StandardDev", "_")
            If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                ' StandardDev, Weight and DailyGain are divided by 1000 and converted for display;
                ' a raw Weight of 2345 becomes 2.345 before WeightToViewNoFormat, and the result
                ' is formatted with string_format.
                m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(my_temp_scale_data.StandardDev / 1000))
            End If

            col_name = String.Format(recordFormat, represent_scale.ToString(), "Weight", "_")
            If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(my_temp_scale_data.Weight / 1000))
            End If

            col_name = String.Format(recordFormat, represent_scale.ToString(), "DailyGain", "_")
            If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(m_objQueueRecord.DailyGain(represent_scale) / 1000))
            End If

            ' Same Sexed skip as in CopyData_1: after Scale2Male1 the loop jumps to Common, so the
            ' Female2 and Male2 columns get no values.
            If m_enumScaleMode = ScaleMode.Sexed And represent_scale = ScalesTypes.Scale2Male1 Then
                represent_scale = ScalesTypes.Male2
            End If
        Next

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub

    ''' <summary>
    ''' Newer-layout counterpart, always using three decimals. Sexed and Male_Female fill all nine
    ''' slots under ScalesTypesNew names; One_Scale_8_Weights and Mix use FemaleMaleTypes names and
    ''' pick slots by position; any other mode adds a row with only GrowthDay and RecordIndex.
    ''' </summary>
    Protected Sub AddReceivedRecordToDB_2()

        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))


        Dim string_format As String = "{0:0.000}"

        ' Position counter for the FemaleMaleTypes loops, incremented on every pass whether or not
        ' the slot is written.
        Dim index As Byte = 0

        Dim my_temp_scale_data As Object
        Dim col_name As String


        Select Case m_enumScaleMode
            Case ScaleMode.Sexed, ScaleMode.Male_Female
                For index_temp As ScalesTypesNew = ScalesTypesNew.Scale1Female1 To ScalesTypesNew.Common
                    my_temp_scale_data = m_objQueueRecord.ControllerScaleData(index_temp)

                    col_name = String.Format(recordFormat, index_temp.ToString(), "CV", "_")
                    If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                        m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.CV
                    End If

                    col_name = String.Format(recordFormat, index_temp.ToString(), "Uniformity", "_")
                    If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                        m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.Uniformity
                    End If

                    col_name = String.Format(recordFormat, index_temp.ToString(), "NumOfWeights", "_")
                    If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                        m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.NumOfWeights
                    End If

                    col_name = String.Format(recordFormat, index_temp.ToString(), "StandardDev", "_")
                    If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                        m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(my_temp_scale_data.StandardDev / 1000))
                    End If

                    col_name = String.Format(recordFormat, index_temp.ToString(), "Weight", "_")
                    If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                        m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(my_temp_scale_data.Weight / 1000))
                    End If

                    col_name = String.Format(recordFormat, index_temp.ToString(), "DailyGain", "_")
                    If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                        ' The gain is held in raw units, so it gets the same /1000 and display
                        ' conversion as Weight; a raw gain of 150 becomes 0.150 before conversion.
                        Dim myDailyGain As Single = WeightToViewNoFormat(m_objQueueRecord.DailyGain(index_temp) / 1000)
                        m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, myDailyGain)
                    End If
                Next
            ' Even positions only: Female1, Female2, Female3 and Female4 at 0, 2, 4 and 6, plus
            ' Common at 8.
            Case ScaleMode.One_Scale_8_Weights
                For index_temp As FemaleMaleTypes = FemaleMaleTypes.Female1 To FemaleMaleTypes.Common
                    If index Mod 2 = 0 Then
                        my_temp_scale_data = m_objQueueRecord.ControllerScaleData(index_temp)

                        col_name = String.Format(recordFormat, index_temp.ToString(), "CV", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.CV
                        End If

                        col_name = String.Format(recordFormat, index_temp.ToString(), "Uniformity", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.Uniformity
                        End If

                        col_name = String.Format(recordFormat, index_temp.ToString(), "NumOfWeights", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.NumOfWeights
                        End If

                        col_name = String.Format(recordFormat, index_temp.ToString(), "StandardDev", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(my_temp_scale_data.StandardDev / 1000))
                        End If

                        col_name = String.Format(recordFormat, index_temp.ToString(), "Weight", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(my_temp_scale_data.Weight / 1000))
                        End If

                        col_name = String.Format(recordFormat, index_temp.ToString(), "DailyGain", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            Dim myDailyGain As Single = WeightToViewNoFormat(m_objQueueRecord.DailyGain(index_temp) / 1000)
                            m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, myDailyGain)
                        End If
                    End If
                    index += 1
                Next
            ' Odd positions only: Male1 to Male4 at 1, 3, 5 and 7. Common sits at the even
            ' position 8, so it is written separately after the loop.
            Case ScaleMode.Mix
                For index_temp As FemaleMaleTypes = FemaleMaleTypes.Female1 To FemaleMaleTypes.Common
                    If index Mod 2 = 1 Then
                        my_temp_scale_data = m_objQueueRecord.ControllerScaleData(index_temp)

                        col_name = String.Format(recordFormat, index_temp.ToString(), "CV", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.CV
                        End If

                        col_name = String.Format(recordFormat, index_temp.ToString(), "Uniformity", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.Uniformity
                        End If

                        col_name = String.Format(recordFormat, index_temp.ToString(), "NumOfWeights", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data.NumOfWeights
                        End If

                        col_name = String.Format(recordFormat, index_temp.ToString(), "StandardDev", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(my_temp_scale_data.StandardDev / 1000))
                        End If

                        col_name = String.Format(recordFormat, index_temp.ToString(), "Weight", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(my_temp_scale_data.Weight / 1000))
                        End If

                        col_name = String.Format(recordFormat, index_temp.ToString(), "DailyGain", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                            Dim myDailyGain As Single = WeightToViewNoFormat(m_objQueueRecord.DailyGain(index_temp) / 1000)
                            m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, myDailyGain)
                        End If
                    End If
                    index += 1
                Next
                Dim my_temp_scale_data_common = m_objQueueRecord.ControllerScaleData(FemaleMaleTypes.Common)
                col_name = String.Format(recordFormat, FemaleMaleTypes.Common.ToString(), "CV", "_")
                If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                    m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data_common.CV
                End If

                col_name = String.Format(recordFormat, FemaleMaleTypes.Common.ToString(), "Uniformity", "_")
                If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                    m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data_common.Uniformity
                End If

                col_name = String.Format(recordFormat, FemaleMaleTypes.Common.ToString(), "NumOfWeights", "_")
                If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                    m_objTableRecordToAdd.Item(col_name) = my_temp_scale_data_common.NumOfWeights
                End If

                col_name = String.Format(recordFormat, FemaleMaleTypes.Common.ToString(), "StandardDev", "_")
                If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                    m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(my_temp_scale_data_common.StandardDev / 1000))
                End If

                col_name = String.Format(recordFormat, FemaleMaleTypes.Common.ToString(), "Weight", "_")
                If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                    m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, WeightToViewNoFormat(my_temp_scale_data_common.Weight / 1000))
                End If

                col_name = String.Format(recordFormat, FemaleMaleTypes.Common.ToString(), "DailyGain", "_")
                If m_objTableRecordToAdd.Table.Columns.Contains(col_name) Then
                    Dim myDailyGain As Single = WeightToViewNoFormat(m_objQueueRecord.DailyGain(FemaleMaleTypes.Common) / 1000)
                    m_objTableRecordToAdd.Item(col_name) = String.Format(string_format, myDailyGain)
                End If

        End Select


        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)

        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub

    ''' <summary>
    ''' Daily gain for an older-layout slot. On the record with RecordIndex 1 it only remembers the
    ''' weight, leaving the gain 0. Later, a non-zero weight gives gain = weight - remembered weight
    ''' and becomes the new remembered weight: remembered 2000 and weight 2150 give 150. A zero
    ''' weight leaves the gain 0 and keeps the old value, so the next reading is measured across the
    ''' gap. Because the remembered weights persist between blocks, records must be decoded in
    ''' order.
    ''' </summary>
    Private Sub CalculateDailyGain(ByVal scale As ScalesTypes)

        If m_objHistoryRecord.RecordIndex = 1 Then
            m_ListSngLastWeightValue(scale) = (m_objHistoryRecord.ControllerScaleData(scale).Weight)
        Else
            If m_objHistoryRecord.ControllerScaleData(scale).Weight <> 0 Then
                m_objHistoryRecord.UpdateDailyGain(scale, m_objHistoryRecord.ControllerScaleData(scale).Weight - m_ListSngLastWeightValue(scale))
                m_ListSngLastWeightValue(scale) = (m_objHistoryRecord.ControllerScaleData(scale).Weight)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Same rule applied to the nine-entry array of the newer layout.
    ''' </summary>
    Private Sub CalculateDailyGain2(ByVal scale As ScalesTypesNew)

        If m_objHistoryRecord.RecordIndex = 1 Then
            m_ListSngLastWeightValueNew(scale) = (m_objHistoryRecord.ControllerScaleData(scale).Weight)
        Else
            If m_objHistoryRecord.ControllerScaleData(scale).Weight <> 0 Then
                m_objHistoryRecord.UpdateDailyGain(scale, m_objHistoryRecord.ControllerScaleData(scale).Weight - m_ListSngLastWeightValueNew(scale))
                m_ListSngLastWeightValueNew(scale) = (m_objHistoryRecord.ControllerScaleData(scale).Weight)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Variant that converts the remembered value before subtracting: it is multiplied by 1000 and
    ''' passed through WeightToTransmit, then the raw weight is stored back. It indexes the
    ''' nine-entry array of the newer layout.
    ''' </summary>
    Private Sub CalculateDailyGainLastRow(ByVal Scale As ScalesTypes)
        m_objHistoryRecord.UpdateDailyGain(Scale, m_objHistoryRecord.ControllerScaleData(Scale).Weight - WeightToTransmit(m_ListSngLastWeightValueNew(Scale) * 1000))
        m_ListSngLastWeightValueNew(Scale) = (m_objHistoryRecord.ControllerScaleData(Scale).Weight) 'this is not a mistake, we get the weight in kg in the line above
    End Sub
#End Region

#Region " Check And Add Daily Gain "
    ''' <summary>
    ''' Reached only from the TableDB setter, which ensures the table has at least one row.
    ''' </summary>
    Private Sub CheckAndAddDailyGainColumns()
        If MemoryVersion < 23 Then
            CheckAndAddDailyGainColumns_1()
        Else
            CheckAndAddDailyGainColumns_2()
        End If
    End Sub

    ''' <summary>
    ''' In Sexed and Male_Female modes columns carry ScalesTypesNew names; otherwise they carry the
    ''' FemaleMaleTypes name with the same number, so slot 1 gives "Scale2Male1" or "Male1".
    ''' </summary>
    Private Function WeightColumnPrefix(ByVal scale As ScalesTypesNew) As String
        If m_enumScaleMode = ScaleMode.Sexed OrElse m_enumScaleMode = ScaleMode.Male_Female Then
            Return scale.ToString
        End If
        Return CType(scale, FemaleMaleTypes).ToString
    End Function

    ''' <summary>
    ''' Prepares a stored older-layout table for more records. Remembered weights are reloaded from
    ''' the last row, turning the shown value back into raw units with WeightToTransmit(value *
    ''' 1000), so the next CalculateDailyGain continues from it. Missing Weight columns are added
    ''' after their CV column, and if any were added, gains are recomputed from row 1 on.
    ''' </summary>
    Private Sub CheckAndAddDailyGainColumns_1()

        Dim weight_column_not_exist As Boolean
        Dim last_weights(ScalesTypes.TotalScales - 1) As Single
        Dim temp_diff As Single

        Dim LastRow As DataRow = m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count - 1)

        For index As ScalesTypes = ScalesTypes.Scale1Female1 To m_enumToScale
            If m_dtObjTableDB.Columns.Contains(index.ToString & "_Weight") = True Then
                If LastRow(index.ToString & "_Weight") IsNot DBNull.Value Then
                    m_ListSngLastWeightValue(index) = WeightToTransmit(LastRow(index.ToString & "_Weight") * 1000)
                End If
            Else
                ' Marks that gains must be recomputed. The new column is placed after the CV
                ' column, or first if no CV column exists, since IndexOf then returns -1.
                weight_column_not_exist = True

                'Add a Weight column right after CV
                m_dtObjTableDB.Columns.Add(index.ToString() & "_Weight").SetOrdinal(m_dtObjTableDB.Columns.IndexOf(index.ToString() & "_CV") + 1)
            End If
        Next

        If m_dtObjTableDB.Columns.Contains(ScalesTypes.Common.ToString & "_Weight") = True Then
            If LastRow(ScalesTypes.Common.ToString & "_Weight") IsNot DBNull.Value Then
                m_ListSngLastWeightValue(ScalesTypes.Common) = WeightToTransmit(LastRow(ScalesTypes.Common.ToString & "_Weight") * 1000)
            End If
        Else
            weight_column_not_exist = True

            'Add a Weight column right after CV
            m_dtObjTableDB.Columns.Add(ScalesTypes.Common.ToString() & "_Weight").SetOrdinal(m_dtObjTableDB.Columns.IndexOf(ScalesTypes.Common.ToString() & "_CV") + 1)
        End If

        ' Recomputation works on the values shown in the table, so no /1000 step is needed. Newly
        ' added columns are empty, so only slots that already had weights produce gains.
        If weight_column_not_exist = True Then
            'Calc First Daily Gain

            If Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypes.Scale1Female1.ToString & "_Weight")) Then
                ' Slot 0, slot 1 and Common are read without a Contains check because the steps
                ' above ensure their Weight columns, m_enumToScale being at least Scale2Male1. Row
                ' 0 seeds the previous weights; a DBNull leaves 0.
                last_weights(0) = m_dtObjTableDB.Rows(0)(ScalesTypes.Scale1Female1.ToString & "_Weight")
            End If
            If Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypes.Scale2Male1.ToString & "_Weight")) Then
                last_weights(1) = m_dtObjTableDB.Rows(0)(ScalesTypes.Scale2Male1.ToString & "_Weight")
            End If
            If m_dtObjTableDB.Columns.Contains(ScalesTypes.Female2.ToString & "_Weight") AndAlso Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypes.Female2.ToString & "_Weight")) Then
                last_weights(2) = m_dtObjTableDB.Rows(0)(ScalesTypes.Female2.ToString & "_Weight")
            End If
            If m_dtObjTableDB.Columns.Contains(ScalesTypes.Male2.ToString & "_Weight") AndAlso Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypes.Male2.ToString & "_Weight")) Then
                last_weights(3) = m_dtObjTableDB.Rows(0)(ScalesTypes.Male2.ToString & "_Weight")
            End If
            If Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypes.Common.ToString & "_Weight")) Then
                last_weights(4) = m_dtObjTableDB.Rows(0)(ScalesTypes.Common.ToString & "_Weight")
            End If

            ' Each row's gain is its weight minus the last non-null weight of that slot in earlier
            ' rows: 1.500 then 1.620 gives "0.120". Null weights are skipped and keep the previous
            ' value.
            For row_index As Integer = 1 To m_dtObjTableDB.Rows.Count - 1
                For col_index As ScalesTypes = ScalesTypes.Scale1Female1 To m_enumToScale
                    If Not IsDBNull(m_dtObjTableDB.Rows(row_index).Item(col_index.ToString & "_Weight")) Then
                        temp_diff = (m_dtObjTableDB.Rows(row_index).Item(col_index.ToString & "_Weight") - last_weights(col_index))
                        m_dtObjTableDB.Rows(row_index).Item(col_index.ToString & "_DailyGain") = String.Format("{0:0.000}", temp_diff)
                        last_weights(col_index) = m_dtObjTableDB.Rows(row_index).Item(col_index.ToString & "_Weight")
                    End If
                Next

                If Not IsDBNull(m_dtObjTableDB.Rows(row_index).Item(ScalesTypes.Common.ToString & "_Weight")) Then
                    temp_diff = (m_dtObjTableDB.Rows(row_index).Item(ScalesTypes.Common.ToString & "_Weight") - last_weights(ScalesTypes.Common))
                    m_dtObjTableDB.Rows(row_index).Item(ScalesTypes.Common.ToString & "_DailyGain") = String.Format("{0:0.000}", temp_diff)
                    last_weights(ScalesTypes.Common) = m_dtObjTableDB.Rows(row_index).Item(ScalesTypes.Common.ToString & "_Weight")
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Newer-layout counterpart. Reloading uses WeightColumnPrefix names, and a missing per-slot
    ''' Weight column is added only in Male_Female mode; in other modes it stays missing. The Common
    ''' Weight column is added in any mode.
    ''' </summary>
    Private Sub CheckAndAddDailyGainColumns_2()

        Dim weight_column_not_exist As Boolean
        Dim last_weights(ScalesTypesNew.TotalScales - 1) As Single
        Dim temp_diff As Single

        Dim LastRow As DataRow = m_dtObjTableDB.Rows(m_dtObjTableDB.Rows.Count - 1)

        ' Walks slots 0 up to Male2, or up to Male4 in Male_Female mode.
        For index As ScalesTypesNew = ScalesTypesNew.Scale1Female1 To m_enumToScaleNew
            If m_dtObjTableDB.Columns.Contains(WeightColumnPrefix(index) & "_Weight") = True Then
                If LastRow(WeightColumnPrefix(index) & "_Weight") IsNot DBNull.Value Then
                    m_ListSngLastWeightValueNew(index) = WeightToTransmit(LastRow(WeightColumnPrefix(index) & "_Weight") * 1000)
                End If
            ElseIf m_enumScaleMode = ScaleMode.Male_Female Then
                weight_column_not_exist = True

                'Add a Weight column right after CV
                m_dtObjTableDB.Columns.Add(index.ToString() & "_Weight").SetOrdinal(m_dtObjTableDB.Columns.IndexOf(index.ToString() & "_CV") + 1)
            End If
        Next

        If m_dtObjTableDB.Columns.Contains(ScalesTypesNew.Common.ToString & "_Weight") = True Then
            If LastRow(ScalesTypesNew.Common.ToString & "_Weight") IsNot DBNull.Value Then
                m_ListSngLastWeightValueNew(ScalesTypesNew.Common) = WeightToTransmit(LastRow(ScalesTypesNew.Common.ToString & "_Weight") * 1000)
            End If
        Else
            weight_column_not_exist = True

            'Add a Weight column right after CV
            m_dtObjTableDB.Columns.Add(ScalesTypesNew.Common.ToString() & "_Weight").SetOrdinal(m_dtObjTableDB.Columns.IndexOf(ScalesTypesNew.Common.ToString() & "_CV") + 1)
        End If

        ' Each per-slot read of row 0 checks that its column exists, because outside Male_Female
        ' mode missing columns were not added.
        If weight_column_not_exist = True Then
            'Calc First Daily Gain

            If m_dtObjTableDB.Columns.Contains(WeightColumnPrefix(ScalesTypesNew.Scale1Female1) & "_Weight") AndAlso Not IsDBNull(m_dtObjTableDB.Rows(0)(WeightColumnPrefix(ScalesTypesNew.Scale1Female1) & "_Weight")) Then
                last_weights(0) = m_dtObjTableDB.Rows(0)(WeightColumnPrefix(ScalesTypesNew.Scale1Female1) & "_Weight")
            End If

            If m_dtObjTableDB.Columns.Contains(WeightColumnPrefix(ScalesTypesNew.Scale2Male1) & "_Weight") AndAlso Not IsDBNull(m_dtObjTableDB.Rows(0)(WeightColumnPrefix(ScalesTypesNew.Scale2Male1) & "_Weight")) Then
                last_weights(1) = m_dtObjTableDB.Rows(0)(WeightColumnPrefix(ScalesTypesNew.Scale2Male1) & "_Weight")
            End If

            If m_dtObjTableDB.Columns.Contains(ScalesTypesNew.Female2.ToString & "_Weight") AndAlso Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypesNew.Female2.ToString & "_Weight")) Then
                last_weights(2) = m_dtObjTableDB.Rows(0)(ScalesTypesNew.Female2.ToString & "_Weight")
            End If

            If m_dtObjTableDB.Columns.Contains(ScalesTypesNew.Male2.ToString & "_Weight") AndAlso Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypesNew.Male2.ToString & "_Weight")) Then
                last_weights(3) = m_dtObjTableDB.Rows(0)(ScalesTypesNew.Male2.ToString & "_Weight")
            End If

            If m_dtObjTableDB.Columns.Contains(ScalesTypesNew.Female3.ToString & "_Weight") Then
                If Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypesNew.Female3.ToString & "_Weight")) Then
                    last_weights(4) = m_dtObjTableDB.Rows(0)(ScalesTypesNew.Female3.ToString & "_Weight")
                End If
            End If

            If m_dtObjTableDB.Columns.Contains(ScalesTypesNew.Male3.ToString & "_Weight") Then
                If Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypesNew.Male3.ToString & "_Weight")) Then
                    last_weights(5) = m_dtObjTableDB.Rows(0)(ScalesTypesNew.Male3.ToString & "_Weight")
                End If
            End If

            If m_dtObjTableDB.Columns.Contains(ScalesTypesNew.Female4.ToString & "_Weight") Then
                If Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypesNew.Female4.ToString & "_Weight")) Then
                    last_weights(6) = m_dtObjTableDB.Rows(0)(ScalesTypesNew.Female4.ToString & "_Weight")
                End If
            End If

            If m_dtObjTableDB.Columns.Contains(ScalesTypesNew.Male4.ToString & "_Weight") Then
                If Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypesNew.Male4.ToString & "_Weight")) Then
                    last_weights(7) = m_dtObjTableDB.Rows(0)(ScalesTypesNew.Male4.ToString & "_Weight")
                End If
            End If

            ' The Common Weight column is ensured above, so it needs no check.
            If Not IsDBNull(m_dtObjTableDB.Rows(0)(ScalesTypesNew.Common.ToString & "_Weight")) Then
                last_weights(8) = m_dtObjTableDB.Rows(0)(ScalesTypesNew.Common.ToString & "_Weight")
            End If

            ' Per-slot gains here use ScalesTypesNew names and skip columns that are absent or
            ' null; Common chains the same way as in the older version.
            For row_index As Integer = 1 To m_dtObjTableDB.Rows.Count - 1
                For col_index As ScalesTypesNew = ScalesTypesNew.Scale1Female1 To m_enumToScaleNew
                    If m_dtObjTableDB.Columns.Contains(col_index.ToString & "_Weight") AndAlso Not IsDBNull(m_dtObjTableDB.Rows(row_index).Item(col_index.ToString & "_Weight")) Then
                        temp_diff = (m_dtObjTableDB.Rows(row_index).Item(col_index.ToString & "_Weight") - last_weights(col_index))
                        m_dtObjTableDB.Rows(row_index).Item(col_index.ToString & "_DailyGain") = String.Format("{0:0.000}", temp_diff)
                        last_weights(col_index) = m_dtObjTableDB.Rows(row_index).Item(col_index.ToString & "_Weight")
                    End If
                Next

                If Not IsDBNull(m_dtObjTableDB.Rows(row_index).Item(ScalesTypesNew.Common.ToString & "_Weight")) Then
                    temp_diff = (m_dtObjTableDB.Rows(row_index).Item(ScalesTypesNew.Common.ToString & "_Weight") - last_weights(ScalesTypesNew.Common))
                    m_dtObjTableDB.Rows(row_index).Item(ScalesTypesNew.Common.ToString & "_DailyGain") = String.Format("{0:0.000}", temp_diff)
                    last_weights(ScalesTypesNew.Common) = m_dtObjTableDB.Rows(row_index).Item(ScalesTypesNew.Common.ToString & "_Weight")
                End If
            Next
        End If
    End Sub
#End Region
End Class
