' Several table classes built on cSmartTable each map a small fixed record of controller settings
' between a byte buffer (conv_buf) and an editable grid. Each class follows the same cycle.
' CopyData moves the record's fields to or from the buffer in a fixed order starting at index 1.
' ConvertDataFromStructureToDataTable writes the fields into column 1 of grid rows and then calls
' UpdateHelpArray. CheckValidation range-checks one edited cell, and UpdateStruct reads the grid
' back into the record. In CheckValidation an accepted value is stored in help_array and a
' rejected one is replaced by the value already in help_array, so help_array holds the last
' accepted value of each cell. ControlMinVent changes its row count and row meaning with
' m_enumSmartCurve, and SmartCurve carries the curve setting itself as a single byte.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities
Public Class ControlTargetHumidity
    Inherits cSmartTable

    ''' <summary>
    ''' Field order here matches CopyData's buffer order (Duration, Target, Delay), but the grid
    ''' shows Target, Delay, Duration on rows 0 to 2, so a row index is not a field position.
    ''' </summary>
    Structure TargetHum_Struct
        Dim Duration As Short
        Dim Target As Byte
        Dim Delay As Byte
    End Structure
    Dim m_structTargetHum As TargetHum_Struct
    Dim m_dgt As datagridTable

    Public Sub New()
        MyBase.New()
        ' Command ID for this table; the classes here use &H13, &H18, &H14 and &H15, so a new
        ' table modelled on this one needs its own value.
        m_intTableCommandID = &H13
        _ShowColumnsHeader = False
        MyBase.enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' The same index variable is handed to each call in turn, so the call order fixes the
        ' buffer layout; swapping two lines would swap those fields in the buffer.
        Dim index As Integer = 1
        ElementConverter(conv_buf, m_structTargetHum.Duration, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structTargetHum.Target, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structTargetHum.Delay, data_direction, index, MyBase.IsBigEndian)

    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Return True
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)

        ' Row 0 is Target, row 1 Delay, row 2 Duration; UpdateStruct and CheckValidation use the
        ' same row numbers, so all three must change together.
        dg_table.AddData(m_structTargetHum.Target, 0, 1)
        dg_table.AddData(m_structTargetHum.Delay, 1, 1)
        dg_table.AddData(m_structTargetHum.Duration, 2, 1)

        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' CByte throws OverflowException outside 0 to 255 and CShort outside the Short range; the
        ' limits enforced by CheckValidation (100, 99, 999) keep accepted cells inside both.
        m_structTargetHum.Target = CByte(dg_table.Item(0, 1))
        m_structTargetHum.Delay = CByte(dg_table.Item(1, 1))
        m_structTargetHum.Duration = CShort(dg_table.Item(2, 1))
    End Sub 'UpdateStruct

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult

        ' Both bounds start at 0, so a row number not listed in the Select would accept only 0.
        Dim min_val = 0, max_val = 0

        ' The edit is applied to a copy of the pre-edit table, and that copy is what the caller
        ' receives in CheckValidationChanges.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        ' When the default check fails, return straight away: no range check is made and
        ' help_array keeps its old value.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.None Then Return m_objCheckValidationResult

        Select Case row_num
            Case 0
                max_val = 100
                min_val = 0
            Case 1
                max_val = 99
                min_val = 1
            Case 2
                max_val = 999
                min_val = 0

        End Select

        ' Out of range: for row 1, for example, the message key is filled with "1", "...", "99",
        ' and the cell in the copy is reset to the last accepted value from help_array.
        If Not CheckMinMaxValue(value, min_val, max_val) Then
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OutRangeError
            m_objCheckValidationResult.ErrorMsg = SetLanguageKey("Rsw2_Msg0", New List(Of String)({min_val.ToString, "...", max_val.ToString}))
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' Accepted: the copy keeps the new value, and help_array records it so that a later
        ' rejection of this cell falls back to it.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function

End Class

