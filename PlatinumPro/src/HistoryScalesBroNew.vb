' Turns blocks of scale history records received from a controller into DataTable rows, one row
' per record, holding weight, daily gain, uniformity and number of weights for a common group and
' for each scale. InitializeTable chooses a two-scale or four-scale layout, builds the column
' names and the record size, and sets PP_Typt5, which the other methods read to decide the layout.
' InitializeTable must therefore run before the rest. CopyData decodes conv_buf into
' ScaleHistoryRecordData values and queues them, and AddReceivedRecordToDB later dequeues them one
' at a time into rows. For display, ConvertDataFromStructureToDataTable hides RecordIndex, and
' PrepareMDT drops the Scale3 and Scale4 fields in the two-scale layout.
Imports DalnoMex

Public Class HistoryScalesBroNew
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Array slots for the two-scale layout: Common at 0, scales at 1 and 2. ToString of these
    ''' names gives the column prefixes, and they match the names in ScalesTypes, so both layouts
    ''' address the same columns.
    ''' </summary>
    Private Enum ScalesTypesOldPlatinum
        Common = 0
        Scale1 = 1
        Scale2 = 2
        TotalScales
    End Enum

    ''' <summary>
    ''' Array slots for the four-scale layout, with Common at 0 and scales at 1 to 4.
    ''' </summary>
    Private Enum ScalesTypes
        Common = 0
        Scale1 = 1
        Scale2 = 2
        Scale3 = 3
        Scale4 = 4
        TotalScales
    End Enum

    ''' <summary>
    ''' One decoded history record: a growth day, the record index and one entry per scale group.
    ''' </summary>
    Private Structure ScaleHistoryRecordData
        Dim GrowthDay As Int16
        Dim RecordIndex As UInt16
        Dim ControllerScaleData() As ControllerScaleHistoryData

        ''' <summary>
        ''' ReDim takes an upper bound, not a count, so New(4) makes five entries (Common plus four
        ''' scales) and New(2) makes three.
        ''' </summary>
        Sub New(ByVal NofScales As Integer)
            ReDim Me.ControllerScaleData(NofScales)

        End Sub

    End Structure

    ''' <summary>
    ''' GetScaleData reads these four fields from the buffer in this declared order, which differs
    ''' from the column suffix order.
    ''' </summary>
    Private Structure ControllerScaleHistoryData
        Dim Uniformity As UInt16
        Dim NumOfWeights As UInt16
        Dim Weight As UInt16
        Dim DailyGain As Int16
    End Structure
    Dim m_enumToScale As ScalesTypes
    ''' <summary>
    ''' AddReceivedRecordToDB reads the Common columns by position 0 to 3 in this list, so it relies
    ''' on the order Weight, DailyGain, Uniformity, NumOfWeights.
    ''' </summary>
    Dim m_listStrScaleTableColumnsSuffix As New List(Of String)({"_Weight", "_DailyGain", "_Uniformity", "_NumOfWeights"}) 'need to remmeber to change it when we change ControllerHistoryRecordData structure.
    Dim m_listStrMultiLanguageFileColumnsKey As New List(Of String)({"ScaleHistoryColumnsHeader_BroNew"}) 'Form the mulilanguage file
    ''' <summary>
    ''' Filled by InitializeTable; SetRowsAndColsNum reads only entry 0 as the total column count.
    ''' </summary>
    Dim m_listIntNOFColumnsPerScaleMode As New List(Of Integer) 'Holds the number of columns per scale mode.

    Public Sub New()
        Me._ShowColumnsHeader = True
        Me.m_strTableName = "Scale History"
        Me.select_last_row = True
        Me.m_intTableCommandID = 96
    End Sub

    Public Overrides Property TableDB() As DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(ByVal value As DataTable)
            MyBase.TableDB = value
            If value IsNot Nothing Then
                Dim RowsNum As Integer = 0
                RowsNum = value.Rows.Count
            End If
        End Set
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object,
                                         Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If Me.MemoryVersion >= 26 Then
            ' From memory version 26 on, the four-scale layout is used for every controller type.
            Me.m_objHistoryRecord = New ScaleHistoryRecordData(4)

            ' Four suffixes times five groups plus one gives 21.
            Me.m_listIntNOFColumnsPerScaleMode.Add(Me.m_listStrScaleTableColumnsSuffix.Count * (4 + 1) + 1) 'plus 1 for the common.
            ' The nested loops give 20 names in the order Common_Weight, Common_DailyGain,
            ' Common_Uniformity, Common_NumOfWeights, Scale1_Weight and so on up to
            ' Scale4_NumOfWeights.
            For j = ScalesTypes.Common To ScalesTypes.Scale4
                For i As Integer = 0 To Me.m_listStrScaleTableColumnsSuffix.Count - 1
                    Me.m_strListDBTableColumnsNames.Add(CType(j, ScalesTypes).ToString & Me.m_listStrScaleTableColumnsSuffix(i))
                Next
            Next
            Me.PP_Typt5 = False
        Else
            Select Case Me.m_enumPlatinumType
                Case ControllerType.PLATINUM_PRO, ControllerType.PlatinumPro_FB
                    ' Older PLATINUM_PRO and PlatinumPro_FB memory uses two scales: 4 times 3 plus
                    ' 1 gives 13, and 12 names from Common to Scale2 are built.
                    Me.m_objHistoryRecord = New ScaleHistoryRecordData(2)

                    Me.m_listIntNOFColumnsPerScaleMode.Add(Me.m_listStrScaleTableColumnsSuffix.Count * (2 + 1) + 1) 'plus 1 for the common.
                    For j = ScalesTypes.Common To ScalesTypes.Scale2
                        For i As Integer = 0 To Me.m_listStrScaleTableColumnsSuffix.Count - 1
                            Me.m_strListDBTableColumnsNames.Add(CType(j, ScalesTypes).ToString & Me.m_listStrScaleTableColumnsSuffix(i))
                        Next
                    Next
                    Me.PP_Typt5 = True
                Case Else
                    Me.m_objHistoryRecord = New ScaleHistoryRecordData(4)

                    Me.m_listIntNOFColumnsPerScaleMode.Add(Me.m_listStrScaleTableColumnsSuffix.Count * (4 + 1) + 1) 'plus 1 for the common.
                    For j = ScalesTypes.Common To ScalesTypes.Scale4
                        For i As Integer = 0 To Me.m_listStrScaleTableColumnsSuffix.Count - 1
                            Me.m_strListDBTableColumnsNames.Add(CType(j, ScalesTypes).ToString & Me.m_listStrScaleTableColumnsSuffix(i))
                        Next
                    Next
                    Me.PP_Typt5 = False
            End Select
        End If

        ' The record size comes from a template record built for the chosen layout, so it follows
        ' the number of scales; the template is then disposed.
        Me.struct_size = Utilities.sizeof(Me.m_objHistoryRecord)
        Me.m_intRecordSize = Me.struct_size
        Utilities.DisposeObject(Me.m_objHistoryRecord)
        ' The count is reset to the four-scale value of 21 whichever branch ran above, so
        ' SetRowsAndColsNum reports 21 columns in both layouts.
        Me.m_listIntNOFColumnsPerScaleMode.Clear()
        Me.m_listIntNOFColumnsPerScaleMode.Add(Me.m_listStrScaleTableColumnsSuffix.Count * (4 + 1) + 1) 'plus 1 for the common.
        Me.m_strListOrganiseColumnsToIgnore.AddRange(New String() {"GROWTHDAY"})
        ' The table is built from the column names gathered above, so it must come after the
        ' branches.
        Me.CreateHistoryDBTable()


    End Sub

    ''' <summary>
    ''' True selects the two-scale layout in CopyData, PrepareMDT and AddReceivedRecordToDB.
    ''' </summary>
    Dim PP_Typt5 As Boolean
    ''' <summary>
    ''' Holds the direction for GetScaleData, which takes no direction argument; CopyData sets it
    ''' before any scale is read.
    ''' </summary>
    Dim m_scaleDataDirection As DataDirection

    Public Overrides Sub CopyData(data_direction As DataDirection)
        'I want to put all scales separatly under the same date.
        Dim z As Integer
        Me.m_scaleDataDirection = data_direction
        For z = 0 To Me.m_intNofRecordsInBlock - 1 Step 1
            ' A local declared without an initializer inside a loop keeps its value between
            ' iterations in VB. Only the first record starts at 1, and each later record starts
            ' where the previous one ended, because the index is passed by reference through every
            ' conversion.
            Dim ParamIndex As Integer
            ' conv_buf holds the block from index 1 on, as the message assembly fills it.
            If z = 0 Then ParamIndex = 1
            Try


                ' Each record is read in this order: GrowthDay, RecordIndex, the numbered scales,
                ' and the common group last, although Common sits at array slot 0. In the
                ' two-scale layout that is 2 header fields plus 3 groups of 4 fields.
                If Me.PP_Typt5 Then
                    Me.m_objHistoryRecord = New ScaleHistoryRecordData(2)
                    Utilities.ElementConverterA(conv_buf, Me.m_objHistoryRecord.GrowthDay, data_direction, ParamIndex)
                    Utilities.ElementConverterA(conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, ParamIndex)
                    For t As ScalesTypesOldPlatinum = ScalesTypesOldPlatinum.Scale1 To ScalesTypesOldPlatinum.Scale2

                        GetScaleData(m_objHistoryRecord.ControllerScaleData(t), ParamIndex)
                    Next
                    GetScaleData(m_objHistoryRecord.ControllerScaleData(ScalesTypesOldPlatinum.Common), ParamIndex)
                Else
                    Me.m_objHistoryRecord = New ScaleHistoryRecordData(4)
                    Utilities.ElementConverterA(conv_buf, Me.m_objHistoryRecord.GrowthDay, data_direction, ParamIndex)
                    Utilities.ElementConverterA(conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, ParamIndex)
                    For t As ScalesTypes = ScalesTypes.Scale1 To ScalesTypes.Scale4

                        GetScaleData(m_objHistoryRecord.ControllerScaleData(t), ParamIndex)
                    Next
                    GetScaleData(m_objHistoryRecord.ControllerScaleData(ScalesTypes.Common), ParamIndex)
                End If

            Catch ex As Exception
                ' A decoding failure is only logged; the record, which may be partly filled, is
                ' still queued below.
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
            End Try
            Try
                ' Keeps the index of the last decoded record in the shared field before queuing it
                ' for AddReceivedRecordToDB.
                Me.m_intCurrentPCIndex = Me.m_objHistoryRecord.RecordIndex
                Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)

            Catch ex As Exception
                Utilities.DisposeObject(Me.m_objHistoryRecord)
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
                ' A queuing failure stops the whole block; the original exception text is carried
                ' in the new exception.
                Throw New Exception(ex.ToString)
            End Try

            Utilities.DisposeObject(Me.m_objHistoryRecord)


        Next
    End Sub

    ''' <summary>
    ''' Reads the four fields of one scale group, advancing the shared index through the
    ''' by-reference argument. Errors are logged and swallowed, so CopyData goes on to the next
    ''' group.
    ''' </summary>
    Private Sub GetScaleData(ByRef OutputRecordData As ControllerScaleHistoryData, ByRef index As Integer)
        Try
            Utilities.ElementConverterA(conv_buf, OutputRecordData.Uniformity, Me.m_scaleDataDirection, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.NumOfWeights, Me.m_scaleDataDirection, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.Weight, Me.m_scaleDataDirection, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.DailyGain, Me.m_scaleDataDirection, index)
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryScale", "GetScaleData", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString)
        End Try

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        ' The column count comes from the single entry left by InitializeTable, and the row count
        ' from the rows stored so far.
        Me.m_intTableTotalColumns = Me.m_listIntNOFColumnsPerScaleMode(0)
        Me.m_intTableTotalRows = Me.m_dtObjTableDB.Rows.Count
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' A copy is used so that RecordIndex is hidden only in the grid, while the stored table
        ' keeps the column.
        Dim TempTable = Me.m_dtObjTableDB.Copy
        TempTable.Columns.Remove("RecordIndex")
        dg_table.CopyOverRows(TempTable)

    End Sub
    Public Overloads Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        ' In the two-scale layout, the Scale3 and Scale4 field entries are removed before the base
        ' preparation runs.
        If Me.PP_Typt5 Then
            Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Weight")
            Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_DailyGain")
            Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Uniformity")
            Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_NumOfWeights")
            Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Weight")
            Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_DailyGain")
            Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Uniformity")
            Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_NumOfWeights")
        End If
        Return MyBase.PrepareMDT(SelectedLanguage, isWeb)
    End Function

    ''' <summary>
    ''' Arguments are prefix, field and separator, so ("Scale1", "Weight", "_") gives
    ''' "Scale1_Weight".
    ''' </summary>
    Private Const recordFormat As String = "{0}{2}{1}" 'Means Header(0, i)_Paramterif (1 = param, 0 = header)_2 is char separator

    Protected Overrides Sub AddReceivedRecordToDB()
        ' Handles one queued record per call, in the order CopyData queued them.
        Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue
        Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow
        Me.m_objTableRecordToAdd("GrowthDay") = Me.m_objQueueRecord.GrowthDay
        Me.m_objTableRecordToAdd("RecordIndex") = Me.m_objQueueRecord.RecordIndex
        ' The index is also added to the list of added indexes, converted back to a number with
        ' Val.
        Me.m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd("RecordIndex")))
        ' Weights are shown with three decimals, or two when the unit is pounds.
        Dim stringedFormat As String = "{0:0.000}"
        If Me.weight_unit = WeightUnits.Lb Then stringedFormat = "{0:0.00}"
        If Me.PP_Typt5 Then
            Dim CommonScaleData = Me.m_objQueueRecord.ControllerScaleData(ScalesTypesOldPlatinum.Common)
            ' Weight and DailyGain are divided by 1000 before unit conversion, so a raw 2350
            ' reaches WeightToViewNoFormat as 2.35; Uniformity and NumOfWeights are stored raw.
            ' The Common columns are written without a Contains check, so a missing one makes the
            ' DataRow indexer throw.
            Me.m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString & Me.m_listStrScaleTableColumnsSuffix(0)) = String.Format(stringedFormat, Me.WeightToViewNoFormat(CommonScaleData.Weight / 1000))
            Me.m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString & Me.m_listStrScaleTableColumnsSuffix(1)) = String.Format(stringedFormat, Me.WeightToViewNoFormat(CommonScaleData.DailyGain / 1000))
            Me.m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString & Me.m_listStrScaleTableColumnsSuffix(2)) = CommonScaleData.Uniformity
            Me.m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString & Me.m_listStrScaleTableColumnsSuffix(3)) = CommonScaleData.NumOfWeights
            Dim FullColumnNameToLocateInTable As String
            Dim ScaleData
            ' The loop variable takes the enum type, so i.ToString gives "Scale1" and "Scale2". A
            ' scale value is written only when its column exists in the table.
            For i = ScalesTypesOldPlatinum.Scale1 To ScalesTypesOldPlatinum.Scale2
                ScaleData = Me.m_objQueueRecord.ControllerScaleData(i)
                FullColumnNameToLocateInTable = String.Format(recordFormat, i.ToString, "Weight", "_")
                If Me.m_objTableRecordToAdd.Table.Columns.Contains(FullColumnNameToLocateInTable) Then Me.m_objTableRecordToAdd(FullColumnNameToLocateInTable) = String.Format(stringedFormat, Me.WeightToViewNoFormat(ScaleData.Weight / 1000))

                FullColumnNameToLocateInTable = String.Format(recordFormat, i.ToString, "DailyGain", "_")
                If Me.m_objTableRecordToAdd.Table.Columns.Contains(FullColumnNameToLocateInTable) Then Me.m_objTableRecordToAdd(FullColumnNameToLocateInTable) = String.Format(stringedFormat, Me.WeightToViewNoFormat(ScaleData.DailyGain / 1000))

                FullColumnNameToLocateInTable = String.Format(recordFormat, i.ToString, "Uniformity", "_")
                If Me.m_objTableRecordToAdd.Table.Columns.Contains(FullColumnNameToLocateInTable) Then Me.m_objTableRecordToAdd(FullColumnNameToLocateInTable) = ScaleData.Uniformity

                FullColumnNameToLocateInTable = String.Format(recordFormat, i.ToString, "NumOfWeights", "_")
                If Me.m_objTableRecordToAdd.Table.Columns.Contains(FullColumnNameToLocateInTable) Then Me.m_objTableRecordToAdd(FullColumnNameToLocateInTable) = ScaleData.NumOfWeights
            Next
        Else
            Dim CommonScaleData = Me.m_objQueueRecord.ControllerScaleData(ScalesTypes.Common)
            Me.m_objTableRecordToAdd(ScalesTypes.Common.ToString & Me.m_listStrScaleTableColumnsSuffix(0)) = String.Format(stringedFormat, Me.WeightToViewNoFormat(CommonScaleData.Weight / 1000))
            Me.m_objTableRecordToAdd(ScalesTypes.Common.ToString & Me.m_listStrScaleTableColumnsSuffix(1)) = String.Format(stringedFormat, Me.WeightToViewNoFormat(CommonScaleData.DailyGain / 1000))
            Me.m_objTableRecordToAdd(ScalesTypes.Common.ToString & Me.m_listStrScaleTableColumnsSuffix(2)) = CommonScaleData.Uniformity
            Me.m_objTableRecordToAdd(ScalesTypes.Common.ToString & Me.m_listStrScaleTableColumnsSuffix(3)) = CommonScaleData.NumOfWeights
            Dim FullColumnNameToLocateInTable As String
            Dim ScaleData
            ' Same filling as the two-scale branch, over Scale1 to Scale4 with the four-scale
            ' slots.
            For i = ScalesTypes.Scale1 To ScalesTypes.Scale4
                ScaleData = Me.m_objQueueRecord.ControllerScaleData(i)
                FullColumnNameToLocateInTable = String.Format(recordFormat, i.ToString, "Weight", "_")
                If Me.m_objTableRecordToAdd.Table.Columns.Contains(FullColumnNameToLocateInTable) Then Me.m_objTableRecordToAdd(FullColumnNameToLocateInTable) = String.Format(stringedFormat, Me.WeightToViewNoFormat(ScaleData.Weight / 1000))

                FullColumnNameToLocateInTable = String.Format(recordFormat, i.ToString, "DailyGain", "_")
                If Me.m_objTableRecordToAdd.Table.Columns.Contains(FullColumnNameToLocateInTable) Then Me.m_objTableRecordToAdd(FullColumnNameToLocateInTable) = String.Format(stringedFormat, Me.WeightToViewNoFormat(ScaleData.DailyGain / 1000))

                FullColumnNameToLocateInTable = String.Format(recordFormat, i.ToString, "Uniformity", "_")
                If Me.m_objTableRecordToAdd.Table.Columns.Contains(FullColumnNameToLocateInTable) Then Me.m_objTableRecordToAdd(FullColumnNameToLocateInTable) = ScaleData.Uniformity

                FullColumnNameToLocateInTable = String.Format(recordFormat, i.ToString, "NumOfWeights", "_")
                If Me.m_objTableRecordToAdd.Table.Columns.Contains(FullColumnNameToLocateInTable) Then Me.m_objTableRecordToAdd(FullColumnNameToLocateInTable) = ScaleData.NumOfWeights
            Next
        End If
        ' The row joins the table only after every column is set; the queued record and the row
        ' reference are then disposed.
        Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)
        Utilities.DisposeObject(Me.m_objQueueRecord)
        Utilities.DisposeObject(Me.m_objTableRecordToAdd)

    End Sub

End Class
