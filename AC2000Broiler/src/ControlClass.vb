' Four controller tables each keep a fixed array of records and move them along two paths:
' CopyData passes every field through ElementConverter against conv_buf in the direction given,
' while ConvertDataFromStructureToDataTable and UpdateStruct copy the same records to and from a
' datagridTable. Stored times are numbers that become grid text through FromNumToTime and come
' back through FromTimeToNum. Each constructor sets the command ID and table name and allocates
' the inner arrays of every record, which all later steps index. Except in ControlLighting, which
' checks no version, work is done only for the Table_Version values each class tests; any other
' version leaves records and grid untouched.
Option Explicit On

Imports SolnoLio
Imports DalnoMex


Public Class ControlCooling
    Inherits cAC2000Table

    ''' <summary>
    ''' One cooling row: time and on_off each hold two entries once initialize has run, and on_off
    ''' is kept at ten times the value the grid shows.
    ''' </summary>
    Public Structure Cooling
        Dim time() As Short
        Dim from_temp As Single
        Dim till_humid As Short
        Dim on_off() As Short

        ''' <summary>
        ''' Array fields of a structure start as Nothing, so this must run on each record before any
        ''' time(0) or on_off(0) is touched; ReDim x(1) gives indices 0 and 1.
        ''' </summary>
        Public Sub initialize()
            ReDim time(1)
            ReDim on_off(1)
        End Sub
    End Structure

    ''' <summary>
    ''' Grid column positions read by UpdateStructVer1; UpdateDataGridVer1 writes the same columns
    ''' with literals 0 to 5, so both must change together.
    ''' </summary>
    Private IDX_START_TIME As Short = 0
    Private IDX_END_TIME As Short = 1
    Private IDX_TEMP_ABOVE As Short = 2
    Private IDX_HUM_BELOW As Short = 3
    Private IDX_ON_SEC As Short = 4
    Private IDX_OFF_SEC As Short = 5

    ''' <summary>
    ''' Five records, indices 0 to 4, one per grid row set in SetRowsAndColsNum.
    ''' </summary>
    Private m_structCooling(4) As Cooling

    Sub New()
        m_intTableCommandID = 13

        For i As Integer = 0 To m_structCooling.Length - 1
            m_structCooling(i).initialize()
        Next
        m_strTableName = "Cooling"
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' Versions 1 and 2 share one buffer layout, so both go to CopyDataVer1.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Table_Version = 1 Or Table_Version = 2 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' For every record the six fields go through ElementConverter in the same sequence whichever
    ''' way data_direction points, so one routine serves both reading and writing; reordering these
    ''' calls changes which field meets which part of conv_buf.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim intElementSize As Integer = 1
        For i As Integer = 0 To m_structCooling.Length - 1
            ElementConverter(conv_buf, m_structCooling(i).time(0), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structCooling(i).time(1), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structCooling(i).from_temp, data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structCooling(i).till_humid, data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structCooling(i).on_off(0), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structCooling(i).on_off(1), data_direction, intElementSize, Me.IsBigEndian)

        Next

    End Sub

    ''' <summary>
    ''' The grid loops index m_structCooling by row, so the row count must stay equal to its five
    ''' records or they run past the array.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 6
        m_intTableTotalRows = 5
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        If Table_Version = 1 Or Table_Version = 2 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Times are shown as text, and the on/off values are divided by 10.0, so a stored 25 shows as
    ''' 2.5. Version 2 fills column 2 the same way as version 1. UpdateHelpArray is called only
    ''' after every cell is set.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = FromNumToTime(m_structCooling(i).time(0))
            dg_table(i, 1) = FromNumToTime(m_structCooling(i).time(1))
            dg_table(i, 2) = m_structCooling(i).from_temp
            If Me.Table_Version = 2 Then
                dg_table(i, 2) = m_structCooling(i).from_temp
            End If
            dg_table(i, 3) = m_structCooling(i).till_humid
            dg_table(i, 4) = m_structCooling(i).on_off(0) / 10.0
            dg_table(i, 5) = m_structCooling(i).on_off(1) / 10.0
        Next

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Or Table_Version = 2 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Undoes the grid scaling: Val("2.5") * 10 stores 25. Val gives 0 for text that does not start
    ''' with a number, the Double is rounded to even when it becomes a Short ("0.25" gives 2.5,
    ''' stored as 2), and values above 3276.7 overflow Short.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1
            m_structCooling(i).from_temp = CType(dg_table(i, IDX_TEMP_ABOVE), Single)
            If Me.Table_Version = 2 Then
                m_structCooling(i).from_temp = CType(dg_table(i, IDX_TEMP_ABOVE), Single)
            End If
            m_structCooling(i).till_humid = CType(dg_table(i, IDX_HUM_BELOW), Short)
            m_structCooling(i).time(0) = FromTimeToNum(CType(dg_table(i, IDX_START_TIME), String))
            m_structCooling(i).time(1) = FromTimeToNum(CType(dg_table(i, IDX_END_TIME), String))
            m_structCooling(i).on_off(0) = Val(dg_table(i, IDX_ON_SEC)) * 10
            m_structCooling(i).on_off(1) = Val(dg_table(i, IDX_OFF_SEC)) * 10
        Next

    End Sub

    ''' <summary>
    ''' Only column 2 gets limits: 0 to 50 by default, 0 to 40 when SensorTemperatureLimit is 0, and
    ''' version 2 replaces either with -18 to 36. Every other column returns 0 and 0 with an empty
    ''' message. The same shared object is returned on each call.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case 2
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 50

                If Me.SensorTemperatureLimit = 0 Then
                    m_objNumricMinMaxValue.MinValue = 0
                    m_objNumricMinMaxValue.MaxValue = 40
                End If
                If Me.Table_Version = 2 Then
                    m_objNumricMinMaxValue.MinValue = -18
                    m_objNumricMinMaxValue.MaxValue = 36
                End If
        End Select


        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Works on a copy of the table before the change: an empty value returns the EmptyCell code
    ''' with the copy unchanged; any other value is written into the copy at row_num, col_num with
    ''' NO_ERROR, and no range check is made here.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min_temp As Object = 0
        Dim max_temp As Object = 0

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        'check if cell is empty
        If value.ToString = "" Then
            m_objCheckValidationResult.ErrorMsg = "LangKey_ErrCheckValidEmptyCell"
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.EmptyCell
            Return m_objCheckValidationResult
        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

        Return m_objCheckValidationResult

    End Function

