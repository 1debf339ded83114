' Reads blocks of scale history records from a controller's byte buffer and turns them into rows
' of a history DataTable, with weight, uniformity and number-of-weights columns for each scale.
' InitializeTable must run first. It picks a four-scale or six-scale layout from the memory
' version and controller type, sets PP_Typt5 to match, builds the column names and sizes the
' record. CopyData then parses each record in a block into a ScaleHistoryRecordData and queues it,
' and AddReceivedRecordToDB dequeues one record at a time and writes it as a row. PP_Typt5 is the
' shared switch that keeps parsing, row filling and PrepareMDT on the same layout.
Imports DalnoMex
Imports SolnoLio

Public Class HistoryScalesBreNew
    Inherits cPlatinumProHistoryTable

    Private m_enumToScale As ScalesTypesBre
    ''' <summary>
    ''' Suffixes appended to each scale name to form column names; their order sets the column order
    ''' within each scale, and their count (3) is the per-scale factor in the column totals.
    ''' </summary>
    Private m_listStrScaleTableColumnsSuffix As New List(Of String)({ _
                                                                    "_Weight", _
                                                                    "_Uniformity", _
                                                                    "_NumOfWeights"
                                                                    })
    Private m_listStrMultiLanguageFileColumnsKey As New List(Of String)({ _
                                                                        "ScaleHistoryColumnsHeader_BreNew"
                                                                        })
    ''' <summary>
    ''' Filled by InitializeTable with the total column count for the chosen layout;
    ''' SetRowsAndColsNum reads only the first entry.
    ''' </summary>
    Private m_listIntNOFColumnsPerScaleMode As New List(Of Integer)
    ''' <summary>
    ''' One parsed history record: growth day, record index, and one ControllerScaleHistoryData per
    ''' scale, indexed by ScalesTypesBre or ScalesTypesBreOldPlatinum values.
    ''' </summary>
    Private Structure ScaleHistoryRecordData
        Dim GrowthDay As Short
        Dim RecordIndex As UShort
        Dim ControllerScaleData() As ControllerScaleHistoryData
        ''' <summary>
        ''' ReDim takes an upper bound, so New(3) gives four slots (0 to 3) for the four-scale
        ''' layout and New(5) gives six (0 to 5), one per scale in each enum.
        ''' </summary>
        Sub New(ByVal NofScales As Integer)
            ReDim Me.ControllerScaleData(NofScales)
        End Sub
    End Structure
    ''' <summary>
    ''' Per-scale values as read from the buffer; GetScaleData fills them in the order Uniformity,
    ''' NumOfWeights, Weight, DailyGain, which differs from the declaration order here.
    ''' </summary>
    Private Structure ControllerScaleHistoryData
        Dim Uniformity As UShort
        Dim NumOfWeights As UShort
        Dim Weight As UShort
        Dim DailyGain As Short
    End Structure
    ''' <summary>
    ''' Values serve as array indices into ControllerScaleData and, through ToString, as column-name
    ''' prefixes; TotalScales is the count (6), not a scale, so loops stop one before it.
    ''' </summary>
    Public Enum ScalesTypesBre
        Female = 0
        Male = 1
        Scale1 = 2
        Scale2 = 3
        Scale3 = 4
        Scale4 = 5
        TotalScales = 6
    End Enum

    ''' <summary>
    ''' Four-scale layout whose Female, Male, Scale1 and Scale2 values equal those of
    ''' ScalesTypesBre, so both enums address the same slots; it has no Scale3 or Scale4.
    ''' </summary>
    Private Enum ScalesTypesBreOldPlatinum
        Female = 0
        Male = 1
        Scale1 = 2
        Scale2 = 3
        TotalScales = 4
    End Enum


    Private Const recordFormat As String = "{0}{2}{1}"
    Private PP_Typt5 As Boolean
    Sub New()
        MyBase.New()


        _ShowColumnsHeader = True

        m_strTableName = "Scale History"
        select_last_row = True

        ' This command ID is passed into every error log entry this class writes.
        m_intTableCommandID = 309
    End Sub

    ''' <summary>
    ''' Passes straight through to the base; the row count taken on set is not used further.
    ''' </summary>
    Public Overrides Property TableDB() As System.Data.DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(ByVal value As DataTable)
            MyBase.TableDB = value
            If value IsNot Nothing Then
                Dim intRowsCount = value.Rows.Count
            End If
        End Set
    End Property


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base setup runs first, then the layout is fixed here for CopyData,
        ' AddReceivedRecordToDB and PrepareMDT, which all branch on PP_Typt5.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_listIntNOFColumnsPerScaleMode.Clear()

        ' The four-scale layout is chosen only when MemoryVersion is below 26 and the controller
        ' type is one of the four listed codes; every other case, including any version from 26
        ' up, takes the six-scale layout.
        If MemoryVersion < 26 Then 'old controllers - 4 scales
            Select Case m_enumPlatinumType
                Case CType(1102, ControllerType), CType(1107, ControllerType), CType(1109, ControllerType), CType(1118, ControllerType)
                    m_objHistoryRecord = New ScaleHistoryRecordData(3)

                    ' Three suffixes times four scales plus one gives 13 columns; the same value
                    ' is added again after the name loop, so both list entries are equal.
                    m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypesBreOldPlatinum.TotalScales + 1)

                    ' Outer loop over scales, inner over suffixes, so names run Female_Weight,
                    ' Female_Uniformity, Female_NumOfWeights, Male_Weight and so on up to
                    ' Scale2_NumOfWeights.
                    For iScaleIndex As ScalesTypesBreOldPlatinum = 0 To ScalesTypesBreOldPlatinum.TotalScales - 1

                        For i As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                            m_strListDBTableColumnsNames.Add(CType(iScaleIndex, ScalesTypesBreOldPlatinum).ToString() & m_listStrScaleTableColumnsSuffix(i))
                        Next
                    Next

                    m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypesBreOldPlatinum.TotalScales + 1)
                    PP_Typt5 = True
                Case Else
                    m_objHistoryRecord = New ScaleHistoryRecordData(5)

                    ' Three suffixes times six scales plus one gives 19 columns for the six-scale
                    ' layout.
                    m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypesBre.TotalScales + 1)

                    For iScaleIndex As ScalesTypesBre = 0 To ScalesTypesBre.TotalScales - 1

                        For i As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                            m_strListDBTableColumnsNames.Add(CType(iScaleIndex, ScalesTypesBre).ToString() & m_listStrScaleTableColumnsSuffix(i))
                        Next
                    Next

                    m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypesBre.TotalScales + 1)
                    PP_Typt5 = False
            End Select
        Else
            ' Same six-scale setup as the Case Else branch above; a change to one must be repeated
            ' in the other to keep the two alike.
            m_objHistoryRecord = New ScaleHistoryRecordData(5)

            m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypesBre.TotalScales + 1)

            For iScaleIndex As ScalesTypesBre = 0 To ScalesTypesBre.TotalScales - 1

                For i As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                    m_strListDBTableColumnsNames.Add(CType(iScaleIndex, ScalesTypesBre).ToString() & m_listStrScaleTableColumnsSuffix(i))
                Next
            Next

            m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * ScalesTypesBre.TotalScales + 1)
            PP_Typt5 = False
        End If


        ' The record size is measured from a record built for the chosen layout, so
        ' m_intRecordSize differs between four and six scales; the temporary record is then
        ' released.
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        m_intRecordSize = struct_size
        Utilities.DisposeObject(m_objHistoryRecord)


        ' GrowthDay goes into the base list of columns to ignore when organising, then the table
        ' is created from the column names gathered above.
        m_strListOrganiseColumnsToIgnore.AddRange({"GROWTHDAY"})
        CreateHistoryDBTable()
    End Sub
    ''' <summary>
    ''' Parses m_intNofRecordsInBlock records one after another from conv_buf; intIndex is a single
    ''' cursor passed by reference to every conversion, so the order of the calls below is the byte
    ''' order of each record and must not change.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim intIndex As Integer = 1

        For j As Integer = 0 To m_intNofRecordsInBlock - 1
            Try
                If PP_Typt5 Then

                    ' A fresh record on each pass, so no scale values carry over from the previous
                    ' record.
                    m_objHistoryRecord = New ScaleHistoryRecordData(3)

                    ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, intIndex)
                    ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, intIndex)

                    ' Scale1 and Scale2 come first in the buffer, then Male, then Female, the
                    ' reverse of enum order; each value lands in its enum slot, so row filling
                    ' does not depend on this byte order.
                    For iScaleIndex As ScalesTypesBreOldPlatinum = ScalesTypesBreOldPlatinum.Scale1 To ScalesTypesBreOldPlatinum.Scale2
                        GetScaleData(m_objHistoryRecord.ControllerScaleData(iScaleIndex), intIndex)
                    Next
                    GetScaleData(m_objHistoryRecord.ControllerScaleData(ScalesTypesBreOldPlatinum.Male), intIndex)
                    GetScaleData(m_objHistoryRecord.ControllerScaleData(ScalesTypesBreOldPlatinum.Female), intIndex)
                Else
                    m_objHistoryRecord = New ScaleHistoryRecordData(5)

                    ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, intIndex)
                    ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, intIndex)

                    ' Values 2 to 5 are Scale1 to Scale4 in ScalesTypesBre, so the six-scale
                    ' record likewise has the numbered scales first, then Male and Female.
                    For iScaleIndex As ScalesTypes = CType(2, ScalesTypes) To CType(5, ScalesTypes)
                        GetScaleData(m_objHistoryRecord.ControllerScaleData(iScaleIndex), intIndex)
                    Next
                    GetScaleData(m_objHistoryRecord.ControllerScaleData(ScalesTypesBre.Male), intIndex)
                    GetScaleData(m_objHistoryRecord.ControllerScaleData(ScalesTypesBre.Female), intIndex)
                End If


            Catch ex As Exception
                ' A failed conversion is only logged; the partly filled record is still queued
                ' below, and the cursor stays wherever the failing call left it.
                WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try

            Try
                ' After the loop, m_intCurrentPCIndex holds the RecordIndex of the last record in
                ' the block.
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Catch ex As Exception
                DisposeObject(m_objHistoryRecord)

                WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
                ' A failure to queue is logged and rethrown, which ends the block loop.
                Throw New Exception(ex.ToString)
            End Try

            DisposeObject(m_objHistoryRecord)
        Next
    End Sub
    ''' <summary>
    ''' Reads one scale's four fields in buffer order, always in the byte-to-structure direction
    ''' whatever direction CopyData was given; errors are logged and not rethrown, so CopyData
    ''' carries on with the next call.
    ''' </summary>
    Private Sub GetScaleData(ByRef OutputRecordData As ControllerScaleHistoryData, ByRef index As Integer)
        Try
            ElementConverterA(conv_buf, OutputRecordData.Uniformity, DataDirection.ByteToStructure, index)
            ElementConverterA(conv_buf, OutputRecordData.NumOfWeights, DataDirection.ByteToStructure, index)
            ElementConverterA(conv_buf, OutputRecordData.Weight, DataDirection.ByteToStructure, index)
            ElementConverterA(conv_buf, OutputRecordData.DailyGain, DataDirection.ByteToStructure, index)
        Catch ex As Exception
            WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        ' Only the first entry is read; in both layouts the two entries hold the same value.
        m_intTableTotalColumns = m_listIntNOFColumnsPerScaleMode.Item(0)

        ' Set to one less than the row count, so an empty table gives -1.
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count - 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Works on a copy, so dropping RecordIndex for display leaves the stored table, which
        ' AddReceivedRecordToDB still writes RecordIndex into, unchanged.
        Dim dt_to_display As DataTable = m_dtObjTableDB.Copy()

        dt_to_display.Columns.Remove("RecordIndex")

        dg_table.CopyOverRows(dt_to_display)
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        ' The four-scale layout has no Scale3 or Scale4 columns, so their entries are removed
        ' before the base prepares the rest; each name is the class name joined to a column name
        ' built in InitializeTable.
        If PP_Typt5 Then
            RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Weight")
            RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Uniformity")
            RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_NumOfWeights")
            RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Weight")
            RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Uniformity")
            RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_NumOfWeights")
        End If
        Return MyBase.PrepareMDT(SelectedLanguage, isWeb)
    End Function

    ''' <summary>
    ''' Takes the oldest queued record, fills a new row from it, appends it and notes its index;
    ''' each call consumes one record that CopyData queued.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue()

        m_objTableRecordToAdd = m_dtObjTableDB.NewRow()
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

        ' The record index is also kept in m_intListAddedIndexes, turned back into a number with
        ' Val.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        Dim objScaleRecordData As ControllerScaleHistoryData
        ' Weights show three decimals, or two when weight_unit is 1.
        Dim strScaleAverageFormat As String = "{0:0.000}"

        If weight_unit = CType(1, WeightUnits) Then strScaleAverageFormat = "{0:0.00}"


        If PP_Typt5 Then
            objScaleRecordData = m_objQueueRecord.ControllerScaleData(ScalesTypesBreOldPlatinum.Female)
            ' The raw weight is divided by 1000 before the unit conversion, so a stored 2450
            ' becomes 2.45, and the converted result is stored as formatted text; uniformity and
            ' number of weights are stored as read.
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Female.ToString() & "_Weight") = String.Format(strScaleAverageFormat, WeightToViewNoFormat(objScaleRecordData.Weight / 1000))
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Female.ToString() & "_Uniformity") = objScaleRecordData.Uniformity
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Female.ToString() & "_NumOfWeights") = objScaleRecordData.NumOfWeights

            objScaleRecordData = m_objQueueRecord.ControllerScaleData(ScalesTypesBreOldPlatinum.Male)
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Male.ToString() & "_Weight") = String.Format(strScaleAverageFormat, WeightToViewNoFormat(objScaleRecordData.Weight / 1000))
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Male.ToString() & "_Uniformity") = objScaleRecordData.Uniformity
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Male.ToString() & "_NumOfWeights") = objScaleRecordData.NumOfWeights

            objScaleRecordData = m_objQueueRecord.ControllerScaleData(ScalesTypesBreOldPlatinum.Scale1)
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale1.ToString() & "_Weight") = String.Format(strScaleAverageFormat, WeightToViewNoFormat(objScaleRecordData.Weight / 1000))
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale1.ToString() & "_Uniformity") = objScaleRecordData.Uniformity
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale1.ToString() & "_NumOfWeights") = objScaleRecordData.NumOfWeights


            objScaleRecordData = m_objQueueRecord.ControllerScaleData(ScalesTypesBreOldPlatinum.Scale2)
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale2.ToString() & "_Weight") = String.Format(strScaleAverageFormat, WeightToViewNoFormat(objScaleRecordData.Weight / 1000))
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale2.ToString() & "_Uniformity") = objScaleRecordData.Uniformity
            m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale2.ToString() & "_NumOfWeights") = objScaleRecordData.NumOfWeights

        Else
            ' The six-scale branch fills the same three columns for all six scales; names come
            ' from ToString on the enum, so they match those built in InitializeTable.
            objScaleRecordData = m_objQueueRecord.ControllerScaleData(ScalesTypesBre.Female)
            m_objTableRecordToAdd(ScalesTypesBre.Female.ToString() & "_Weight") = String.Format(strScaleAverageFormat, WeightToViewNoFormat(objScaleRecordData.Weight / 1000))
            m_objTableRecordToAdd(ScalesTypesBre.Female.ToString() & "_Uniformity") = objScaleRecordData.Uniformity
            m_objTableRecordToAdd(ScalesTypesBre.Female.ToString() & "_NumOfWeights") = objScaleRecordData.NumOfWeights

            objScaleRecordData = m_objQueueRecord.ControllerScaleData(ScalesTypesBre.Male)
            m_objTableRecordToAdd(ScalesTypesBre.Male.ToString() & "_Weight") = String.Format(strScaleAverageFormat, WeightToViewNoFormat(objScaleRecordData.Weight / 1000))
            m_objTableRecordToAdd(ScalesTypesBre.Male.ToString() & "_Uniformity") = objScaleRecordData.Uniformity
            m_objTableRecordToAdd(ScalesTypesBre.Male.ToString() & "_NumOfWeights") = objScaleRecordData.NumOfWeights

            objScaleRecordData = m_objQueueRecord.ControllerScaleData(ScalesTypesBre.Scale1)
            m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString() & "_Weight") = String.Format(strScaleAverageFormat, WeightToViewNoFormat(objScaleRecordData.Weight / 1000))
            m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString() & "_Uniformity") = objScaleRecordData.Uniformity
            m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString() & "_NumOfWeights") = objScaleRecordData.NumOfWeights

            objScaleRecordData = m_objQueueRecord.ControllerScaleData(ScalesTypesBre.Scale2)
            m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString() & "_Weight") = String.Format(strScaleAverageFormat, WeightToViewNoFormat(objScaleRecordData.Weight / 1000))
            m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString() & "_Uniformity") = objScaleRecordData.Uniformity
            m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString() & "_NumOfWeights") = objScaleRecordData.NumOfWeights


            objScaleRecordData = m_objQueueRecord.ControllerScaleData(ScalesTypesBre.Scale3)
            m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString() & "_Weight") = String.Format(strScaleAverageFormat, WeightToViewNoFormat(objScaleRecordData.Weight / 1000))
            m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString() & "_Uniformity") = objScaleRecordData.Uniformity
            m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString() & "_NumOfWeights") = objScaleRecordData.NumOfWeights

            objScaleRecordData = m_objQueueRecord.ControllerScaleData(ScalesTypesBre.Scale4)
            m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString() & "_Weight") = String.Format(strScaleAverageFormat, WeightToViewNoFormat(objScaleRecordData.Weight / 1000))
            m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString() & "_Uniformity") = objScaleRecordData.Uniformity
            m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString() & "_NumOfWeights") = objScaleRecordData.NumOfWeights

        End If

        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        DisposeObject(m_objQueueRecord)
        DisposeObject(m_objTableRecordToAdd)

    End Sub
End Class
