' Presents one controller record of a five-stage curve as an editable grid. CopyData moves bytes
' between conv_buf and RDT5_Struct, and ConvertDataFromStructureToDataTable fills twelve rows: ten
' curve points, a stage header row and a stage offset row. UpdateStruct writes edited curve days
' and temperatures back into the structure. The two stage rows come from m_objDtForDownGrid, which
' UpdateDownGrid refills from StageDiff, and PrepareMDT relabels each stage as heat or cool from
' StageType. InitializeTable and SetRowsAndColsNum must run before conversion, because they create
' the down table's cells and set m_intTableTotalRows.
Imports DalnoMex
Imports SolnoLio
Imports System.Data
Imports System.Windows.Forms
Public Class RDT5Table
    Inherits cPlatinumProTable

#Region "Datatypes"
    ''' <summary>
    ''' Stage Type
    ''' </summary>
    Enum StageType
        ''' <summary>
        ''' Compared against each StageType byte in PrepareMDT, where 0 selects the Heat label and
        ''' any other value selects Cool.
        ''' </summary>
        HEAT = 0
        COOL = 1
    End Enum

    ''' <summary>
    ''' CopyData serializes these fields in its own order: Status, the five Diff values, ten
    ''' interleaved day/temperature pairs, then five interleaved type/offset pairs.
    ''' </summary>
    Protected Structure RDT5_Struct
        Dim Status As Byte
        ''' <summary>
        ''' Copied to and from the buffer but not shown in any grid cell by this class.
        ''' </summary>
        Dim Diff() As Single
        ''' <summary>
        ''' A day of 0 marks an unused curve point, whose stage columns are shown as EMPTY_CELL.
        ''' </summary>
        Dim Curve_Day() As UInt16
        Dim Curve_Temp() As Single
        Dim StageType() As Byte
        ''' <summary>
        ''' Offset added to each point's displayed temperature to give that stage's column value;
        ''' also shown on the last grid row.
        ''' </summary>
        Dim StageDiff() As Single

        ''' <summary>
        ''' Must run before any array access: ReDim(4) yields five elements and ReDim(9) ten,
        ''' matching STAGE_DIFF and STAGE_CURVE, which bound the loops in CopyData and the grid
        ''' code.
        ''' </summary>
        Public Sub Initialize()
            ReDim Diff(4)
            ReDim Curve_Day(9)
            ReDim Curve_Temp(9)
            ReDim StageType(4)
            ReDim StageDiff(4)
        End Sub

    End Structure
#End Region
#Region "Members"
    Protected m_listIntDevicesID As New List(Of Integer)
    Protected STAGE_DIFF As Byte = 5
    ''' <summary>
    ''' SetRowsAndColsNum adds 2 to this for the grid row count, so 10 curve points give 12 rows.
    ''' </summary>
    Protected STAGE_CURVE As Byte = 10
    Protected m_objArrayRdt As RDT5_Struct
    Protected m_boolUpdateDownGrid As Boolean = True
    ''' <summary>
    ''' Textual constant to set cell to as empty
    ''' </summary>
    Const EMPTY_CELL As String = "---"