Public Class ControlMinVent
    Inherits cSmartTable

    ''' <summary>
    ''' initialize gives each array indexes 0 to 4, but only 1 to 4 are used, one On/Off pair per
    ''' step.
    ''' </summary>
    Structure MinVent_Struct
        Dim On_Sec() As Short
        Dim Off_Sec() As Short
        Sub initialize()
            ReDim On_Sec(4)
            ReDim Off_Sec(4)
        End Sub
    End Structure
    Dim m_structCycle As MinVent_Struct
    Dim m_dgt As datagridTable

    Public Sub New()
        MyBase.New()
        ' Must run before CopyData or any grid method, because the arrays are Nothing until ReDim
        ' runs and indexing them would throw NullReferenceException.
        m_structCycle.initialize()
        m_intTableCommandID = &H18
        _ShowColumnsHeader = False
        MyBase.enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' All eight values go through whatever the curve mode: On_Sec(1..4) first, then
        ' Off_Sec(1..4).
        Dim index As Integer = 1
        ElementConverter(conv_buf, m_structCycle.On_Sec(1), data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structCycle.On_Sec(2), data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structCycle.On_Sec(3), data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structCycle.On_Sec(4), data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structCycle.Off_Sec(1), data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structCycle.Off_Sec(2), data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structCycle.Off_Sec(3), data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structCycle.Off_Sec(4), data_direction, index, MyBase.IsBigEndian)

    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        ' Rows are removed by field name so the remaining layout fits the row counts set in
        ' SetRowsAndColsNum (2, 4 or 8); None drops every per-day row, and the other modes drop
        ' the plain on/off time rows plus any day rows beyond their range.
        Select Case m_enumSmartCurve
            Case Smart_Curve.None
                Me.RemoveRowMDTByFieldName("MinVentFirstDayOn")
                Me.RemoveRowMDTByFieldName("MinVentFirstDayOff")
                Me.RemoveRowMDTByFieldName("MinVentSecondtDayOn")
                Me.RemoveRowMDTByFieldName("MinVentSecondtDayOff")
                Me.RemoveRowMDTByFieldName("MinVentThirdDayOn")
                Me.RemoveRowMDTByFieldName("MinVentThirdDayOff")
                Me.RemoveRowMDTByFieldName("MinVentLastDayOn")
                Me.RemoveRowMDTByFieldName("MinVentLastDayOff")
            Case Smart_Curve.Day_0_1
                Me.RemoveRowMDTByFieldName("MinVentOnTime")
                Me.RemoveRowMDTByFieldName("MinVentOffTime")
                Me.RemoveRowMDTByFieldName("MinVentThirdDayOn")
                Me.RemoveRowMDTByFieldName("MinVentThirdDayOff")
                Me.RemoveRowMDTByFieldName("MinVentLastDayOn")
                Me.RemoveRowMDTByFieldName("MinVentLastDayOff")
            Case Smart_Curve.Day_0_1_2_3

                Me.RemoveRowMDTByFieldName("MinVentOnTime")
                Me.RemoveRowMDTByFieldName("MinVentOffTime")

        End Select

        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        ' A curve value not listed leaves m_intTableTotalRows as it was.
        Select Case m_enumSmartCurve
            Case Smart_Curve.None
                m_intTableTotalRows = 2
            Case Smart_Curve.Day_0_1
                m_intTableTotalRows = 4
            Case Smart_Curve.Day_0_1_2_3
                m_intTableTotalRows = 8
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        'Fill Table with data
        Select Case m_enumSmartCurve

            ' On and Off values alternate down the rows: row 2k holds On_Sec(k+1) and row 2k+1
            ' holds Off_Sec(k+1), so under Day_0_1_2_3 row 5 is Off_Sec(3).
            Case Smart_Curve.None
                dg_table.AddData(m_structCycle.On_Sec(1), 0, 1)
                dg_table.AddData(m_structCycle.Off_Sec(1), 1, 1)

            Case Smart_Curve.Day_0_1
                dg_table.AddData(m_structCycle.On_Sec(1), 0, 1)
                dg_table.AddData(m_structCycle.Off_Sec(1), 1, 1)
                dg_table.AddData(m_structCycle.On_Sec(2), 2, 1)
                dg_table.AddData(m_structCycle.Off_Sec(2), 3, 1)

            Case Smart_Curve.Day_0_1_2_3
                dg_table.AddData(m_structCycle.On_Sec(1), 0, 1)
                dg_table.AddData(m_structCycle.Off_Sec(1), 1, 1)
                dg_table.AddData(m_structCycle.On_Sec(2), 2, 1)
                dg_table.AddData(m_structCycle.Off_Sec(2), 3, 1)
                dg_table.AddData(m_structCycle.On_Sec(3), 4, 1)
                dg_table.AddData(m_structCycle.Off_Sec(3), 5, 1)
                dg_table.AddData(m_structCycle.On_Sec(4), 6, 1)
                dg_table.AddData(m_structCycle.Off_Sec(4), 7, 1)

        End Select
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case m_enumSmartCurve
            ' Only the indexes shown for the current curve are overwritten. The rest keep their
            ' last values, and CopyData still sends them.
            Case Smart_Curve.None
                m_structCycle.On_Sec(1) = CType(dg_table.Item(0, 1), Short)
                m_structCycle.Off_Sec(1) = CType(dg_table.Item(1, 1), Short)

            Case Smart_Curve.Day_0_1
                m_structCycle.On_Sec(1) = CType(dg_table.Item(0, 1), Short)
                m_structCycle.Off_Sec(1) = CType(dg_table.Item(1, 1), Short)
                m_structCycle.On_Sec(2) = CType(dg_table.Item(2, 1), Short)
                m_structCycle.Off_Sec(2) = CType(dg_table.Item(3, 1), Short)

            Case Smart_Curve.Day_0_1_2_3
                m_structCycle.On_Sec(1) = CType(dg_table.Item(0, 1), Short)
                m_structCycle.Off_Sec(1) = CType(dg_table.Item(1, 1), Short)
                m_structCycle.On_Sec(2) = CType(dg_table.Item(2, 1), Short)
                m_structCycle.Off_Sec(2) = CType(dg_table.Item(3, 1), Short)
                m_structCycle.On_Sec(3) = CType(dg_table.Item(4, 1), Short)
                m_structCycle.Off_Sec(3) = CType(dg_table.Item(5, 1), Short)
                m_structCycle.On_Sec(4) = CType(dg_table.Item(6, 1), Short)
                m_structCycle.Off_Sec(4) = CType(dg_table.Item(7, 1), Short)
        End Select
    End Sub 'UpdateStruct
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult

        Dim min_val = 0, max_val = 0

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        If CheckDefaultValidation(value) <> CheckValidErrorCodes.None Then Return m_objCheckValidationResult

        ' Every row shares the range 0 to 999, so row_num is not consulted here.
        min_val = 0
        max_val = 999

        If Not CheckMinMaxValue(value, min_val, max_val) Then
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OutRangeError
            m_objCheckValidationResult.ErrorMsg = SetLanguageKey("Rsw2_Msg0", New List(Of String)({min_val.ToString, "...", max_val.ToString}))
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function

