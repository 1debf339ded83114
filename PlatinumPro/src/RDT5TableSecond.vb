' Shows and edits the second RDT5 curve table: ten rows of day and temperature, plus five derived
' stage columns. CopyData moves both records (m_objArrayRdt1, then m_objArrayRdt2) through
' conv_buf in a fixed field order, but only the second record feeds the grid.
' ConvertDataFromStructureToDataTable turns that record into rows, CheckValidation accepts or
' reverts edits against help_array, and UpdateStruct writes day and temperature back. PrepareMDT
' labels the five stage columns Heat or Cool from the second record's StageType, so it reflects
' whatever CopyData last filled in. The constructor must allocate the structure arrays before any
' of this runs.
Imports DalnoMex

Public Class RDT5TableSecond
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One record: a status byte, five Diff values, a ten-point day/temperature curve and five
    ''' stage type/diff pairs. The arrays stay Nothing until Initialize runs.
    ''' </summary>
    Protected Structure RDT5_StructRDT1
        Public Status As Byte
        Public Diff() As Single
        Public Curve_Day() As UShort
        Public Curve_Temp() As Single
        Public StageType() As Byte
        Public StageDiff() As Single

        ''' <summary>
        ''' ReDim upper bounds are inclusive, so these give 5, 10, 10, 5 and 5 elements, matching
        ''' the STAGE_DIFF and STAGE_CURVE counts that CopyData loops over.
        ''' </summary>
        Public Sub Initialize()
            ReDim Diff(4)
            ReDim Curve_Day(9)
            ReDim Curve_Temp(9)
            ReDim StageType(4)
            ReDim StageDiff(4)
        End Sub
    End Structure
    ''' <summary>
    ''' Same layout as RDT5_StructRDT1; it holds the second record, the only one shown and edited in
    ''' the grid.
    ''' </summary>
    Protected Structure RDT5_StructRDT2
        Public Status As Byte
        Public Diff() As Single
        Public Curve_Day() As UShort
        Public Curve_Temp() As Single
        Public StageType() As Byte
        Public StageDiff() As Single

        Public Sub Initialize()
            ReDim Diff(4)
            ReDim Curve_Day(9)
            ReDim Curve_Temp(9)
            ReDim StageType(4)
            ReDim StageDiff(4)
        End Sub
    End Structure

    ''' <summary>
    ''' Loop counts for CopyData and SetRowsAndColsNum; they must equal the array lengths set in
    ''' Initialize, or the loops index past the arrays.
    ''' </summary>
    Protected STAGE_DIFF As Byte = 5
    Protected STAGE_CURVE As Byte = 10

    Protected m_objArrayRdt1 As RDT5_StructRDT1
    Protected m_objArrayRdt2 As RDT5_StructRDT2

    ''' <summary>
    ''' Filled by TableMenuCanBeDisplay with the connected RDT5 device IDs and cleared on every
    ''' call.
    ''' </summary>
    Protected m_listIntDevicesID As New List(Of Integer)
    ''' <summary>
    ''' Shown in the stage columns of rows whose day is zero.
    ''' </summary>
    Private Const EMPTY_CELL As String = "---"
    ''' <summary>
    ''' Values held in StageType; PrepareMDT treats HEAT as Heat and any other value as Cool.
    ''' </summary>
    Public Enum StageType
        HEAT = 0
        COOL = 1
    End Enum

    ''' <summary>
    ''' Do we have RDT5?
    ''' </summary>
    Public ReadOnly Property IsRDTDefined As Boolean
        Get
            Return Me.m_objDevicesGroupsManager.IsDeviceConnected("RDT5", DalnoMex.TypeOfIO.Analog)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 120
        _ShowColumnsHeader = True
        ' Structures are value types whose arrays start as Nothing. Allocating them here lets
        ' CopyData and the sizeof in InitializeTable see full arrays.
        m_objArrayRdt1.Initialize()
        m_objArrayRdt2.Initialize()
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' One record spans both structures back to back, the same span that CopyData walks.
        m_intRecordSize = Utilities.sizeof(m_objArrayRdt1) + Utilities.sizeof(m_objArrayRdt2)
        m_intTotalTableDataSize = m_intRecordSize
    End Sub


    ''' <summary>
    ''' Returns an empty string when the menu may show, otherwise a language key. It scans the
    ''' connected RDT5 devices for one whose device number is 2. bytRdtNum stays 0 when no device
    ''' was checked, so the table is offered only when that device is present.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        Dim boolIsRDT1 As Boolean = False
        Dim bytRdtNum As Byte
        m_listIntDevicesID.Clear()
        If Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("RDT5", DalnoMex.TypeOfIO.Analog) Then
            m_listIntDevicesID.AddRange(Me.m_objDevicesGroupsManager.GroupDevicesIDs("RDT5", DalnoMex.TypeOfIO.Analog, True))
            For bytConnDevListIndex As Byte = 0 To m_listIntDevicesID.Count - 1
                bytRdtNum = m_objDevicesGroupsManager.DeviceNumber(m_listIntDevicesID(bytConnDevListIndex))
                If bytRdtNum = 2 Then Exit For
            Next bytConnDevListIndex
            If bytRdtNum = 2 Then boolIsRDT1 = True
        End If
        If boolIsRDT1 Then
            Return String.Empty
        Else
            Return "PP_RDTNotIstalled"
        End If
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' One row per curve point (10). The columns are day, temperature and five stage
        ' temperatures.
        m_intTableTotalRows = STAGE_CURVE
        m_intTableTotalColumns = 7
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' cnt is the running buffer position, starting at 1, handed to every conversion. The call
        ' order below is the record layout: first structure, then second, each as Status, five
        ' Diff, ten interleaved day/temperature pairs, then five interleaved stage type/diff
        ' pairs. Moving any call shifts every field after it.
        Dim cnt As Integer = 1
        Try
            Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.Status, data_direction, cnt)
            For r As Integer = 0 To (STAGE_DIFF - 1)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.Diff(r), data_direction, cnt)
            Next r

            For r As Integer = 0 To (STAGE_CURVE - 1)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.Curve_Day(r), data_direction, cnt)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.Curve_Temp(r), data_direction, cnt)
            Next r

            For r As Integer = 0 To (STAGE_DIFF - 1)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.StageType(r), data_direction, cnt)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.StageDiff(r), data_direction, cnt)
            Next r

            Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.Status, data_direction, cnt)
            For r As Integer = 0 To (STAGE_DIFF - 1)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.Diff(r), data_direction, cnt)
            Next r

            For r As Integer = 0 To (STAGE_CURVE - 1)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.Curve_Day(r), data_direction, cnt)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.Curve_Temp(r), data_direction, cnt)
            Next r

            For r As Integer = 0 To (STAGE_DIFF - 1)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.StageType(r), data_direction, cnt)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.StageDiff(r), data_direction, cnt)
            Next r

        Catch ex As Exception
            ' A failure midway is only logged; fields before the failing call have been converted
            ' and the rest are untouched.
            Utilities.WriteErrorToFile("RDT",
                                        "CopyData",
                                        m_intControllerID,
                                        0,
                                        ex.ToString())
        End Try
    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        ' Columns other than 1 report a range of 0 to 0. Column 1 gets 0.5 to 50, converted to the
        ' display unit by TempToView.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case 1
                m_objNumricMinMaxValue.MinValue = TempToView(0.5, False)
                m_objNumricMinMaxValue.MaxValue = TempToView(50, False)
        End Select
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String,
                                              ByVal row_num As Integer,
                                              ByVal col_num As Integer,
                                              ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim minval As Object = 0
        Dim maxval As Object = 0
        ' Works on a copy of the table so a rejected value can be put back from help_array, which
        ' holds the last accepted cell values.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.ValidationOK
        m_objCheckValidationResult.ErrorMsg = ""

        If MyBase.CheckDefaultValidation(value) <> CheckValidErrorCodes.ValidationOK Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Try
            ' Tests the cell in the pre-change copy, not value. An empty cell is restored from
            ' help_array with no range check.
            If m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num).ToString = String.Empty Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult
            End If

            Select Case col_num
                Case 0
                    ' -7 is the lowest day that can be shown: ConvertDataFromStructureToDataTable
                    ' maps stored 65529 to -7, and UpdateStruct maps it back.
                    minval = -7
                    maxval = 300
                Case 1
                    minval = TempToView(0.5, False)
                    maxval = TempToView(50, False)
            End Select

            ' On success help_array takes the new value, so later reverts return to it. Columns
            ' other than 0 and 1 keep a range of 0 to 0.
            If Utilities.CheckMinMaxValue(value, minval, maxval) Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                help_array(row_num, col_num) = value
            Else
                m_objCheckValidationResult.SetError(minval, maxval, CheckValidErrorCodes.MinErrorMax)
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If

            Return m_objCheckValidationResult

        Catch ex As Exception
            Utilities.WriteErrorToFile("RDT5",
                                        "CheckValidation",
                                        m_intControllerID,
                                        0,
                                        ex.ToString())
        End Try
    End Function
    Public Overloads Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang,
                                                   Optional isWeb As Boolean = False) As Boolean
        Try
            ' Each lookup finds the metadata row of one stage column. If a row is missing,
            ' FirstOrDefault gives Nothing and indexing it below throws, so the method logs and
            ' returns False.
            Dim rowRDT_1 As DataRow = Me.MetadataTable.[Select](String.Format("{0} = '{1}'", "FieldName", "RDT2_Second_Stage1")).FirstOrDefault()
            Dim rowRDT_2 As DataRow = Me.MetadataTable.[Select](String.Format("{0} = '{1}'", "FieldName", "RDT2_Second_Stage2")).FirstOrDefault()
            Dim rowRDT_3 As DataRow = Me.MetadataTable.[Select](String.Format("{0} = '{1}'", "FieldName", "RDT2_Second_Stage3")).FirstOrDefault()
            Dim rowRDT_4 As DataRow = Me.MetadataTable.[Select](String.Format("{0} = '{1}'", "FieldName", "RDT2_Second_Stage4")).FirstOrDefault()
            Dim rowRDT_5 As DataRow = Me.MetadataTable.[Select](String.Format("{0} = '{1}'", "FieldName", "RDT2_Second_Stage5")).FirstOrDefault()
            ' Builds the key from the stage type. For example, StageType(0) = 1 gives
            ' "LangKey_Stage1_Cool" and StageType(0) = 0 gives "LangKey_Stage1_Heat".
            Dim stg_str_1 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "1", IIf(Me.m_objArrayRdt2.StageType(0) = PlatinumPro.RDT5TableSecond.StageType.HEAT, "Heat", "Cool"))
            Dim stg_str_2 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "2", IIf(Me.m_objArrayRdt2.StageType(1) = PlatinumPro.RDT5TableSecond.StageType.HEAT, "Heat", "Cool"))
            Dim stg_str_3 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "3", IIf(Me.m_objArrayRdt2.StageType(2) = PlatinumPro.RDT5TableSecond.StageType.HEAT, "Heat", "Cool"))
            Dim stg_str_4 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "4", IIf(Me.m_objArrayRdt2.StageType(3) = PlatinumPro.RDT5TableSecond.StageType.HEAT, "Heat", "Cool"))
            Dim stg_str_5 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "5", IIf(Me.m_objArrayRdt2.StageType(4) = PlatinumPro.RDT5TableSecond.StageType.HEAT, "Heat", "Cool"))

            Dim strLangKey As String = rowRDT_1("LangKey").ToString()
            ' Swaps the placeholder in the stored key for the built key, so the column label
            ' follows the current stage type.
            strLangKey = strLangKey.Replace("LangKey_Stage", stg_str_1)
            rowRDT_1("LangKey") = strLangKey

            strLangKey = "" : strLangKey = rowRDT_2("LangKey").ToString()
            strLangKey = strLangKey.Replace("LangKey_Stage", stg_str_2)
            rowRDT_2("LangKey") = strLangKey

            strLangKey = "" : strLangKey = rowRDT_3("LangKey").ToString()
            strLangKey = strLangKey.Replace("LangKey_Stage", stg_str_3)
            rowRDT_3("LangKey") = strLangKey

            strLangKey = "" : strLangKey = rowRDT_4("LangKey").ToString()
            strLangKey = strLangKey.Replace("LangKey_Stage", stg_str_4)
            rowRDT_4("LangKey") = strLangKey

            strLangKey = "" : strLangKey = rowRDT_5("LangKey").ToString()
            strLangKey = strLangKey.Replace("LangKey_Stage", stg_str_5)
            rowRDT_5("LangKey") = strLangKey
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("RDT5Table", "PrepareMDT", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString(), 0)
            Return False
        End Try
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As Lang)
        Try
            Dim currDay As Single
            Dim currCurve As Single
            For row As Integer = 0 To m_intTableTotalRows - 1
                currDay = m_objArrayRdt2.Curve_Day(row)
                ' Curve_Day is unsigned, so negative days arrive wrapped. Values from 65529 up
                ' lose 65536: 65535 becomes -1 and 65529 becomes -7.
                If currDay >= 65529 Then
                    currDay -= 65535
                    currDay -= 1
                End If
                dg_table.AddData(currDay, row, 0)
                dg_table.AddData(TempToView(m_objArrayRdt2.Curve_Temp(row), False), row, 1)
                currCurve = TempToView(m_objArrayRdt2.Curve_Temp(row), False)
                ' Stage columns show absolute temperatures, each being the point's temperature
                ' plus that stage's diff in view units. For example, 20 with a diff of 1.5 gives
                ' 21.5. A row with day 0 shows EMPTY_CELL in these columns instead.
                If currDay <> 0 Then
                    dg_table.AddData(currCurve + DiffToView(m_objArrayRdt2.StageDiff(0)), row, 2)
                    dg_table.AddData(currCurve + DiffToView(m_objArrayRdt2.StageDiff(1)), row, 3)
                    dg_table.AddData(currCurve + DiffToView(m_objArrayRdt2.StageDiff(2)), row, 4)
                    dg_table.AddData(currCurve + DiffToView(m_objArrayRdt2.StageDiff(3)), row, 5)
                    dg_table.AddData(currCurve + DiffToView(m_objArrayRdt2.StageDiff(4)), row, 6)
                Else
                    dg_table.AddData(EMPTY_CELL, row, 2)
                    dg_table.AddData(EMPTY_CELL, row, 3)
                    dg_table.AddData(EMPTY_CELL, row, 4)
                    dg_table.AddData(EMPTY_CELL, row, 5)
                    dg_table.AddData(EMPTY_CELL, row, 6)
                End If

            Next row

            ' Snapshots the displayed values into help_array, which CheckValidation reverts to.
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            Utilities.WriteErrorToFile("RDT5", "ConvertDataFromStructureToDataTable", Me.m_intControllerID, 0, ex.ToString(), 0)
        End Try
    End Sub


    ''' <summary>
    ''' Writes only day and temperature into the second structure. The derived stage columns and the
    ''' first structure are left as they were.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim tempDay As Single
        For row As Integer = 0 To m_intTableTotalRows - 1
            tempDay = CSng(dg_table.Item(row, 0))
            ' Reverses the display mapping: adding 2^16 turns -7 back into 65529. CUShort then
            ' needs the day to lie within 0 to 65535, which the -7 to 300 check in CheckValidation
            ' keeps.
            If tempDay < 0 Then
                tempDay += 2 ^ 16
            End If
            Me.m_objArrayRdt2.Curve_Day(row) = CUShort(tempDay)
            Me.m_objArrayRdt2.Curve_Temp(row) = TempToTransmit(CSng(dg_table.Item(row, 1)))
        Next row
    End Sub

End Class