End Class

''' <summary>
''' Fifty lighting rows, each a day, two times and an intensity byte. This class inherits cTable
''' rather than cAC2000Table, and every method runs whatever the table version.
''' </summary>
Public Class ControlLighting
    Inherits cTable

    Public Structure Lighting
        Dim day As Short
        Dim Time() As Short
        Dim intencity As Byte

        Public Sub init()
            ReDim Time(1)
        End Sub
    End Structure


    ''' <summary>
    ''' Indices 0 to 49, matching the 50 rows and the hard-coded loop bounds below.
    ''' </summary>
    Private m_structLighting(49) As Lighting

    Sub New()

        m_intTableCommandID = 14
        m_strTableName = "Lighting"
        enable_send_to = True
        For i As Integer = 0 To 49
            m_structLighting(i).init()
        Next
        ' Measured only after every record has run init, so Time is already allocated in the
        ' record being sized.
        m_intRecordSize = Len(m_structLighting(0))

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        CopyDataVer1(data_direction)
    End Sub
    ''' <summary>
    ''' Each record passes day, both times and intencity in this fixed sequence for either
    ''' direction.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim intElementSize As Integer = 1
        For i As Integer = 0 To m_structLighting.Length - 1
            ElementConverter(conv_buf, m_structLighting(i).day, data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structLighting(i).Time(0), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structLighting(i).Time(1), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structLighting(i).intencity, data_direction, intElementSize, Me.IsBigEndian)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = 50
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        UpdateDataGridVer1(dg_table)
    End Sub
    ''' <summary>
    ''' The loop runs to 49 directly rather than to m_intTableTotalRows, so the array size and this
    ''' bound must change together.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Integer = 0 To 49
            dg_table(i, 0) = m_structLighting(i).day
            dg_table(i, 1) = FromNumToTime(m_structLighting(i).Time(0))
            dg_table(i, 2) = FromNumToTime(m_structLighting(i).Time(1))
            dg_table(i, 3) = m_structLighting(i).intencity
        Next

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer1(dg_table)
    End Sub
    ''' <summary>
    ''' Day and intencity are converted implicitly from the cell; intencity is a Byte, so a cell
    ''' outside 0 to 255 throws OverflowException.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        For i As Integer = 0 To 49
            m_structLighting(i).day = dg_table(i, 0)
            m_structLighting(i).Time(0) = FromTimeToNum(CType(dg_table(i, 1), String))
            m_structLighting(i).Time(1) = FromTimeToNum(CType(dg_table(i, 2), String))
            m_structLighting(i).intencity = dg_table(i, 3)
        Next
    End Sub