#End Region
#Region "Methods"
    Public Sub New()
        m_intTableCommandID = 120
        _ShowColumnsHeader = True
        ' Creates the structure arrays; the down table created next stays empty until
        ' InitializeTable adds its columns and rows.
        m_objArrayRdt.Initialize()
        m_objDtForDownGrid = New DataTable
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Return true if the RDT is part of this system
    ''' </summary>
    Public ReadOnly Property IsRDTDefined() As Boolean
        Get
            Return m_objDevicesGroupsManager.IsDeviceConnected("RDT5", TypeOfIO.Defined)
        End Get
    End Property

    Public Overrides ReadOnly Property DownGridProperties() As GridProperties
        Get
            Dim result As GridProperties
            result.TotalColumns = m_objDtForDownGrid.Columns.Count
            result.TotalRows = m_objDtForDownGrid.Rows.Count
            ' Only one alignment entry is added, although the down table holds seven columns after
            ' InitializeTable.
            result.ColumnsAlignment = New List(Of DataGridViewContentAlignment)
            result.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
            result.Data = m_objDtForDownGrid

            Return result
        End Get
    End Property

#End Region
#Region "Functions"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The table holds a single structure, so the total data size equals one record.
        m_intRecordSize = Utilities.sizeof(m_objArrayRdt)
        m_intTotalTableDataSize = m_intRecordSize

        ' Each call appends cells, so a second call would leave 14 columns and 4 rows;
        ' UpdateDownGrid and the conversion code index rows 0–1 and columns 0–6.
        For i As Integer = 1 To 7 ' Columns 
            m_objDtForDownGrid.Columns.Add()
        Next

        For i1 As Integer = 1 To 2 '  Rows
            m_objDtForDownGrid.Rows.Add()
        Next

    End Sub
    ''' <summary>Check if "RDT" appear in the Menu</summary>
    ''' <returns>String for the Enable/Disable Menu Parameter</returns>
    ''' <remarks>
    ''' "" = Enable      
    ''' "PP_RDTNotIstalled" = Disable 
    ''' </remarks>
    Public Overrides Function TableMenuCanBeDisplay() As String

        ' Rebuilt on every call so the list reflects the devices currently defined.
        m_listIntDevicesID.Clear()
        Dim mReturn As String
        Dim RdtOnly1Device As Boolean

        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("RDT5", TypeOfIO.Defined) Then

            m_listIntDevicesID.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("RDT5", TypeOfIO.Defined, True))
            Dim deviceNumber As Byte

            ' Stops at the first device whose number is 1; otherwise deviceNumber keeps the last
            ' device's number. Example: numbers 3 then 1 exit on the second and enable the menu,
            ' while numbers 2 and 3 leave 3 and return the disable key.
            For index As Byte = 0 To m_listIntDevicesID.Count - 1
                deviceNumber = m_objDevicesGroupsManager.DeviceNumber(m_listIntDevicesID(index))
                If deviceNumber = 1 Then ' We Support only one Device
                    Exit For
                End If
            Next

            If deviceNumber = 1 Then
                RdtOnly1Device = True ' We Support only one Device
            End If
        End If

        If RdtOnly1Device = True Then
            mReturn = String.Empty
        Else
            mReturn = "PP_RDTNotIstalled"
        End If

        Return mReturn
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Ten curve rows plus the stage header and stage offset rows give 12, with the extra rows
        ' at indices 10 and 11.
        m_intTableTotalRows = STAGE_CURVE + 2
        m_intTableTotalColumns = 7
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        'Copy Data between the Structure and the ByteArray.
        Dim mindex As Integer
        Try
            mindex = 1 'this index begins at 1 and not 0, 
            'because the controller status is in the first byte of the data

            Utilities.ElementConverterA(conv_buf, m_objArrayRdt.Status, data_direction, mindex) ' One Byte
            ' All calls share mindex, so their order fixes the byte layout; a change here must
            ' keep reading and writing symmetric.
            For i As Integer = 0 To STAGE_DIFF - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt.Diff(i), data_direction, mindex) 'Float (4)
            Next

            ' Day and temperature are interleaved per point, not stored as two blocks as in the
            ' structure.
            For i32 As Integer = 0 To STAGE_CURVE - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt.Curve_Day(i32), data_direction, mindex)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt.Curve_Temp(i32), data_direction, mindex)
            Next

            For i4 As Integer = 0 To STAGE_DIFF - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt.StageType(i4), data_direction, mindex)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt.StageDiff(i4), data_direction, mindex)
            Next

        Catch ex As Exception
            ' A failure is only logged; fields converted before it keep their new values.
            Utilities.WriteErrorToFile("RDT", "CopyData", m_intControllerID, , ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Return the Minimal and Maximum numeric values permitted for an specific cell.
    ''' </summary>
    ''' <param name="UserUnitSettings">User properties</param>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, _
                                             ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' Only column 1 gets a range, 0.5 to 50 converted to display units by TempToView; every
        ' other column reports 0 to 0.
        Select Case col_num
            Case 1 ' Min / Max Limit for Temp
                m_objNumricMinMaxValue.MinValue = TempToView(0.5)
                m_objNumricMinMaxValue.MaxValue = TempToView(50)
        End Select

        Return m_objNumricMinMaxValue

    End Function

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult


        Dim mMin As Object = 0
        Dim mMax As Object = 0

        ' Works on a copy, which is returned holding either the accepted value or the restored
        ' one.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.ErrorNoError
        m_objCheckValidationResult.ErrorMsg = ""


        'Test for default Check Validation
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.ErrorNoError Then
            ' help_array holds each cell's last accepted value and is the source for reverting a
            ' rejected edit.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Try


            ' An empty cell is reverted silently, without setting an error.
            If m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num).ToString = "" Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult
            End If

            ' Columns other than 0 and 1 keep both limits at 0.
            Select Case col_num
                Case 0
                    ' The day column accepts 0 to 300, since mMin keeps its initial 0.
                    mMax = 300
                    m_objNumricMinMaxValue.MinValue = 0

                Case 1 ' Min / Max Limit for Temp
                    mMin = TempToView(0.5)
                    mMax = TempToView(50)
            End Select

            If Utilities.CheckMinMaxValue(value, mMin, mMax) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                help_array(row_num, col_num) = value
            Else ' Set error
                ' The error carries the range for the message, and the cell reverts to its last
                ' accepted value.
                m_objCheckValidationResult.SetError(mMin, mMax, CheckValidErrorCodes.ErrorOutOfRange, "LangKey_CheckValidMsg")
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)

            End If

            Return m_objCheckValidationResult

        Catch ex As Exception
            Utilities.WriteErrorToFile("RDT5", "CheckValidation", m_intControllerID, , ex.ToString)
        End Try

    End Function

    ''' <summary>
    ''' On end of data reading 
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' Each stage row is looked up by FieldName; FirstOrDefault gives Nothing when none
            ' exists, which makes the indexing below throw, so the method returns False.
            Dim stage1 As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RDT_Stage1")).FirstOrDefault
            Dim stage2 As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RDT_Stage2")).FirstOrDefault
            Dim stage3 As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RDT_Stage3")).FirstOrDefault
            Dim stage4 As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RDT_Stage4")).FirstOrDefault
            Dim stage5 As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RDT_Stage5")).FirstOrDefault
            Dim temp As String

            ' Example: StageType(0) = 0 builds LangKey_Stage1_Heat, and 1 builds
            ' LangKey_Stage1_Cool.
            temp = String.Format("{0}{1}_{2}", "LangKey_Stage", "1", IIf(m_objArrayRdt.StageType(0) = StageType.HEAT, "Heat", "Cool"))
            Dim temp1 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "2", IIf(m_objArrayRdt.StageType(1) = StageType.HEAT, "Heat", "Cool"))
            Dim temp2 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "3", IIf(m_objArrayRdt.StageType(2) = StageType.HEAT, "Heat", "Cool"))
            Dim temp3 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "4", IIf(m_objArrayRdt.StageType(3) = StageType.HEAT, "Heat", "Cool"))
            Dim temp4 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "5", IIf(m_objArrayRdt.StageType(4) = StageType.HEAT, "Heat", "Cool"))

            Dim str As String = stage1("LangKey").ToString
            ' The stored key needs the LangKey_Stage prefix, into which the stage number and
            ' heat/cool suffix are inserted.
            str = str.Replace("LangKey_Stage", temp)
            stage1("LangKey") = str

            str = ""
            str = stage2("LangKey").ToString
            str = str.Replace("LangKey_Stage", temp1)
            stage2("LangKey") = str

            str = ""
            str = stage3("LangKey").ToString
            str = str.Replace("LangKey_Stage", temp2)
            stage3("LangKey") = str

            str = ""
            str = stage4("LangKey").ToString
            str = str.Replace("LangKey_Stage", temp3)
            stage4("LangKey") = str

            str = ""
            str = stage5("LangKey").ToString
            str = str.Replace("LangKey_Stage", temp4)
            stage5("LangKey") = str

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("RDT5Table", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try

            Dim mfloat As Single
            Dim stageruncol As Integer
            ' With 12 rows the bound is 9, so the loop covers the ten curve points at indices 0–9.
            For i As Integer = 0 To m_intTableTotalRows - 3
                dg_table.AddData(m_objArrayRdt.Curve_Day(i), i, 0)
                dg_table.AddData(TempToView(m_objArrayRdt.Curve_Temp(i)), i, 1)

                mfloat = TempToView(m_objArrayRdt.Curve_Temp(i))

                'Calculate the Stage temp in every row in the grid
                If m_objArrayRdt.Curve_Day(i) <> 0 Then
                    ' Example: a point shown as 20 with StageDiff(0) shown as 1.5 puts 21.5 in
                    ' column 2; columns 2–6 each use one stage's offset.
                    dg_table.AddData(mfloat + DiffToView(m_objArrayRdt.StageDiff(0)), i, 2)
                    dg_table.AddData(mfloat + DiffToView(m_objArrayRdt.StageDiff(1)), i, 3)
                    dg_table.AddData(mfloat + DiffToView(m_objArrayRdt.StageDiff(2)), i, 4)
                    dg_table.AddData(mfloat + DiffToView(m_objArrayRdt.StageDiff(3)), i, 5)
                    dg_table.AddData(mfloat + DiffToView(m_objArrayRdt.StageDiff(4)), i, 6)
                Else
                    ' A zero day marks an unused point, so its stage cells get the placeholder.
                    dg_table.AddData(EMPTY_CELL, i, 2)
                    dg_table.AddData(EMPTY_CELL, i, 3)
                    dg_table.AddData(EMPTY_CELL, i, 4)
                    dg_table.AddData(EMPTY_CELL, i, 5)
                    dg_table.AddData(EMPTY_CELL, i, 6)
                End If

            Next

            ' Refreshes the down table from StageDiff before copying it, so rows 10 and 11 reflect
            ' the current structure.
            UpdateDownGrid(False)

            Dim stageline As Integer = m_intTableTotalRows - 2
            ' Row 10 gets the header: two placeholders over the day and temperature columns, then
            ' the five stage label keys.
            dg_table.AddData(m_objDtForDownGrid.Rows(0)(0), stageline, 0)
            dg_table.AddData(m_objDtForDownGrid.Rows(0)(1), stageline, 1)
            dg_table.AddData(m_objDtForDownGrid.Rows(0)(2), stageline, 2)
            dg_table.AddData(m_objDtForDownGrid.Rows(0)(3), stageline, 3)
            dg_table.AddData(m_objDtForDownGrid.Rows(0)(4), stageline, 4)
            dg_table.AddData(m_objDtForDownGrid.Rows(0)(5), stageline, 5)
            dg_table.AddData(m_objDtForDownGrid.Rows(0)(6), stageline, 6)

            stageruncol = m_intTableTotalRows - 1
            ' Row 11 gets the stage offsets in display units under their labels.
            dg_table.AddData(m_objDtForDownGrid.Rows(1)(0), stageruncol, 0)
            dg_table.AddData(m_objDtForDownGrid.Rows(1)(1), stageruncol, 1)
            dg_table.AddData(m_objDtForDownGrid.Rows(1)(2), stageruncol, 2)
            dg_table.AddData(m_objDtForDownGrid.Rows(1)(3), stageruncol, 3)
            dg_table.AddData(m_objDtForDownGrid.Rows(1)(4), stageruncol, 4)
            dg_table.AddData(m_objDtForDownGrid.Rows(1)(5), stageruncol, 5)
            dg_table.AddData(m_objDtForDownGrid.Rows(1)(6), stageruncol, 6)

            ' Called after all twelve rows are written, since CheckValidation restores rejected
            ' cells from help_array.
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            Utilities.WriteErrorToFile("RDT5", "ConvertDataFromStructureToDataTable", m_intControllerID, , ex.ToString)
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Only the ten curve rows are written back; the stage rows, StageType and Diff are left
        ' unchanged, and temperatures are converted with TempToTransmit for the buffer.
        For i As Integer = 0 To m_intTableTotalRows - 3
            ' The cell value converts implicitly to UInt16, so a day outside 0 to 65535 throws.
            m_objArrayRdt.Curve_Day(i) = dg_table(i, 0)
            m_objArrayRdt.Curve_Temp(i) = TempToTransmit(dg_table(i, 1))
        Next
    End Sub

    Public Sub UpdateDownGrid(Optional ByVal UpdateGrid As Boolean = True)

        ' Both rows are rewritten in full on each call.
        m_objDtForDownGrid.Rows(0)(0) = EMPTY_CELL
        m_objDtForDownGrid.Rows(0)(1) = EMPTY_CELL
        m_objDtForDownGrid.Rows(0)(2) = "LangKey_Stage1"
        m_objDtForDownGrid.Rows(0)(3) = "LangKey_Stage2"
        m_objDtForDownGrid.Rows(0)(4) = "LangKey_Stage3"
        m_objDtForDownGrid.Rows(0)(5) = "LangKey_Stage4"
        m_objDtForDownGrid.Rows(0)(6) = "LangKey_Stage5"

        m_objDtForDownGrid.Rows(1)(0) = EMPTY_CELL
        m_objDtForDownGrid.Rows(1)(1) = EMPTY_CELL

        ' Example: i = 2 shows StageDiff(0) and i = 6 shows StageDiff(4), placing each offset
        ' under its label in row 0.
        For i As Integer = 2 To 6
            m_objDtForDownGrid.Rows(1)(i) = DiffToView(m_objArrayRdt.StageDiff(i - 2))
        Next

    End Sub

    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            ' Cleared first; the three entries then tag rows 0–9 as Data, row 10 as StageHeader
            ' and row 11 as StageData, matching the layout that
            ' ConvertDataFromStructureToDataTable fills.
            CleanSecondaryMDTTable()
            AddRowToSecondaryMDTTable(0, m_intTableTotalRows - 3, String.Empty, String.Empty, "Data")
            AddRowToSecondaryMDTTable(m_intTableTotalRows - 2, m_intTableTotalRows - 2, String.Empty, String.Empty, "StageHeader")
            AddRowToSecondaryMDTTable(m_intTableTotalRows - 1, m_intTableTotalRows - 1, String.Empty, String.Empty, "StageData")
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("RDT5", "PrepareSecondaryMDT", m_intControllerID, , ex.ToString)
            Return False
        End Try

    End Function
#End Region

#End Region

End Class
