' Turns scale history blocks read from a controller into rows of a DataTable, in broiler or
' breeder mode as AsBroBre reports. InitializeTable picks one of four layouts from that mode and
' the controller type, builds the column names, sets PP_Typt5 and measures the record size before
' the table is created, so it has to run ahead of the other members. CopyData walks conv_buf
' record by record, decodes each into a fresh ScaleHistoryRecordData in the layout's fixed scale
' order and queues it. AddReceivedRecordToDB later dequeues one record per call, scales and
' formats its weights and adds a row. PrepareMDT and ConvertDataFromStructureToDataTable hide the
' fields and columns the chosen layout does not have.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio



''' <summary>
''' Shares its state between methods through fields: PP_Typt5 and the column-count lists are set by
''' InitializeTable, m_objHistoryRecord is rebuilt per record by CopyData, and m_objRecordsQueue
''' carries decoded records from CopyData to AddReceivedRecordToDB.
''' </summary>
Public  Class HistoryScalesBroBreAsBroNew
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Column prefixes and array slots for the broiler layout when PP_Typt5 is set: Common is slot
    ''' 0, then Scale1 and Scale2. Member names become column names through ToString, so renaming a
    ''' member renames its columns.
    ''' </summary>
    Private Enum ScalesTypesOldPlatinum
        Common = 0
        Scale1
        Scale2
        TotalScales
    End Enum

    ''' <summary>
    ''' Breeder counterpart used when PP_Typt5 is set: Female and Male take slots 0 and 1, so Scale1
    ''' and Scale2 sit at 2 and 3, and TotalScales is 4.
    ''' </summary>
    Private Enum ScalesTypesBreOldPlatinum
        Female = 0
        Male
        Scale1
        Scale2
        TotalScales
    End Enum

    ''' <summary>
    ''' Broiler layout for the other controller types, five scales from Common (0) to Scale4 (4).
    ''' CopyData also uses its values 2 to 5 as breeder slot indices.
    ''' </summary>
    Private Enum ScalesTypes
        Common = 0
        Scale1
        Scale2
        Scale3
        Scale4
        TotalScales
    End Enum

    ''' <summary>
    ''' Breeder layout for the other controller types: Female 0, Male 1, Scale1 to Scale4 at 2 to 5.
    ''' Its member names are the breeder column prefixes in InitializeTable and
    ''' AddReceivedRecordToDB.
    ''' </summary>
    Public Enum ScalesTypesBre
        Female = 0
        Male
        Scale1
        Scale2
        Scale3
        Scale4
        TotalScales
    End Enum


    ''' <summary>
    ''' One history record as CopyData decodes it: growth day, the controller's record index, and
    ''' per-scale data in both a broiler and a breeder array, whichever mode is active.
    ''' </summary>
    Private Structure ScaleHistoryRecordData

        Dim GrowthDay As Short
        Dim RecordIndex As UShort
        Dim ControllerScaleDataBro() As ControllerScaleHistoryData
        Dim ControllerScaleDataBre() As ControllerScaleHistoryData

        ''' <summary>
        ''' VB array sizes are upper bounds, so NofScales gives NofScales+1 elements in each array;
        ''' New(4) gives slots 0 to 4, enough for Common to Scale4. Both arrays always get the same
        ''' length.
        ''' </summary>
        Public Sub New(ByVal NofScales As Integer)
            Me.ControllerScaleDataBro = New ControllerScaleHistoryData(NofScales) {}
            Me.ControllerScaleDataBre = New ControllerScaleHistoryData(NofScales) {}
        End Sub

    End Structure

    ''' <summary>
    ''' Raw values as read from conv_buf. AddReceivedRecordToDB divides Weight, DailyGain and
    ''' StandardDev by 1000 before display and writes Uniformity, CV and NumOfWeights unchanged.
    ''' DailyGain is the only signed field, so a gain can be negative.
    ''' </summary>
    Private Structure ControllerScaleHistoryData
        Dim Uniformity As UShort
        Dim NumOfWeights As UShort
        Dim Weight As UShort
        Dim DailyGain As Short
        Dim StandardDev As UShort
        Dim CV As UShort
    End Structure

    ''' <summary>
    ''' Places the separator between the two parts: String.Format(recordFormat, "Scale1", "Weight",
    ''' "_") gives "Scale1_Weight", the same shape InitializeTable builds from enum name plus
    ''' suffix.
    ''' </summary>
    Private Const recordFormat As String = "{0}{2}{1}"

    Private m_enumToScale As ScalesTypes
    ''' <summary>
    ''' Broiler column suffixes, in the order the columns are added for each scale. Its count of six
    ''' sets the broiler column totals: 6*3+1 = 19 with PP_Typt5, 6*5+1 = 31 otherwise.
    ''' </summary>
    Private m_listStrScaleTableColumnsSuffix As New List(Of String)(New String() {
        "_Weight",
        "_DailyGain",
        "_Uniformity",
        "_StandardDev",
        "_CV",
        "_NumOfWeights"
        })
    Private m_listStrMultiLanguageFileColumnsKey As New List(Of String)(
        New String() {
        "ScaleHistoryColumnsHeader_BroNew"
        })
    ''' <summary>
    ''' Filled by InitializeTable with the broiler column count; SetRowsAndColsNum reads only
    ''' element 0.
    ''' </summary>
    Private m_listIntNOFColumnsPerScaleMode As New List(Of Integer)


    Private m_enumToScaleBre As ScalesTypesBre

    ''' <summary>
    ''' Breeder suffixes have no DailyGain, so each breeder scale has five columns: 5*4+1 = 21 with
    ''' PP_Typt5, 5*6+1 = 31 otherwise.
    ''' </summary>
    Private m_listStrScaleTableColumnsSuffixBre As New List(Of String)(New String() {
        "_Weight",
        "_Uniformity",
        "_StandardDev",
        "_CV",
        "_NumOfWeights"
        })
    Private m_listStrMultiLanguageFileColumnsKeyBre As New List(Of String)(
        New String() {
        "ScaleHistoryColumnsHeader_BreNew"
        })
    ''' <summary>
    ''' Breeder counterpart of m_listIntNOFColumnsPerScaleMode, cleared and refilled whenever
    ''' InitializeTable takes the breeder branch.
    ''' </summary>
    Private m_listIntNOFColumnsPerScaleModeBre As New List(Of Integer)


    ''' <summary>
    ''' Set by InitializeTable and read by CopyData, PrepareMDT and AddReceivedRecordToDB to pick
    ''' the smaller layout (three broiler or four breeder slots). It stays False until
    ''' InitializeTable runs, so the larger layout applies before then.
    ''' </summary>
    Private PP_Typt5 As Boolean

    Public Sub New()
        MyBase.New()
        Me._ShowColumnsHeader = True
        Me.m_strTableName = "Scale History"
        Me.select_last_row = True

        ' The same command id is written into each error log entry made by CopyData and
        ' GetScaleData.
        Me.m_intTableCommandID = 96

    End Sub

    Public Overrides Property TableDB() As System.Data.DataTable
        Get
            Return MyBase.TableDB
        End Get
        Set(ByVal value As DataTable)
            MyBase.TableDB = value
            If value IsNot Nothing Then
                Dim rowscount As Integer = value.Rows.Count
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter reads the mode from m_objProgramSetup, so each Select Case on AsBroBre in this
    ''' class follows the program setup at the moment of the call.
    ''' </summary>
    Public Overrides Property AsBroBre As DalnoMex.BroAsBre
        Get
            Return CType(Me.m_objProgramSetup.AsBroBre, BroAsBre)
        End Get
        Set(value As BroAsBre)
            Me.m_enumAsBroBre = value
        End Set
    End Property

    ''' <summary>
    ''' Builds the column names for the active layout, records the column count, sizes a sample
    ''' record for m_intRecordSize and finally creates the table; PP_Typt5 set here steers CopyData,
    ''' PrepareMDT and AddReceivedRecordToDB afterwards.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Dim scale_num As Integer


        ' AS_BRO takes the broiler branch; any other value takes the breeder branch.
        Select Case Me.AsBroBre
            Case BroAsBre.AS_BRO
                ' Cleared so that element 0, the one SetRowsAndColsNum reads, is the count from
                ' this call.
                Me.m_listIntNOFColumnsPerScaleMode.Clear()
                Select Case Me.m_enumPlatinumType
                    Case ControllerType.PRO_PLATINUM, ControllerType.PRO_PLATINUM_T4
                        ' Sized as the record CopyData reads on this path: broiler slots 0 to 2
                        ' and breeder slots 0 to 3 (Female to Scale2).
                        Dim objRecordT5 As New ScaleHistoryRecordData(2)
                        ReDim objRecordT5.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Scale2)
                        Me.m_objHistoryRecord = objRecordT5
                        Me.m_listIntNOFColumnsPerScaleMode.Add((Me.m_listStrScaleTableColumnsSuffix.Count * 3) + 1) ' +1 for GrowthDay column
                        ' Common, Scale1 and Scale2 each take all six suffixes, giving 18 names
                        ' such as "Common_Weight" and "Scale2_NumOfWeights".
                        For scale As ScalesTypes = ScalesTypes.Common To ScalesTypes.Scale2
                            For scale_num = 0 To Me.m_listStrScaleTableColumnsSuffix.Count - 1
                                Me.m_strListDBTableColumnsNames.Add(
                                    scale.ToString & Me.m_listStrScaleTableColumnsSuffix.Item(scale_num))
                            Next
                        Next
                        ' Appends the same count a second time; only element 0 of the list is
                        ' read.
                        Me.m_listIntNOFColumnsPerScaleMode.Add((Me.m_listStrScaleTableColumnsSuffix.Count * 3) + 1)
                        Me.PP_Typt5 = True
                    Case Else
                        ' Five slots per array, Common to Scale4. This sizing feeds only the
                        ' record size measured below, since CopyData builds its own record per
                        ' entry.
                        Me.m_objHistoryRecord = New ScaleHistoryRecordData(4)
                        Me.m_listIntNOFColumnsPerScaleMode.Add((Me.m_listStrScaleTableColumnsSuffix.Count * 5) + 1) ' +1 for GrowthDay column
                        ' Five scales times six suffixes gives 30 names; with GrowthDay that is
                        ' the 31 counted above.
                        For scale As ScalesTypes = ScalesTypes.Common To ScalesTypes.Scale4
                            For scale_num = 0 To Me.m_listStrScaleTableColumnsSuffix.Count - 1
                                Me.m_strListDBTableColumnsNames.Add(
                                    scale.ToString & Me.m_listStrScaleTableColumnsSuffix.Item(scale_num))
                            Next
                        Next
                        Me.m_listIntNOFColumnsPerScaleMode.Add((Me.m_listStrScaleTableColumnsSuffix.Count * 5) + 1)
                        Me.PP_Typt5 = False
                End Select
            Case Else
                Me.m_listIntNOFColumnsPerScaleModeBre.Clear()
                Select Case Me.m_enumPlatinumType
                    ' Only the four controller types listed here get the smaller breeder layout;
                    ' every other type falls to Case Else.
                    Case CType(1102, ControllerType), CType(1107, ControllerType), CType(1109, ControllerType), CType(1118, ControllerType)
                        ' New(4) gives five slots, which covers Female to Scale2 (0 to 3) of
                        ' ScalesTypesBreOldPlatinum.
                        Me.m_objHistoryRecord = New ScaleHistoryRecordData(4)

                        Me.m_listIntNOFColumnsPerScaleModeBre.Add(
                            (Me.m_listStrScaleTableColumnsSuffixBre.Count * 4) + 1)


                        ' Female, Male, Scale1 and Scale2 each take the five breeder suffixes, 20
                        ' names such as "Female_Weight" and "Scale2_CV".
                        For scale_type As ScalesTypesBreOldPlatinum = ScalesTypesBreOldPlatinum.Female To _
                            ScalesTypesBreOldPlatinum.Scale2
                            For scale_num = 0 To Me.m_listStrScaleTableColumnsSuffixBre.Count - 1
                                Me.m_strListDBTableColumnsNames.Add(
                                    scale_type.ToString & Me.m_listStrScaleTableColumnsSuffixBre.Item(scale_num))
                            Next
                        Next
                        Me.m_listIntNOFColumnsPerScaleModeBre.Add(
                            (Me.m_listStrScaleTableColumnsSuffixBre.Count * 4) + 1)
                        Me.PP_Typt5 = True
                    Case Else
                        ' New(6) gives seven slots, covering Female to Scale4 (0 to 5).
                        Me.m_objHistoryRecord = New ScaleHistoryRecordData(6)

                        Me.m_listIntNOFColumnsPerScaleModeBre.Add(
                            (Me.m_listStrScaleTableColumnsSuffixBre.Count * 6) + 1)

                        ' Six scales times five suffixes gives 30 names, 31 columns with
                        ' GrowthDay.
                        For scale_type As ScalesTypesBre = ScalesTypesBre.Female To ScalesTypesBre.Scale4
                            For scale_num = 0 To Me.m_listStrScaleTableColumnsSuffixBre.Count - 1
                                Me.m_strListDBTableColumnsNames.Add(
                                    scale_type.ToString & Me.m_listStrScaleTableColumnsSuffixBre.Item(scale_num))
                            Next
                        Next
                        Me.m_listIntNOFColumnsPerScaleModeBre.Add(
                            (Me.m_listStrScaleTableColumnsSuffixBre.Count * 6) + 1)
                        Me.PP_Typt5 = False
                End Select
        End Select
        ' The size is measured on the record built in the branch above, so changing the array
        ' lengths there changes m_intRecordSize for this table.
        Me.struct_size = Utilities.sizeof(Me.m_objHistoryRecord)
        Me.m_intRecordSize = struct_size
        ' The sample record has served only for measuring; CopyData creates a new record for each
        ' entry it decodes.
        Utilities.DisposeObject(Me.m_objHistoryRecord)
        Me.m_strListOrganiseColumnsToIgnore.AddRange(New String() {"GROWTHDAY"})

        ' Runs last so the column names, record size and ignore list are all in place when the
        ' table is created.
        Call Me.CreateHistoryDBTable()
    End Sub

    ''' <summary>
    ''' Decodes m_intNofRecordsInBlock records laid end to end in conv_buf, each into a new
    ''' ScaleHistoryRecordData, and queues them for AddReceivedRecordToDB. ArrIndex is not reset
    ''' between records, so each one is read from where the previous one stopped; a layout that
    ''' reads one field too many or too few shifts every later record in the block.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim ArrIndex As Integer = 1
        For i As Integer = 0 To Me.m_intNofRecordsInBlock - 1
            Try

                ' Buffer order for this layout: GrowthDay, RecordIndex, broiler Scale1, Scale2,
                ' Common, then breeder Scale1, Scale2, Male, Female. Reads follow that sequence
                ' and not slot numbers, so the loops and single calls below must stay in this
                ' order.
                If Me.PP_Typt5 Then
                    'go into Pro Plaruinum Type T5
                    Me.m_objHistoryRecord = New ScaleHistoryRecordData(7)
                    ' GrowthDay and RecordIndex follow data_direction, while each GetScaleData
                    ' call reads with FromByteToAny whatever data_direction is.
                    Utilities.ElementConverterA(conv_buf, Me.m_objHistoryRecord.GrowthDay, data_direction, ArrIndex)
                    Utilities.ElementConverterA(conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, ArrIndex)

                    ' Slots 1 and 2 only; Common, slot 0, is read after them because it follows
                    ' them in the buffer.
                    For scale As ScalesTypesOldPlatinum = ScalesTypesOldPlatinum.Scale1 To ScalesTypesOldPlatinum.Scale2 
                        Call Me.GetScaleData(Me.m_objHistoryRecord.ControllerScaleDataBro(scale), ArrIndex)
                    Next
                    Call Me.GetScaleData(Me.m_objHistoryRecord.ControllerScaleDataBro(ScalesTypesOldPlatinum.Common), ArrIndex)

                    ' Breeder slots 2 and 3 first; Male and Female follow, Male before Female.
                    For scale As ScalesTypesBreOldPlatinum = ScalesTypesBreOldPlatinum.Scale1 To ScalesTypesBreOldPlatinum.Scale2 
                        Call Me.GetScaleData(Me.m_objHistoryRecord.ControllerScaleDataBre(scale), ArrIndex)
                    Next
                    Call Me.GetScaleData(Me.m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Male), ArrIndex)

                    Call Me.GetScaleData(Me.m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBreOldPlatinum.Female), ArrIndex)
                Else

                    ' New(11) gives twelve slots per array, more than the indices used below.
                    Me.m_objHistoryRecord = New ScaleHistoryRecordData(11)
                    Utilities.ElementConverterA(conv_buf, Me.m_objHistoryRecord.GrowthDay, data_direction, ArrIndex)
                    Utilities.ElementConverterA(conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, ArrIndex)

                    ' Buffer order for this layout: GrowthDay, RecordIndex, broiler Scale1 to
                    ' Scale4, Common, then four breeder scales, Male, Female.
                    For scale As ScalesTypes = ScalesTypes.Scale1 To ScalesTypes.Scale4
                        Call Me.GetScaleData(Me.m_objHistoryRecord.ControllerScaleDataBro(scale), ArrIndex)
                    Next
                    Call Me.GetScaleData(Me.m_objHistoryRecord.ControllerScaleDataBro(ScalesTypes.Common), ArrIndex)

                    ' ScalesTypes values Scale2 (2) through TotalScales (5) serve as breeder
                    ' indices, which in ScalesTypesBre numbering are Scale1 to Scale4, so four
                    ' breeder scale blocks are read here.
                    For scale As ScalesTypes = ScalesTypes.Scale2 To ScalesTypes.TotalScales
                        Call Me.GetScaleData(Me.m_objHistoryRecord.ControllerScaleDataBre(scale), ArrIndex)
                    Next
                    Call Me.GetScaleData(Me.m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBre.Male), ArrIndex)
                    Call Me.GetScaleData(Me.m_objHistoryRecord.ControllerScaleDataBre(ScalesTypesBre.Female), ArrIndex)
                End If
            Catch ex As Exception
                ' A decoding error is logged and the loop carries on: the partly filled record is
                ' still queued below, and ArrIndex stays wherever the failing read left it.
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
            End Try
            Try
                ' After the loop this holds the RecordIndex of the last record in the block.
                Me.m_intCurrentPCIndex = CLng(m_objHistoryRecord.RecordIndex)
                Me.m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Catch ex As Exception
                Utilities.DisposeObject(Me.m_objHistoryRecord)
                Utilities.WriteErrorToFile("HistoryScale", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
                ' A queue failure ends the whole block: the record is disposed, the error logged,
                ' and a new Exception carrying the original text is raised, so later records in
                ' the block are not read.
                Throw New Exception(ex.ToString)
            End Try

            Utilities.DisposeObject(Me.m_objHistoryRecord)

        Next

    End Sub

    ''' <summary>
    ''' Reads one scale block of six fields in buffer order Uniformity, NumOfWeights, Weight,
    ''' DailyGain, StandardDev, CV, which differs from the column order and must match the
    ''' controller's layout. index is ByRef, so the caller's position moves past the block. Errors
    ''' are logged and not re-raised, leaving CopyData to continue.
    ''' </summary>
    Private Sub GetScaleData(ByRef OutputRecordData As ControllerScaleHistoryData, ByRef index As Integer)
        Try

            Utilities.ElementConverterA(conv_buf, OutputRecordData.Uniformity, DataDirection.FromByteToAny, index)

            Utilities.ElementConverterA(conv_buf, OutputRecordData.NumOfWeights, DataDirection.FromByteToAny, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.Weight, DataDirection.FromByteToAny, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.DailyGain, DataDirection.FromByteToAny, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.StandardDev, DataDirection.FromByteToAny, index)
            Utilities.ElementConverterA(conv_buf, OutputRecordData.CV, DataDirection.FromByteToAny, index)


        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryScale", "GetScaleData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Takes the column total from element 0 of the list for the mode: 19 or 31 for broiler, 21 or
    ''' 31 for breeder. The row count comes from the live table, so it changes as rows are added.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Select Case Me.AsBroBre
            Case BroAsBre.AS_BRO
                Me.m_intTableTotalColumns = Me.m_listIntNOFColumnsPerScaleMode(0)
            Case Else
                Me.m_intTableTotalColumns = Me.m_listIntNOFColumnsPerScaleModeBre(0)
        End Select

        Me.m_intTableTotalRows = Me.m_dtObjTableDB.Rows.Count

    End Sub

    ''' <summary>
    ''' Works on a copy so RecordIndex stays in m_dtObjTableDB, where AddReceivedRecordToDB writes
    ''' it, while the grid receives every other column.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim dt As DataTable = Nothing
        dt = Me.m_dtObjTableDB.Copy
        dt.Columns.Remove("RecordIndex")
        'TABLE_DB must return the table in the correct column order
        dg_table.CopyOverRows(dt)
    End Sub

    ''' <summary>
    ''' Drops MDT rows for fields the current layout has no column for. Broiler mode drops every
    ''' breeder field and, with PP_Typt5, broiler Scale3 and Scale4 as well; breeder mode drops
    ''' every broiler field and, with PP_Typt5, breeder Scale3 and Scale4.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Select Case Me.AsBroBre
            Case BroAsBre.AS_BRO
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Female_NumOfWeights")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Male_NumOfWeights")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale1_NumOfWeights")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale2_NumOfWeights")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_NumOfWeights")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_NumOfWeights")
                ' The PP_Typt5 broiler table has only Common, Scale1 and Scale2 columns, so the
                ' Scale3 and Scale4 entries go too.
                If PP_Typt5 Then
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Weight")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_DailyGain")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Uniformity")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_StandardDev")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_CV")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_NumOfWeights")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Weight")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_DailyGain")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Uniformity")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_StandardDev")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_CV")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_NumOfWeights")
                End If
            Case Else
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_DailyGain")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Common_NumOfWeights")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_DailyGain")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale1_NumOfWeights")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_DailyGain")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale2_NumOfWeights")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_DailyGain")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale3_NumOfWeights")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Weight")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_DailyGain")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_Uniformity")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_StandardDev")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_CV")
                Me.RemoveRowMDTByFieldName("HistoryScalesBroNew_Scale4_NumOfWeights")

                ' The PP_Typt5 breeder table stops at Scale2, so the breeder Scale3 and Scale4
                ' entries go too.
                If PP_Typt5 Then
                    Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Weight")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_Uniformity")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_StandardDev")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_CV")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale3_NumOfWeights")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Weight")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_Uniformity")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_StandardDev")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_CV")
                    Me.RemoveRowMDTByFieldName("HistoryScalesBreNew_Scale4_NumOfWeights")
                End If
        End Select

        ' Called after the removals so the base class works on the trimmed set of rows.
        Return MyBase.PrepareMDT(SelectedLanguage, isWeb)
    End Function

    ''' <summary>
    ''' Consumes one queued record per call: builds a new row with GrowthDay, RecordIndex and the
    ''' scale values of the current layout, then adds it to m_dtObjTableDB. The mode and PP_Typt5
    ''' must match those in force when CopyData queued the record, or the slots read here are not
    ''' the ones filled.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()
        Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue()
        Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow()
        Me.m_objTableRecordToAdd.Item("GrowthDay") = Me.m_objQueueRecord.GrowthDay
        Me.m_objTableRecordToAdd.Item("RecordIndex") = Me.m_objQueueRecord.RecordIndex
        ' RecordIndex is also kept in m_intListAddedIndexes, read back from the row through Val.
        Me.m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd.Item("RecordIndex")))

        Dim tmp_output As ControllerScaleHistoryData
        ' Weight-type values get three decimals, or two when weight_unit is LBS. A raw Weight of
        ' 2345 goes to WeightToViewNoFormat as 2.345, and the result is formatted, e.g. 2.345 as
        ' "2.345".
        Dim str_format_to_use As String = "{0:0.000}"
        If Me.weight_unit = WeightUnits.LBS Then
            str_format_to_use = "{0:0.00}"
        End If
        Dim scale_col_name As String
        Select Case Me.AsBroBre()
            Case BroAsBre.AS_BRO
                If Me.PP_Typt5 Then
                    ' Declared with no type or initializer, so it is Object and the member reads
                    ' below are late bound.
                    Dim scale_data
                    scale_data = Me.m_objQueueRecord.ControllerScaleDataBro(ScalesTypesOldPlatinum.Common)

                    ' Common columns are written without a Columns.Contains check. Only Weight,
                    ' DailyGain, Uniformity and NumOfWeights are set on this path;
                    ' Common_StandardDev and Common_CV are not assigned.
                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesOldPlatinum.Common.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(scale_data.Weight / 1000))
                    ' DailyGain is signed, so a raw -150 reaches WeightToViewNoFormat as -0.15.
                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesOldPlatinum.Common.ToString & "_DailyGain") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(scale_data.DailyGain / 1000))
                    Me.m_objTableRecordToAdd.Item(
                                ScalesTypesOldPlatinum.Common.ToString & "_Uniformity") =
                                scale_data.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                                ScalesTypesOldPlatinum.Common.ToString & "_NumOfWeights") =
                                scale_data.NumOfWeights


                    ' Slots 1 and 2 get the same four values as Common; StandardDev and CV are
                    ' again not written here.
                    For scale As ScalesTypesOldPlatinum = ScalesTypesOldPlatinum.Scale1 To _
                        ScalesTypesOldPlatinum.Scale2
                        scale_data = Me.m_objQueueRecord.ControllerScaleDataBro(scale)
                        'Will avoid adding the field if the field does not exist in the table
                        scale_col_name = String.Format(recordFormat, scale.ToString, "Weight", "_")

                        If Me.m_objTableRecordToAdd.Table.Columns.Contains(scale_col_name) Then
                            Me.m_objTableRecordToAdd.Item(scale_col_name) =
                            String.Format(str_format_to_use, Me.WeightToViewNoFormat(scale_data.Weight / 1000))
                        End If

                        scale_col_name = String.Format(recordFormat, scale.ToString, "DailyGain", "_")
                        If Me.m_objTableRecordToAdd.Table.Columns.Contains(scale_col_name) Then
                            Me.m_objTableRecordToAdd.Item(scale_col_name) =
                            String.Format(str_format_to_use, Me.WeightToViewNoFormat(scale_data.DailyGain / 1000))
                        End If
                        scale_col_name = String.Format(recordFormat, scale.ToString, "Uniformity", "_")
                        If Me.m_objTableRecordToAdd.Table.Columns.Contains(scale_col_name) Then
                            Me.m_objTableRecordToAdd.Item(scale_col_name) = scale_data.Uniformity
                        End If
                        scale_col_name = String.Format(recordFormat, scale.ToString, "NumOfWeights", "_")
                        If Me.m_objTableRecordToAdd.Table.Columns.Contains(scale_col_name) Then
                            Me.m_objTableRecordToAdd.Item(scale_col_name) = scale_data.NumOfWeights
                        End If
                    Next
                Else


                    ' Non-T5 broiler writes all six values for Common and for Scale1 to Scale4.
                    ' StandardDev gets the same /1000 and formatting as Weight, while Uniformity
                    ' and CV are written raw.
                    Dim scale_data
                    scale_data = Me.m_objQueueRecord.ControllerScaleDataBro(ScalesTypes.Common)

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypes.Common.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(scale_data.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypes.Common.ToString & "_DailyGain") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(scale_data.DailyGain / 1000))
                    Me.m_objTableRecordToAdd.Item(
                                ScalesTypes.Common.ToString & "_Uniformity") =
                                scale_data.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                                ScalesTypes.Common.ToString & "_StandardDev") =
                                String.Format(str_format_to_use, Me.WeightToViewNoFormat(scale_data.StandardDev / 1000))
                    Me.m_objTableRecordToAdd.Item(
                                ScalesTypes.Common.ToString & "_CV") =
                                scale_data.CV

                    Me.m_objTableRecordToAdd.Item(
                                ScalesTypes.Common.ToString & "_NumOfWeights") =
                                scale_data.NumOfWeights

                    ' Names come from recordFormat, e.g. "Scale3_CV", each write guarded so a
                    ' column absent from the table is skipped.
                    For scale As ScalesTypes = ScalesTypes.Scale1 To _
                        ScalesTypes.Scale4
                        scale_data = Me.m_objQueueRecord.ControllerScaleDataBro(scale)
                        'Will avoid adding the field if the field does not exist in the table
                        scale_col_name = String.Format(recordFormat, scale.ToString, "Weight", "_")

                        If Me.m_objTableRecordToAdd.Table.Columns.Contains(scale_col_name) Then
                            Me.m_objTableRecordToAdd.Item(scale_col_name) =
                            String.Format(str_format_to_use, Me.WeightToViewNoFormat(scale_data.Weight / 1000))
                        End If

                        scale_col_name = String.Format(recordFormat, scale.ToString, "DailyGain", "_")
                        If Me.m_objTableRecordToAdd.Table.Columns.Contains(scale_col_name) Then
                            Me.m_objTableRecordToAdd.Item(scale_col_name) =
                            String.Format(str_format_to_use, Me.WeightToViewNoFormat(scale_data.DailyGain / 1000))
                        End If
                        scale_col_name = String.Format(recordFormat, scale.ToString, "Uniformity", "_")
                        If Me.m_objTableRecordToAdd.Table.Columns.Contains(scale_col_name) Then
                            Me.m_objTableRecordToAdd.Item(scale_col_name) = scale_data.Uniformity
                        End If
                        scale_col_name = String.Format(recordFormat, scale.ToString, "StandardDev", "_")
                        If Me.m_objTableRecordToAdd.Table.Columns.Contains(scale_col_name) Then
                            Me.m_objTableRecordToAdd.Item(scale_col_name) =
                            String.Format(str_format_to_use, Me.WeightToViewNoFormat(scale_data.StandardDev / 1000))
                        End If
                        scale_col_name = String.Format(recordFormat, scale.ToString, "CV", "_")
                        If Me.m_objTableRecordToAdd.Table.Columns.Contains(scale_col_name) Then
                            Me.m_objTableRecordToAdd.Item(scale_col_name) = scale_data.CV
                        End If

                        scale_col_name = String.Format(recordFormat, scale.ToString, "NumOfWeights", "_")
                        If Me.m_objTableRecordToAdd.Table.Columns.Contains(scale_col_name) Then
                            Me.m_objTableRecordToAdd.Item(scale_col_name) = scale_data.NumOfWeights
                        End If
                    Next


                End If

            Case Else
                ' Female, Male, Scale1 and Scale2 each get Weight, Uniformity and NumOfWeights;
                ' StandardDev and CV are not written on this path. Nothing is checked first, so
                ' each of these names must exist among the columns InitializeTable built.
                If Me.PP_Typt5 Then
                    Dim scale_data_bre As ControllerScaleHistoryData
                    scale_data_bre = Me.m_objQueueRecord.ControllerScaleDataBre(
                        ScalesTypesBreOldPlatinum.Female)

                    ' tmp_output receives a copy of the structure, so the writes below read from
                    ' that copy.
                    tmp_output = scale_data_bre

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesBreOldPlatinum.Female.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBreOldPlatinum.Female.ToString & "_Uniformity") =
                    tmp_output.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBreOldPlatinum.Female.ToString & "_NumOfWeights") =
                    tmp_output.NumOfWeights

                    scale_data_bre = Me.m_objQueueRecord.ControllerScaleDataBre(
                        ScalesTypesBreOldPlatinum.Male)

                    tmp_output = scale_data_bre

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesBreOldPlatinum.Male.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBreOldPlatinum.Male.ToString & "_Uniformity") =
                    tmp_output.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBreOldPlatinum.Male.ToString & "_NumOfWeights") =
                    tmp_output.NumOfWeights


                    scale_data_bre = Me.m_objQueueRecord.ControllerScaleDataBre(
                        ScalesTypesBreOldPlatinum.Scale1)
                    tmp_output = scale_data_bre

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesBreOldPlatinum.Scale1.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBreOldPlatinum.Scale1.ToString & "_Uniformity") =
                    tmp_output.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBreOldPlatinum.Scale1.ToString & "_NumOfWeights") =
                    tmp_output.NumOfWeights


                    scale_data_bre = Me.m_objQueueRecord.ControllerScaleDataBre(
                        ScalesTypesBreOldPlatinum.Scale2)
                    tmp_output = scale_data_bre

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesBreOldPlatinum.Scale2.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBreOldPlatinum.Scale2.ToString & "_Uniformity") =
                    tmp_output.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBreOldPlatinum.Scale2.ToString & "_NumOfWeights") =
                    tmp_output.NumOfWeights

                Else
                    ' Each of the six slots, Female to Scale4, gets all five breeder values:
                    ' Weight and StandardDev divided by 1000 and formatted, Uniformity and CV
                    ' written raw. There is no DailyGain, as breeder columns have none.
                    Dim scale_data_bre As ControllerScaleHistoryData
                    scale_data_bre = Me.m_objQueueRecord.ControllerScaleDataBre(
                        ScalesTypesBre.Female)

                    tmp_output = scale_data_bre

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesBre.Female.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Female.ToString & "_Uniformity") =
                    tmp_output.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Female.ToString & "_StandardDev") =
                    String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.StandardDev / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Female.ToString & "_CV") =
                    tmp_output.CV

                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Female.ToString & "_NumOfWeights") =
                    tmp_output.NumOfWeights

                    scale_data_bre = Me.m_objQueueRecord.ControllerScaleDataBre(
                        ScalesTypesBre.Male)

                    tmp_output = scale_data_bre

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesBre.Male.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Male.ToString & "_Uniformity") =
                    tmp_output.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Male.ToString & "_StandardDev") =
                    String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.StandardDev / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Male.ToString & "_CV") =
                    tmp_output.CV
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Male.ToString & "_NumOfWeights") =
                    tmp_output.NumOfWeights


                    scale_data_bre = Me.m_objQueueRecord.ControllerScaleDataBre(
                        ScalesTypesBre.Scale1)
                    tmp_output = scale_data_bre

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesBre.Scale1.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale1.ToString & "_Uniformity") =
                    tmp_output.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale1.ToString & "_StandardDev") =
                    String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.StandardDev / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale1.ToString & "_CV") =
                    tmp_output.CV
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale1.ToString & "_NumOfWeights") =
                    tmp_output.NumOfWeights


                    scale_data_bre = Me.m_objQueueRecord.ControllerScaleDataBre(
                        ScalesTypesBre.Scale2)
                    tmp_output = scale_data_bre

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesBre.Scale2.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale2.ToString & "_Uniformity") =
                    tmp_output.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale2.ToString & "_StandardDev") =
                    String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.StandardDev / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale2.ToString & "_CV") =
                    tmp_output.CV
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale2.ToString & "_NumOfWeights") =
                    tmp_output.NumOfWeights

                    ' Scale3 and Scale4 exist only in this layout, which is why PrepareMDT drops
                    ' their breeder fields when PP_Typt5 is set.
                    scale_data_bre = Me.m_objQueueRecord.ControllerScaleDataBre(
                        ScalesTypesBre.Scale3)
                    tmp_output = scale_data_bre

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesBre.Scale3.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale3.ToString & "_Uniformity") =
                    tmp_output.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale3.ToString & "_StandardDev") =
                    String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.StandardDev / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale3.ToString & "_CV") =
                    tmp_output.CV
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale3.ToString & "_NumOfWeights") =
                    tmp_output.NumOfWeights


                    scale_data_bre = Me.m_objQueueRecord.ControllerScaleDataBre(
                        ScalesTypesBre.Scale4)
                    tmp_output = scale_data_bre

                    Me.m_objTableRecordToAdd.Item(
                        ScalesTypesBre.Scale4.ToString & "_Weight") =
                        String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.Weight / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale4.ToString & "_Uniformity") =
                    tmp_output.Uniformity
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale4.ToString & "_StandardDev") =
                    String.Format(str_format_to_use, Me.WeightToViewNoFormat(tmp_output.StandardDev / 1000))
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale4.ToString & "_CV") =
                    tmp_output.CV
                    Me.m_objTableRecordToAdd.Item(
                    ScalesTypesBre.Scale4.ToString & "_NumOfWeights") =
                    tmp_output.NumOfWeights
                End If
        End Select

        ' The row is added only after every column for this record has been set; the queued record
        ' and the row reference are then passed to DisposeObject.
        Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)
        Utilities.DisposeObject(Me.m_objQueueRecord)
        Utilities.DisposeObject(Me.m_objTableRecordToAdd)

    End Sub

End Class