End Class
''' <summary>
''' Ten feeding rows, each a pair of times and a quantity; the grid has four columns because column
''' 0 is only a row number.
''' </summary>
Public Class ControlFeeding
    Inherits cAC2000Table

    Public Structure Feed
        Dim time() As Short
        Dim qty As Single

        Sub init()
            ReDim time(1)
        End Sub

    End Structure


    ''' <summary>
    ''' Indices 0 to 9, matching the 10 rows and the loops that run to 9.
    ''' </summary>
    Private Feed_Struct(9) As Feed
    Sub New()
        m_intTableCommandID = 17

        For i As Integer = 0 To 9
            Feed_Struct(i).init()
        Next
        m_strTableName = "Feeding"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Only version 1 has a layout; other versions leave conv_buf and the records alone.
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Per record: time(0), time(1), then qty, the same sequence for both directions.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim i As Integer
        Dim intElementSize As Integer = 1
        For i = 0 To 9
            ElementConverter(conv_buf, Feed_Struct(i).time(0), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, Feed_Struct(i).time(1), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, Feed_Struct(i).qty, data_direction, intElementSize, Me.IsBigEndian)
        Next
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = 10
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Column 0 gets the 1-based row number (1 to 10) and is never read back; columns 1 to 3 carry
    ''' the record.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = i + 1
            dg_table(i, 1) = FromNumToTime(Feed_Struct(i).time(0))
            dg_table(i, 2) = FromNumToTime(Feed_Struct(i).time(1))
            dg_table(i, 3) = Feed_Struct(i).qty
        Next

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Column 0 is skipped; qty is converted implicitly from the cell, so non-numeric text throws
    ''' here instead of turning into 0 as Val would.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To 9
            Feed_Struct(i).time(0) = FromTimeToNum(CType(dg_table(i, 1), String))
            Feed_Struct(i).time(1) = FromTimeToNum(CType(dg_table(i, 2), String))
            Feed_Struct(i).qty = dg_table(i, 3)
        Next

    End Sub

End Class

''' <summary>
''' Three extra-system rows: a time pair, a from/until temperature pair, an on/off pair and a sensor
''' byte, shown in eight grid columns with a row number first.
''' </summary>
Public Class ControlExtraSystems
    Inherits cAC2000Table

    Public Structure EXTRA_SYS
        Dim time() As Short
        Dim from_temp As Single
        Dim until_temp As Single
        Dim on_off() As Short
        Dim sensor As Byte

        Public Sub initialize()
            ReDim time(1)
            ReDim on_off(1)
        End Sub

    End Structure


    ''' <summary>
    ''' Indices 0 to 2, the three rows set in SetRowsAndColsNum.
    ''' </summary>
    Private m_structExtra_sys(2) As EXTRA_SYS

    Sub New()
        m_intTableCommandID = 36

        For i As Integer = 0 To m_structExtra_sys.Length - 1
            m_structExtra_sys(i).initialize()
        Next
        m_strTableName = "Extra Systems"
        enable_send_to = True

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        If Me.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' on_off(1) is converted before on_off(0), and the grid puts on_off(1) in column 5 and
    ''' on_off(0) in column 6; the buffer order and both grid methods must stay in step.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        Dim intElementSize As Integer
        Dim i As Integer
        intElementSize = 1
        For i = 0 To m_structExtra_sys.Length - 1
            ElementConverter(conv_buf, m_structExtra_sys(i).time(0), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structExtra_sys(i).time(1), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structExtra_sys(i).from_temp, data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structExtra_sys(i).until_temp, data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structExtra_sys(i).on_off(1), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structExtra_sys(i).on_off(0), data_direction, intElementSize, Me.IsBigEndian)
            ElementConverter(conv_buf, m_structExtra_sys(i).sensor, data_direction, intElementSize, Me.IsBigEndian)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 8
        m_intTableTotalRows = 3
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        If Me.Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' On/off values are shown unscaled, unlike ControlCooling's tenths.
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = i + 1
            dg_table(i, 1) = FromNumToTime(m_structExtra_sys(i).time(0))
            dg_table(i, 2) = FromNumToTime(m_structExtra_sys(i).time(1))
            dg_table(i, 3) = m_structExtra_sys(i).from_temp
            dg_table(i, 4) = m_structExtra_sys(i).until_temp
            dg_table(i, 5) = m_structExtra_sys(i).on_off(1)
            dg_table(i, 6) = m_structExtra_sys(i).on_off(0)
            dg_table(i, 7) = m_structExtra_sys(i).sensor

        Next

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub
    ''' <summary>
    ''' Val takes the leading number of each cell and gives 0 for text that has none; the result for
    ''' sensor must fit a Byte (0 to 255) or the assignment overflows.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1
            m_structExtra_sys(i).time(0) = FromTimeToNum(CType(dg_table(i, 1), String))
            m_structExtra_sys(i).time(1) = FromTimeToNum(CType(dg_table(i, 2), String))
            m_structExtra_sys(i).from_temp = dg_table(i, 3)
            m_structExtra_sys(i).until_temp = dg_table(i, 4)

            m_structExtra_sys(i).on_off(1) = Val(dg_table(i, 5))
            m_structExtra_sys(i).on_off(0) = Val(dg_table(i, 6))
            m_structExtra_sys(i).sensor = Val(dg_table(i, 7))
        Next

    End Sub

End Class
