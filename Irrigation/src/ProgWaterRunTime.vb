' Holds a table of 60 programs, each with a method code, three water amounts and three durations,
' stored in a structure of parallel arrays. CopyData moves every field between that structure and
' the conversion buffer, and ConvertDataFromStructureToDataTable and UpdateStruct move the same
' fields to and from an eight-column grid. CheckValidation screens single-cell edits against the
' last accepted values kept in help_array. After the grid is filled, UpdateHelpArray is called
' with it.
Imports DalnoMex
Imports DalnoMex.Utilities


Public Class ProgWaterRunTime : Inherits cIrriProTable
    Private Const TOTAL_PROGRAMS As Integer = 60
    ''' <summary>
    ''' Typed as Object, so member access below is resolved at run time. The structure inside holds
    ''' arrays, which are references, so writes to their elements through this field stay in the
    ''' stored arrays.
    ''' </summary>
    Private m_structWaterRunTime As Object = New ProgWaterRunTimeData(TOTAL_PROGRAMS)
    ''' <summary>
    ''' Grid column indices. ROW_NUM_COL shows a 1-based program number. CheckValidation uses
    ''' WATER_TIME_COL as a boundary: only columns below it must hold numeric text.
    ''' </summary>
    Private Const ROW_NUM_COL As Byte = 0
    Private Const METHOD_COL As Byte = 1
    Private Const WATER_COL As Byte = 2
    Private Const BEFORE_COL As Byte = 3
    Private Const AFTER_COL As Byte = 4
    Private Const WATER_TIME_COL As Byte = 5
    Private Const BEFORE_TIME_COL As Byte = 6
    Private Const AFTER_TIME_COL As Byte = 7
    Private m_objStruct(TOTAL_PROGRAMS, 8) As Byte
    ''' <summary>
    ''' Parallel arrays in which index i of every array belongs to program i+1.
    ''' </summary>
    Private Structure ProgWaterRunTimeData
        Dim method() As Byte
        Dim water() As Single
        Dim before() As Single
        Dim after() As Single
        Dim water_time() As UInt32
        Dim before_time() As UInt32
        Dim after_time() As UInt32
        ''' <summary>
        ''' ReDim takes an upper bound, so Qty - 1 gives exactly Qty elements. For 60 this is
        ''' indices 0 to 59.
        ''' </summary>
        Public Sub New(ByVal Qty As Byte)
            ReDim method(Qty - 1)
            ReDim water(Qty - 1)
            ReDim before(Qty - 1)
            ReDim after(Qty - 1)
            ReDim water_time(Qty - 1)
            ReDim before_time(Qty - 1)
            ReDim after_time(Qty - 1)
        End Sub
    End Structure


    Sub New()
        ' The command ID is also passed to WriteErrorToFile to identify this table in error logs.
        m_intTableCommandID = 23
        m_enumTableVersion = TableVersion.VERSION_20
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Record size and total data size are the same value, so the whole table of 60 programs is
        ' handled as one record.
        struct_size = sizeof(m_structWaterRunTime)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub
    ''' <summary>
    ''' For each program the seven fields are converted in a fixed order. The buffer is therefore
    ''' interleaved by program, not grouped by field. Reordering these calls changes the byte
    ''' layout.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim byte_order As Integer = 1
        For i As Integer = 0 To TOTAL_PROGRAMS - 1
            ElementConverter(conv_buf, m_structWaterRunTime.method(i), data_direction, byte_order, IsBigEndian)
            ElementConverter(conv_buf, m_structWaterRunTime.water(i), data_direction, byte_order, IsBigEndian)
            ElementConverter(conv_buf, m_structWaterRunTime.before(i), data_direction, byte_order, IsBigEndian)
            ElementConverter(conv_buf, m_structWaterRunTime.after(i), data_direction, byte_order, IsBigEndian)
            ElementConverter(conv_buf, m_structWaterRunTime.water_time(i), data_direction, byte_order, IsBigEndian)
            ElementConverter(conv_buf, m_structWaterRunTime.before_time(i), data_direction, byte_order, IsBigEndian)
            ElementConverter(conv_buf, m_structWaterRunTime.after_time(i), data_direction, byte_order, IsBigEndian)
        Next
    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try


            Return True
        Catch ex As Exception
            WriteErrorToFile("Selector", "PrepareMDT", 0, 0, ex.Message, 0)
            Return False
        End Try

    End Function
    Public Overrides Sub SetRowsAndColsNum()
        ' Eight columns match the constants 0 to 7, with one row per program.
        m_intTableTotalColumns = 8
        m_intTableTotalRows = TOTAL_PROGRAMS
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Try
            For i As Integer = 0 To TOTAL_PROGRAMS - 1
                ' Row index 0 shows program number 1. Durations are stored as seconds and shown
                ' through FromSecondsToHH99MM59SS.
                dg_table.AddData(i + 1, i, ROW_NUM_COL)
                dg_table.AddData(m_structWaterRunTime.method(i), i, METHOD_COL)
                dg_table.AddData(IrrigationViewConverters.WaterToView(m_structWaterRunTime.water(i)), i, WATER_COL)
                dg_table.AddData(IrrigationViewConverters.WaterToView(m_structWaterRunTime.before(i)), i, BEFORE_COL)
                dg_table.AddData(IrrigationViewConverters.WaterToView(m_structWaterRunTime.after(i)), i, AFTER_COL)
                dg_table.AddData(FromSecondsToHH99MM59SS(m_structWaterRunTime.water_time(i)), i, WATER_TIME_COL)
                dg_table.AddData(FromSecondsToHH99MM59SS(m_structWaterRunTime.before_time(i)), i, BEFORE_TIME_COL)
                dg_table.AddData(FromSecondsToHH99MM59SS(m_structWaterRunTime.after_time(i)), i, AFTER_TIME_COL)
            Next
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' The error is logged and not rethrown, so rows filled before the failure stay in the
            ' grid.
            WriteErrorToFile("Selector", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Sub
    ''' <summary>
    ''' Inverse of the grid fill. The row-number column is never read back.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            For i As Integer = 0 To TOTAL_PROGRAMS - 1
                m_structWaterRunTime.method(i) = CInt(dg_table.Item(i, METHOD_COL))
                m_structWaterRunTime.water(i) = IrrigationViewConverters.WaterToTransmit(dg_table.Item(i, WATER_COL))
                m_structWaterRunTime.before(i) = IrrigationViewConverters.WaterToTransmit(dg_table.Item(i, BEFORE_COL))
                m_structWaterRunTime.after(i) = IrrigationViewConverters.WaterToTransmit(dg_table.Item(i, AFTER_COL))
                m_structWaterRunTime.water_time(i) = FromTimeHHMMSS_ToNumNew(dg_table.Item(i, WATER_TIME_COL))
                m_structWaterRunTime.before_time(i) = FromTimeHHMMSS_ToNumNew(dg_table.Item(i, BEFORE_TIME_COL))
                m_structWaterRunTime.after_time(i) = FromTimeHHMMSS_ToNumNew(dg_table.Item(i, AFTER_TIME_COL))
            Next

        Catch ex As Exception
            ' Flags the caller to skip transmission. Programs converted before the failure keep
            ' their new values in the structure.
            AbortTransmit = True
            WriteErrorToFile("Selector", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Sub
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim value1 As Object = 0
        Dim value2 As Object = 0
        m_objCheckValidationResult.Reset(TableDataBeforeChange)
        ' If the default check fails, the result is returned as reset, and help_array is left
        ' unchanged.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR Then
            Return m_objCheckValidationResult
        End If

        ' Empty input is not returned here. It is also rejected below, which restores the
        ' previous value and returns.
        If value.ToString = "" Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        End If

        ' An edit is rejected when CheckMinus fails, when it is empty, or when a column below
        ' WATER_TIME_COL gets non-numeric text. The three time columns skip the numeric test. A
        ' rejected edit restores the last accepted value from help_array.
        If CheckMinus(value) = False Or value.ToString = "" Or (col_num < WATER_TIME_COL And IsNumeric(value) = False) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value


        ' Recording the accepted value makes it the value that later rejected edits fall back to.
        help_array(row_num, col_num) = value
        Return m_objCheckValidationResult
    End Function
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        ' Every cell gets 0 as both limits and an empty message, whatever row or column is asked
        ' for.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Return m_objNumricMinMaxValue
    End Function

End Class
