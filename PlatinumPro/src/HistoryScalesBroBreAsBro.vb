' Turns the controller's scale history into rows of a DataTable whose columns depend on AsBroBre
' (Bro or any other value) and on the controller type. InitializeTable has to run first: it sets
' PP_Typt5 for PlatinumOldTwoScales and newAlizaPro, which get two scales instead of four, builds
' the column names from enum member names and suffixes, and creates the table. CopyData then
' parses each record of a block from conv_buf into a ScaleHistoryRecordData that holds both the
' Bro and the Bre scale groups, and queues it. AddReceivedRecordToDB dequeues one record per call
' and writes only the groups of the current mode into a new row. SetRowsAndColsNum, PrepareMDT and
' ConvertDataFromStructureToDataTable size the table, drop the field descriptions of the other
' mode and pass the rows to the grid without RecordIndex.
Imports DalnoMex
Imports SolnoLio
Public Class HistoryScalesBroBreAsBro
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' One parsed history record as CopyData fills it: growth day, record index, and two arrays of
    ''' per-scale readings, one indexed by the Bro enums and one by the Bre enums. The constructor's
    ''' argument is the upper bound, so New ScaleHistoryRecordData(2) gives each array three slots,
    ''' 0 to 2, which is enough for ScalesTypesOldPlatinum.
    ''' </summary>
    Private Structure ScaleHistoryRecordData
        Dim GrowthDay As Int16
        Dim RecordIndex As UInt16
        Dim ControllerScaleDataBro() As ControllerScaleHistoryData
        Dim ControllerScaleDataBre() As ControllerScaleHistoryData
        Sub New(ByVal NofScales As Integer)
            ReDim ControllerScaleDataBro(NofScales)
            ReDim ControllerScaleDataBre(NofScales)
        End Sub
    End Structure
    ''' <summary>
    ''' Readings of one scale for one record: four 16-bit fields, declared in the same order
    ''' GetScaleData reads them. DailyGain is signed, so a negative gain survives. Weight and
    ''' DailyGain are raw values that AddReceivedRecordToDB divides by 1000.
    ''' </summary>
    Private Structure ControllerScaleHistoryData
        Dim Uniformity As UInt16
        Dim NumOfWeights As UInt16
        Dim Weight As UInt16
        Dim DailyGain As Int16
    End Structure
    ''' <summary>
    ''' Bro slots for four-scale controllers. ToString uses the member names verbatim as column-name
    ''' prefixes, so renaming a member renames a DataTable column. The values 0 to 4 are array
    ''' indices into ControllerScaleDataBro.
    ''' </summary>
    Private Enum ScalesTypes
        Common
        Scale1
        Scale2
        Scale3
        Scale4
        TotalScales
    End Enum
    ''' <summary>
    ''' Bre slots for four-scale controllers: Female and Male come first, at 0 and 1, then Scale1 to
    ''' Scale4 at 2 to 5. This is also the order of the Bre columns InitializeTable creates.
    ''' </summary>
    Public Enum ScalesTypesBre
        Female
        Male
        Scale1
        Scale2
        Scale3
        Scale4
        TotalScales
    End Enum

    ''' <summary>
    ''' Bre slots for the two-scale controllers (PP_Typt5). Female and Male lead as in
    ''' ScalesTypesBre, followed only by Scale1 and Scale2.
    ''' </summary>
    Private Enum ScalesTypesBreOldPlatinum
        Female
        Male
        Scale1
        Scale2
        TotalScales
    End Enum

    ''' <summary>
    ''' Bro slots for the two-scale controllers. When PP_Typt5 is set, CopyData and
    ''' AddReceivedRecordToDB both index ControllerScaleDataBro with this enum, so each value is
    ''' read back from the slot it was written to.
    ''' </summary>
    Private Enum ScalesTypesOldPlatinum
        Common
        Scale1
        Scale2
        TotalScales
    End Enum

    Private m_enumToScale As ScalesTypes
    ''' <summary>
    ''' Bro column suffixes; each Bro slot gets one column per suffix, which is four columns per
    ''' slot.
    ''' </summary>
    Private m_listStrScaleTableColumnsSuffix As New List(Of String)(New String() {"_Weight", "_DailyGain", "_Uniformity", "_NumOfWeights"})
    ''' <summary>
    ''' Passes straight through to the base class in both directions.
    ''' </summary>
    Public Overrides Property TableDB As DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(value As DataTable)
            MyBase.TableDB = value


            If Not value Is Nothing Then

                Dim aa As Integer = value.Rows.Count

            End If

        End Set
    End Property
    Private m_listStrMultiLanguageFileColumnsKey As New List(Of String)(New String() {"ScaleHistoryColumnsHeader_BroNew"})
    ''' <summary>
    ''' Bro column count, filled by InitializeTable with the same value twice; SetRowsAndColsNum
    ''' reads only the first entry.
    ''' </summary>
    Private m_listIntNOFColumnsPerScaleMode As New List(Of Integer)
    ''' <summary>
    ''' Mode that every Select Case in this class branches on: Bro takes the Bro branch and any
    ''' other value takes the Bre branch. The getter reads it from m_objProgramSetup on each access.
    ''' </summary>
    Public Overrides Property AsBroBre As DalnoMex.BroAsBre
        Get
            Return CType(m_objProgramSetup.AsBroBre, DalnoMex.BroAsBre)
        End Get
        Set(value As DalnoMex.BroAsBre)
            m_enumAsBroBre = value
        End Set
    End Property
    Private m_enumToScaleBre As ScalesTypesBre
    ''' <summary>
    ''' Bre suffixes lack _DailyGain, so there are three columns per Bre slot, even though CopyData
    ''' still parses a DailyGain for every Bre slot.
    ''' </summary>
    Private m_listStrScaleTableColumnsSuffixBre As New List(Of String)(New String() {"_Weight", "_Uniformity", "_NumOfWeights"})
    Private m_listStrMultiLanguageFileColumnsKeyBre As New List(Of String)(New String() {"ScaleHistoryColumnsHeader_BreNew"})
    ''' <summary>
    ''' Bre column count, filled by InitializeTable; SetRowsAndColsNum reads only its first entry.
    ''' </summary>
    Private m_listIntNOFColumnsPerScaleModeBre As New List(Of Integer)
    ''' <summary>
    ''' Sets only fixed table properties; the columns depend on mode and controller type and are
    ''' built later in InitializeTable. Command ID 96 is also the value CopyData and GetScaleData
    ''' pass to WriteErrorToFile.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_strTableName = "Scale History"
        select_last_row = True
        m_intTableCommandID = 96
    End Sub
    ''' <summary>
    ''' Places the third argument between the first and second: String.Format(recordFormat,
    ''' "Scale1", "Weight", "_") gives "Scale1_Weight", the same name InitializeTable builds from
    ''' enum name plus suffix.
    ''' </summary>
    Const recordFormat As String = "{0}{2}{1}"


    ''' <summary>
    ''' Builds the column list and the sample record layout for the current mode and controller
    ''' type, then creates the table. The base InitializeTable runs first, and CreateHistoryDBTable
    ''' runs last, once m_strListDBTableColumnsNames is complete. PP_Typt5 is set here and read by
    ''' CopyData, PrepareMDT and AddReceivedRecordToDB, so all three depend on this call having run.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Select Case AsBroBre
            Case DalnoMex.BroAsBre.Bro
                ' Cleared so that a repeated call leaves the new count at index 0, the entry
                ' SetRowsAndColsNum reads.
                m_listIntNOFColumnsPerScaleMode.Clear()
                Select Case m_enumPlatinumType
                    Case ControllerType.PlatinumOldTwoScales, ControllerType.newAlizaPro
                        ' Upper bound 2: slots 0 to 2 for Common, Scale1 and Scale2.
                        m_objHistoryRecord = New ScaleHistoryRecordData(2)
                        'NOF rows + record index
                        m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * 3 + 1)
                        ' Three slots times four suffixes gives 12 columns, 13 with the extra one
                        ' counted above. The loop adds them as Common_Weight, Common_DailyGain,
                        ' Common_Uniformity and Common_NumOfWeights, then the same for Scale1 and
                        ' Scale2.
                        For k As ScalesTypes = ScalesTypes.Common To ScalesTypes.Scale2
                            For i As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                                m_strListDBTableColumnsNames.Add(k.ToString & m_listStrScaleTableColumnsSuffix(i))
                            Next
                        Next

                        m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * 3 + 1)
                        ' Two-scale layout; the later methods branch on this flag rather than on
                        ' the controller type.
                        PP_Typt5 = True
                    Case Else
                        ' Upper bound 4: slots 0 to 4 for Common and Scale1 to Scale4.
                        m_objHistoryRecord = New ScaleHistoryRecordData(4)
                        'NOF rows + record index
                        m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * 5 + 1)
                        ' Five slots times four suffixes is 20 columns, 21 in the count, running
                        ' from Common_Weight through Scale4_NumOfWeights.
                        For k As ScalesTypes = ScalesTypes.Common To ScalesTypes.Scale4
                            For i As Integer = 0 To m_listStrScaleTableColumnsSuffix.Count - 1
                                m_strListDBTableColumnsNames.Add(k.ToString & m_listStrScaleTableColumnsSuffix(i))
                            Next
                        Next

                        m_listIntNOFColumnsPerScaleMode.Add(m_listStrScaleTableColumnsSuffix.Count * 5 + 1)
                        PP_Typt5 = False
                End Select


            Case Else
                m_listIntNOFColumnsPerScaleModeBre.Clear()
                Select Case m_enumPlatinumType
                    Case ControllerType.newAlizaPro,
                                ControllerType.PlatinumOldTwoScales
                        ' Bre two-scale layout: upper bound 4 gives slots 0 to 4, of which
                        ' ScalesTypesBreOldPlatinum uses 0 to 3.
                        m_objHistoryRecord = New ScaleHistoryRecordData(4)
                        'NOF rows + record index
                        m_listIntNOFColumnsPerScaleModeBre.Add(m_listStrScaleTableColumnsSuffixBre.Count * 4 + 1)
                        ' Four slots (Female, Male, Scale1, Scale2) times three suffixes is 12
                        ' columns, 13 in the count. The first three are Female_Weight,
                        ' Female_Uniformity and Female_NumOfWeights.
                        For k As ScalesTypesBreOldPlatinum = ScalesTypesBreOldPlatinum.Female To ScalesTypesBreOldPlatinum.Scale2
                            For i As Integer = 0 To m_listStrScaleTableColumnsSuffixBre.Count - 1
                                m_strListDBTableColumnsNames.Add(k.ToString & m_listStrScaleTableColumnsSuffixBre(i))
                            Next
                        Next

                        m_listIntNOFColumnsPerScaleModeBre.Add(m_listStrScaleTableColumnsSuffixBre.Count * 4 + 1)
                        PP_Typt5 = True
                    Case Else

                        ' Upper bound 6 gives slots 0 to 6; ScalesTypesBre uses 0 to 5.
                        m_objHistoryRecord = New ScaleHistoryRecordData(6)
                        'NOF rows + record index
                        m_listIntNOFColumnsPerScaleModeBre.Add(m_listStrScaleTableColumnsSuffixBre.Count * 6 + 1)
                        ' Six slots times three suffixes is 18 columns, 19 in the count, running
                        ' from Female_Weight to Scale4_NumOfWeights.
                        For k As ScalesTypesBre = ScalesTypesBre.Female To ScalesTypesBre.Scale4
                            For i As Integer = 0 To m_listStrScaleTableColumnsSuffixBre.Count - 1
                                m_strListDBTableColumnsNames.Add(k.ToString & m_listStrScaleTableColumnsSuffixBre(i))
                            Next
                        Next

                        m_listIntNOFColumnsPerScaleModeBre.Add(m_listStrScaleTableColumnsSuffixBre.Count * 6 + 1)
                        PP_Typt5 = False
                End Select
        End Select

        ' The record size is taken from the sample record built in the branch above, and then the
        ' sample is released; CopyData creates its own records for each block.
        m_intRecordSize = Utilities.sizeof(m_objHistoryRecord)
        Utilities.DisposeObject(m_objHistoryRecord)

        ' GROWTHDAY goes into the base class's list of columns to ignore when organising, and this
        ' happens before the table is created.
        m_strListOrganiseColumnsToIgnore.AddRange({"GROWTHDAY"})

        CreateHistoryDBTable()
    End Sub
    ''' <summary>
    ''' True for PlatinumOldTwoScales and newAlizaPro controllers in either mode, and False until
    ''' InitializeTable sets it. It selects the two-scale paths in CopyData, PrepareMDT and
    ''' AddReceivedRecordToDB.
    ''' </summary>
    Private PP_Typt5 As Boolean

    ''' <summary>
    ''' Parses m_intNofRecordsInBlock consecutive records out of conv_buf and queues each one for
    ''' AddReceivedRecordToDB. Every record carries both the Bro and the Bre groups whatever the
    ''' mode, so PP_Typt5 alone fixes the field count. A two-scale record holds growth day, record
    ''' index and 7 groups of 4 fields, 30 fields in all; a four-scale record holds 11 groups, 46
    ''' fields.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Declared outside the loop so each record continues at the offset where the previous one
        ' ended. The block is read as one contiguous run.
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim int_index As Integer = 1
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            Try

                If PP_Typt5 Then
                    ' Upper bound 7 leaves room for every slot index used below; in this path the
                    ' Bro and Bre indices go no higher than 3.
                    m_objHistoryRecord = New ScaleHistoryRecordData(7)
                    Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, int_index)
                    Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, int_index)

                    ' The read order is Bro Scale1, Scale2, then Common, followed by Bre Scale1,
                    ' Scale2, Male, Female. Slots are filled by index, so the order of these calls
                    ' decides which buffer fields land in which slot, independent of the enum
                    ' order.
                    For j As ScalesTypesOldPlatinum = ScalesTypesOldPlatinum.Scale1 To ScalesTypesOldPlatinum.Scale2
                        GetScaleData(m_objHistoryRecord.ControllerScaleDataBro(j), int_index)
                    Next
                    GetScaleData(m_objHistoryRecord.ControllerScaleDataBro(ScalesTypesOldPlatinum.Common), int_index)

                    ' ScalesTypesBreOldPlatinum puts Scale1 and Scale2 at 2 and 3, which leaves
                    ' Bre slot 0 for Female and slot 1 for Male.
                    For j As ScalesTypesBreOldPlatinum = ScalesTypesBreOldPlatinum.Scale1 To ScalesTypesBreOldPlatinum.Scale2
                        GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(j), int_index)
                    Next
                    GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Male), int_index)
                    GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Female), int_index)

                Else
                    ' Four-scale record with upper bound 11; the Bro indices go up to 4 and the
                    ' Bre indices up to 5.
                    m_objHistoryRecord = New ScaleHistoryRecordData(11)
                    Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, int_index)
                    Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, int_index)

                    ' Same read order as the two-scale path with four scales per group: Bro Scale1
                    ' to Scale4 then Common, followed by Bre Scale1 to Scale4, then Male, then
                    ' Female.
                    For j As ScalesTypes = ScalesTypes.Scale1 To ScalesTypes.Scale4
                        GetScaleData(m_objHistoryRecord.ControllerScaleDataBro(j), int_index)
                    Next
                    GetScaleData(m_objHistoryRecord.ControllerScaleDataBro(ScalesTypes.Common), int_index)

                    For j As ScalesTypesBre = ScalesTypesBre.Scale1 To ScalesTypesBre.Scale4
                        GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(j), int_index)
                    Next
                    GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBre.Male), int_index)
                    GetScaleData(m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBre.Female), int_index)
                End If
            Catch ex As Exception
                Utilities.WriteErrorToFile("HistoryScale", "CopyData",
                                           m_intControllerID, m_intTableCommandID, ex.ToString(), 0)
            End Try
            Try

                ' After the loop, m_intCurrentPCIndex holds the record index of the last record in
                ' the block.
                m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Catch ex As Exception
                Utilities.DisposeObject(m_objHistoryRecord)
                Utilities.WriteErrorToFile("HistoryScale", "CopyData",
                                           m_intControllerID, m_intTableCommandID, ex.ToString, 0)
                Throw New Exception(ex.ToString)
            End Try

            Utilities.DisposeObject(m_objHistoryRecord)
        Next
    End Sub


    ''' <summary>
    ''' Reads one scale group of four fields from conv_buf starting at index. Because index is
    ''' ByRef, the caller's offset moves past the group. The direction is always DATA_TO_PC. An
    ''' exception is logged and swallowed, so the caller carries on from whatever offset index had
    ''' reached.
    ''' </summary>
    Private Sub GetScaleData(ByRef OutputRecordData As ControllerScaleHistoryData, ByRef index As Integer)
        Try
            Utilities.ElementConverterA(conv_buf, OutputRecordData.Uniformity, DataDirection.DATA_TO_PC, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.NumOfWeights, DataDirection.DATA_TO_PC, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.Weight, DataDirection.DATA_TO_PC, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.DailyGain, DataDirection.DATA_TO_PC, index)
        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryScale", "GetScaleData",
                                          m_intControllerID, m_intTableCommandID, ex.ToString, 0)
        End Try
    End Sub



    ''' <summary>
    ''' The column count comes from the first entry InitializeTable stored: 21 for Bro four-scale,
    ''' 13 for Bro two-scale, 19 for Bre four-scale and 13 for Bre two-scale. This must run after
    ''' InitializeTable, because the lists are empty before then and index 0 would fail. The row
    ''' count is whatever the table holds at the time of the call.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        'set the table size
        Select Case AsBroBre
            Case DalnoMex.BroAsBre.Bro
                m_intTableTotalColumns = m_listIntNOFColumnsPerScaleMode(0)
            Case Else
                m_intTableTotalColumns = m_listIntNOFColumnsPerScaleModeBre(0)
        End Select

        m_intTableTotalRows = m_dtObjTableDB.Rows.Count

    End Sub

    ''' <summary>
    ''' Hands the grid a copy of the table without RecordIndex. Only the copy loses that column, so
    ''' m_dtObjTableDB keeps RecordIndex for the rows added later.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)


        Dim dt_temp_table As DataTable = m_dtObjTableDB.Copy()

        dt_temp_table.Columns.Remove("RecordIndex")
        dg_table.CopyOverRows(dt_temp_table)


    End Sub

    ''' <summary>
    ''' Removes the field descriptions the current mode does not show, before the base class
    ''' prepares the rest. In Bro mode it removes every HistoryScalesBreNew field, and in Bre mode
    ''' every HistoryScalesBroNew field. With PP_Typt5 it also removes the Scale3 and Scale4 fields
    ''' of the active mode, since two-scale tables have no such columns.
    ''' </summary>
    Public Overloads Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Select Case AsBroBre
            Case DalnoMex.BroAsBre.Bro
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_NumOfWeights")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_NumOfWeights")

                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_NumOfWeights")

                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_NumOfWeights")

                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_NumOfWeights")

                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_NumOfWeights")
                If PP_Typt5 Then
                    RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Weight")
                    RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_DailyGain")
                    RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Uniformity")
                    RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_NumOfWeights")

                    RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Weight")
                    RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_DailyGain")
                    RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Uniformity")
                    RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_NumOfWeights")
                End If
            Case Else
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_DailyGain")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_NumOfWeights")

                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_DailyGain")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_NumOfWeights")

                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_DailyGain")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_NumOfWeights")

                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_DailyGain")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_NumOfWeights")

                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Weight")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_DailyGain")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Uniformity")
                RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_NumOfWeights")
                If PP_Typt5 Then
                    RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Weight")
                    RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Uniformity")
                    RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_NumOfWeights")

                    RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Weight")
                    RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Uniformity")
                    RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_NumOfWeights")
                End If
        End Select


        ' The base preparation runs after the removals, so it only sees the field names that
        ' remain.
        Return MyBase.PrepareMDT(SelectedLanguage, isWeb)

    End Function
    ''' <summary>
    ''' Takes the oldest queued record and adds it to the table as one row: growth day and record
    ''' index first, then the slot columns of the current mode. Weights and gains are divided by
    ''' 1000, passed through WeightToViewNoFormat and stored as formatted text. Uniformity and the
    ''' number of weights are stored as read. Each call consumes one queued record.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()

        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

        ' The record index is also added to m_intListAddedIndexes, converted back from the row
        ' value by Val.
        m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))

        Dim m_objRecordData As ControllerScaleHistoryData

        ' Three decimals by default and two when weight_unit is lb. For example, a raw weight of
        ' 1500 becomes 1.5 before WeightToViewNoFormat; a result of 1.5 is written as "1.500", or
        ' as "1.50" in lb.
        Dim outfmt As String = "{0:0.000}"
        If weight_unit = WeightUnits.lb Then
            outfmt = "{0:0.00}"
        End If
        Dim strNewFieldName As String
        Select Case AsBroBre
            Case DalnoMex.BroAsBre.Bro
                If PP_Typt5 Then


                    ' Common is written without a column check, because both Bro branches of
                    ' InitializeTable create the Common columns. ttt is declared as Object, so its
                    ' fields are read late-bound.
                    Dim ttt As Object = m_objQueueRecord.ControllerScaleDataBro(ScalesTypesOldPlatinum.Common)
                    m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(ttt.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString & "_DailyGain") = String.Format(outfmt, WeightToViewNoFormat(CSng(ttt.DailyGain / 1000)))
                    m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString & "_Uniformity") = ttt.Uniformity
                    m_objTableRecordToAdd(ScalesTypesOldPlatinum.Common.ToString & "_NumOfWeights") = ttt.NumOfWeights

                    ' Scale1 and Scale2 sit at indices 1 and 2, the same ScalesTypesOldPlatinum
                    ' indices CopyData filled.
                    For j As ScalesTypesOldPlatinum = ScalesTypesOldPlatinum.Scale1 To ScalesTypesOldPlatinum.Scale2
                        Dim m_objRecordDatax As Object = m_objQueueRecord.ControllerScaleDataBro(j)
                        ' recordFormat builds names such as "Scale1_Weight". Each name is checked
                        ' with Columns.Contains, and the value is skipped if the table lacks that
                        ' column.
                        strNewFieldName = String.Format(recordFormat, j.ToString, "Weight", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(strNewFieldName) Then
                            m_objTableRecordToAdd(strNewFieldName) = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordDatax.Weight / 1000)))
                        End If

                        strNewFieldName = String.Format(recordFormat, j.ToString, "DailyGain", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(strNewFieldName) Then
                            m_objTableRecordToAdd(strNewFieldName) = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordDatax.DailyGain / 1000)))
                        End If

                        strNewFieldName = String.Format(recordFormat, j.ToString, "Uniformity", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(strNewFieldName) Then
                            m_objTableRecordToAdd(strNewFieldName) = m_objRecordDatax.Uniformity
                        End If
                        strNewFieldName = String.Format(recordFormat, j.ToString, "NumOfWeights", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(strNewFieldName) Then
                            m_objTableRecordToAdd(strNewFieldName) = m_objRecordDatax.NumOfWeights
                        End If

                    Next
                Else
                    ' Four-scale path: Common is again written unchecked, then Scale1 to Scale4 go
                    ' through the same Contains checks.
                    Dim ttt As Object = m_objQueueRecord.ControllerScaleDataBro(ScalesTypes.Common)
                    m_objTableRecordToAdd(ScalesTypes.Common.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(ttt.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypes.Common.ToString & "_DailyGain") = String.Format(outfmt, WeightToViewNoFormat(CSng(ttt.DailyGain / 1000)))
                    m_objTableRecordToAdd(ScalesTypes.Common.ToString & "_Uniformity") = ttt.Uniformity
                    m_objTableRecordToAdd(ScalesTypes.Common.ToString & "_NumOfWeights") = ttt.NumOfWeights


                    For j As ScalesTypes = ScalesTypes.Scale1 To ScalesTypes.Scale4
                        Dim m_objRecordDatax As Object = m_objQueueRecord.ControllerScaleDataBro(j)
                        strNewFieldName = String.Format(recordFormat, j.ToString, "Weight", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(strNewFieldName) Then
                            m_objTableRecordToAdd(strNewFieldName) = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordDatax.Weight / 1000)))
                        End If

                        strNewFieldName = String.Format(recordFormat, j.ToString, "DailyGain", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(strNewFieldName) Then
                            m_objTableRecordToAdd(strNewFieldName) = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordDatax.DailyGain / 1000)))
                        End If

                        strNewFieldName = String.Format(recordFormat, j.ToString, "Uniformity", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(strNewFieldName) Then
                            m_objTableRecordToAdd(strNewFieldName) = m_objRecordDatax.Uniformity
                        End If
                        strNewFieldName = String.Format(recordFormat, j.ToString, "NumOfWeights", "_")
                        If m_objTableRecordToAdd.Table.Columns.Contains(strNewFieldName) Then
                            m_objTableRecordToAdd(strNewFieldName) = m_objRecordDatax.NumOfWeights
                        End If

                    Next

                End If

            Case Else
                ' Bre columns are written without Contains checks, so each name here must match
                ' one that InitializeTable created. Bre mode has no DailyGain column, so the
                ' parsed gain is not stored.
                If PP_Typt5 Then
                    ' Female, Male, Scale1 and Scale2 are read from indices 0 to 3 of
                    ' ControllerScaleDataBre.
                    m_objRecordData = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Female)
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Female.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordData.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Female.ToString & "_Uniformity") = m_objRecordData.Uniformity
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Female.ToString & "_NumOfWeights") = m_objRecordData.NumOfWeights

                    m_objRecordData = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Male)
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Male.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordData.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Male.ToString & "_Uniformity") = m_objRecordData.Uniformity
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Male.ToString & "_NumOfWeights") = m_objRecordData.NumOfWeights

                    m_objRecordData = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Scale1)
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale1.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordData.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale1.ToString & "_Uniformity") = m_objRecordData.Uniformity
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale1.ToString & "_NumOfWeights") = m_objRecordData.NumOfWeights

                    m_objRecordData = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Scale2)
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale2.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordData.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale2.ToString & "_Uniformity") = m_objRecordData.Uniformity
                    m_objTableRecordToAdd(ScalesTypesBreOldPlatinum.Scale2.ToString & "_NumOfWeights") = m_objRecordData.NumOfWeights
                Else
                    ' Four-scale Bre path: Female and Male, then Scale1 to Scale4, at indices 0 to
                    ' 5.
                    m_objRecordData = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Female)
                    m_objTableRecordToAdd(ScalesTypesBre.Female.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordData.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesBre.Female.ToString & "_Uniformity") = m_objRecordData.Uniformity
                    m_objTableRecordToAdd(ScalesTypesBre.Female.ToString & "_NumOfWeights") = m_objRecordData.NumOfWeights

                    m_objRecordData = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Male)
                    m_objTableRecordToAdd(ScalesTypesBre.Male.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordData.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesBre.Male.ToString & "_Uniformity") = m_objRecordData.Uniformity
                    m_objTableRecordToAdd(ScalesTypesBre.Male.ToString & "_NumOfWeights") = m_objRecordData.NumOfWeights

                    m_objRecordData = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Scale1)
                    m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordData.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString & "_Uniformity") = m_objRecordData.Uniformity
                    m_objTableRecordToAdd(ScalesTypesBre.Scale1.ToString & "_NumOfWeights") = m_objRecordData.NumOfWeights

                    m_objRecordData = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Scale2)
                    m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordData.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString & "_Uniformity") = m_objRecordData.Uniformity
                    m_objTableRecordToAdd(ScalesTypesBre.Scale2.ToString & "_NumOfWeights") = m_objRecordData.NumOfWeights

                    m_objRecordData = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Scale3)
                    m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordData.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString & "_Uniformity") = m_objRecordData.Uniformity
                    m_objTableRecordToAdd(ScalesTypesBre.Scale3.ToString & "_NumOfWeights") = m_objRecordData.NumOfWeights

                    m_objRecordData = m_objQueueRecord.ControllerScaleDataBre(ScalesTypesBre.Scale4)
                    m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString & "_Weight") = String.Format(outfmt, WeightToViewNoFormat(CSng(m_objRecordData.Weight / 1000)))
                    m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString & "_Uniformity") = m_objRecordData.Uniformity
                    m_objTableRecordToAdd(ScalesTypesBre.Scale4.ToString & "_NumOfWeights") = m_objRecordData.NumOfWeights
                End If

        End Select


        ' The row joins the table only here, after every column is set. An exception earlier in
        ' this method leaves the dequeued record out of the table.
        m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)
    End Sub

End Class