End Class

Public Class ControlAlarm
    Inherits cSmartTable

    Structure Alarm_Struct
        Dim Hi_Temp As Single
        Dim Lo_Temp As Single
        Dim delay As Short
    End Structure
    Dim m_structAlarm As Alarm_Struct
    Dim m_dgt As datagridTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = &H14
        _ShowColumnsHeader = False
        MyBase.enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' trash fills a Short slot after delay: on a read its value is dropped, and on a write it
        ' goes out as its default 0.
        Dim trash As Short

        Dim index As Integer = 1
        ElementConverter(conv_buf, m_structAlarm.Hi_Temp, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structAlarm.Lo_Temp, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structAlarm.delay, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, trash, data_direction, index, MyBase.IsBigEndian)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)

        ' Delay is row 0, Hi_Temp row 1 and Lo_Temp row 2. The temperatures are passed through
        ' DiffToView for display and through DiffToTransmit in UpdateStruct, so the grid and the
        ' range checks work on the viewed form.
        dg_table.AddData(m_structAlarm.delay, 0, 1)
        dg_table.AddData(DiffToView(m_structAlarm.Hi_Temp), 1, 1)
        dg_table.AddData(DiffToView(m_structAlarm.Lo_Temp), 2, 1)

        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Implicit conversion from the grid cell to Short; row 0 is held to 10 to 999 by
        ' CheckValidation.
        m_structAlarm.delay = dg_table.Item(0, 1)
        m_structAlarm.Hi_Temp = DiffToTransmit(dg_table.Item(1, 1))
        m_structAlarm.Lo_Temp = DiffToTransmit(dg_table.Item(2, 1))

    End Sub 'UpdateStruct

    ''' <summary>
    ''' Only row 2 gets a real range, DiffToView(-99) to DiffToView(-1); every other row reports "0"
    ''' to "0" with an empty message.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = "0"
        m_objNumricMinMaxValue.MinValue = "0"
        m_objNumricMinMaxValue.Message = ""

        Select Case row_num
            Case 2
                m_objNumricMinMaxValue.MinValue = DiffToView(-99)
                m_objNumricMinMaxValue.MaxValue = DiffToView(-1)
        End Select
        Return m_objNumricMinMaxValue
    End Function
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult

        Dim min_val = 0, max_val = 0

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        If CheckDefaultValidation(value) <> CheckValidErrorCodes.None Then Return m_objCheckValidationResult

        ' Row 0 (delay) accepts 10 to 999, row 1 (Hi_Temp) the viewed form of 1 to 99, and row 2
        ' (Lo_Temp) the viewed form of -99 to -1, which matches the range GetMinMaxValue reports
        ' for row 2.
        Select Case row_num
            Case 0
                max_val = 999
                min_val = 10

            Case 1
                max_val = DiffToView(99)
                min_val = DiffToView(1)

            Case 2
                min_val = DiffToView(-99)
                max_val = DiffToView(-1)

        End Select

        If Not CheckMinMaxValue(value, min_val, max_val) Then
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OutRangeError
            m_objCheckValidationResult.ErrorMsg = SetLanguageKey("Rsw2_Msg0", New List(Of String)({min_val.ToString, "...", max_val.ToString}))
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function

End Class

Public Class ControlGrowthDay
    Inherits cSmartTable

    ''' <summary>
    ''' The entire record is this one Integer, passed directly to ElementConverter and shown on row
    ''' 0.
    ''' </summary>
    Dim Growth_Day As Integer
    Dim m_dgt As datagridTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = &H15
        _ShowColumnsHeader = False
        MyBase.enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim index As Integer = 1
        ElementConverter(conv_buf, Growth_Day, data_direction, index, MyBase.IsBigEndian)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)

        dg_table.AddData(Growth_Day, 0, 1)

        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Growth_Day = dg_table.Item(0, 1)

    End Sub 'UpdateStruct
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult

        Dim min_val = 0, max_val = 0

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        If CheckDefaultValidation(value) <> CheckValidErrorCodes.None Then Return m_objCheckValidationResult


        ' The single row accepts 0 to 999.
        min_val = 0
        max_val = 999

        If Not CheckMinMaxValue(value, min_val, max_val) Then
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OutRangeError
            m_objCheckValidationResult.ErrorMsg = SetLanguageKey("Rsw2_Msg0", New List(Of String)({min_val.ToString, "...", max_val.ToString}))
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function

End Class

Public Class SmartCurve
    Inherits cSmartTable
    ''' <summary>
    ''' Passed to the base ReadData as its third argument on every read.
    ''' </summary>
    Dim CURVE_OFFSET As Integer = 3

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' After the base initialization the data size is set to 1, because this table carries only
        ' the curve byte.
        m_intTotalTableDataSize = 1

    End Sub

    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean

        ' The offset argument is ignored; the base read always gets 0 and CURVE_OFFSET.
        Return MyBase.ReadData(Primary, 0, CURVE_OFFSET)

    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' The curve is carried as one byte. It is cast back into m_enumSmartCurve afterwards, so
        ' after a read the buffer byte becomes the current curve. No IsBigEndian is passed because
        ' a single byte has no byte order.
        Dim curve_byte As Byte = CByte(m_enumSmartCurve)
        ElementConverter(conv_buf, curve_byte, data_direction, 1)
        m_enumSmartCurve = CType(curve_byte, Smart_Curve)

    End Sub

End Class
Public Structure SM_VAR_FAN_BY_SPEED

    Dim Diff_On As Single
    Dim Diff As Single
    Dim Band_Width As Single
    Dim MV_Off As Single
    Dim Volt_Min As Single
    Dim Volt_Max As Single
    Dim min() As Short
    Dim max() As Short
    Dim MV_FromDay As Short

    ''' <summary>
    ''' Must be called before min or max is indexed; each array then has indexes 0 to 4.
    ''' </summary>
    Public Sub initialize()
        ReDim min(4)
        ReDim max(4)
    End Sub

End Structure
