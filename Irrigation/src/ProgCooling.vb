' Holds eight cooling programs in a list of structures and moves them between a controller byte
' buffer and an editing grid. InitializeTable sets the record size from one program's measured
' size. CopyData converts every program field by field over conv_buf in the given direction. On
' the grid side the whole list travels as one JSON string in a single cell, and UpdateStruct
' deserializes that string back into the list. The list is the state all three paths share.
Imports DalnoMex
Imports SolnoLio
Imports System.Web.Script.Serialization


Public Class ProgCooling
    Inherits cIrrigationTable
    ''' <summary>
    ''' Number of programs in the table; CopyData walks this many and the record size is this many
    ''' times one program's size.
    ''' </summary>
    Private Const MAX_COOLING_PROG As Integer = 8
    Private Const VALVES_QTY As Integer = 10
    Private Const TEMP_SENSORS_QTY As Integer = 2
    Private Const RH_SENSORS_QTY As Integer = 2
    Private Const COOLING_PROG_COLUMNS As Integer = 8
    Private Const TIME_QTY As Integer = 2

    ''' <summary>
    ''' One program as it sits in the buffer; with the usual type sizes (Byte 1, Int16 2, Single 4,
    ''' UInt32 4) its fields come to 10+2+2+1+4+8+8+8+8+8 = 59 bytes.
    ''' </summary>
    <Serializable()>
    Public Structure ProgCoolingData
        Dim valve() As Byte
        Dim t_sens() As Byte
        Dim rh_sens() As Byte
        Dim priority As Byte
        Dim humidity() As Int16
        Dim from_time() As Single
        Dim to_time() As Single
        Dim temp() As Single
        Dim on_time() As UInt32
        Dim off_time() As UInt32

        ''' <summary>
        ''' Every array is sized from the class constants, which are the lengths CopyData indexes up
        ''' to; a structure made without this constructor has Nothing arrays.
        ''' </summary>
        Sub New(ByVal Qty As Byte)
            ReDim valve(VALVES_QTY - 1)
            ReDim t_sens(TEMP_SENSORS_QTY - 1)
            ReDim rh_sens(RH_SENSORS_QTY - 1)
            ReDim humidity(TIME_QTY - 1)
            ReDim from_time(TIME_QTY - 1)
            ReDim to_time(TIME_QTY - 1)
            ReDim temp(TIME_QTY - 1)
            ReDim on_time(TIME_QTY - 1)
            ReDim off_time(TIME_QTY - 1)
        End Sub
    End Structure
    ''' <summary>
    ''' One program instance, used here only to measure a program's size in InitializeTable.
    ''' </summary>
    Private m_structCooling = New ProgCoolingData(MAX_COOLING_PROG)
    ''' <summary>
    ''' The programs themselves, filled in place by CopyData or replaced as a whole by UpdateStruct.
    ''' </summary>
    Private m_listStructCooling As New List(Of ProgCoolingData)
    Public Sub New()
        m_intTableCommandID = 27
        m_enumTableVersion = TableVersion.Version_1
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The whole table is a single record of eight programs, so record size and total data size
        ' are the same value.
        struct_size = (Utilities.sizeof(m_structCooling) * MAX_COOLING_PROG)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' One position into conv_buf is shared by every conversion below, starting at 1, so the
        ' order of these loops fixes where each field sits in the buffer.
        Dim start_index As Integer = 1
        ' The list is rebuilt as eight fresh programs with arrays sized by the constants only
        ' when it does not already hold eight programs.
        If m_listStructCooling.Count <> MAX_COOLING_PROG Then m_listStructCooling.Clear()
        For idx As Integer = 0 To MAX_COOLING_PROG - 1
            ' A fresh program with full-length arrays is appended whenever the list is shorter
            ' than the current index.
            If m_listStructCooling.Count <= idx Then m_listStructCooling.Add(New ProgCoolingData(0))
            For i As Integer = 0 To VALVES_QTY - 1
                ' The indexer returns a copy of the structure, but its arrays are references, so
                ' converting an element through it changes the array stored in the list.
                Utilities.ElementConverter(conv_buf, m_listStructCooling(idx).valve(i), data_direction, start_index, IsBigEndian)
            Next

            For i As Integer = 0 To TEMP_SENSORS_QTY - 1
                Utilities.ElementConverter(conv_buf, m_listStructCooling(idx).t_sens(i), data_direction, start_index, IsBigEndian)
            Next

            For i As Integer = 0 To RH_SENSORS_QTY - 1
                Utilities.ElementConverter(conv_buf, m_listStructCooling(idx).rh_sens(i), data_direction, start_index, IsBigEndian)
            Next

            ' priority is a plain field, so converting it through the indexer would only change a
            ' temporary copy; it is converted on a local copy that is then stored back.
            Dim cooling As ProgCoolingData = m_listStructCooling(idx)
            Utilities.ElementConverter(conv_buf, cooling.priority, data_direction, start_index, IsBigEndian)
            m_listStructCooling(idx) = cooling

            For i As Integer = 0 To TIME_QTY - 1
                Utilities.ElementConverter(conv_buf, m_listStructCooling(idx).humidity(i), data_direction, start_index, IsBigEndian)
            Next

            For i As Integer = 0 To TIME_QTY - 1
                Utilities.ElementConverter(conv_buf, m_listStructCooling(idx).from_time(i), data_direction, start_index, IsBigEndian)
            Next

            For i As Integer = 0 To TIME_QTY - 1
                Utilities.ElementConverter(conv_buf, m_listStructCooling(idx).to_time(i), data_direction, start_index, IsBigEndian)
            Next

            For i As Integer = 0 To TIME_QTY - 1
                Utilities.ElementConverter(conv_buf, m_listStructCooling(idx).temp(i), data_direction, start_index, IsBigEndian)
            Next

            For i As Integer = 0 To TIME_QTY - 1
                Utilities.ElementConverter(conv_buf, m_listStructCooling(idx).on_time(i), data_direction, start_index, IsBigEndian)
            Next

            For i As Integer = 0 To TIME_QTY - 1
                Utilities.ElementConverter(conv_buf, m_listStructCooling(idx).off_time(i), data_direction, start_index, IsBigEndian)
            Next

        Next
    End Sub

    Public Overrides Function PrepareMDT(ByVal [SelectedLanguage] As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' There is nothing to prepare for this table, so it reports success.
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("Selector", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, Nothing, Nothing)
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' The grid is declared as 2 by 6, though the cooling data travels only as JSON in cell
        ' (0,0).
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 6
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As [Lang])
        Try
            ' All eight programs with their arrays become one JSON string in cell (0,0);
            ' help_array is then refreshed from the grid.
            Dim json As String = New JavaScriptSerializer().Serialize(m_listStructCooling)
            dg_table.AddData(json, 0, 0)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("Cooling", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' Cell (0,0) must hold the JSON written by ConvertDataFromStructureToDataTable, and
            ' the list takes whatever programs and array lengths it contains. On failure the old
            ' list stays, the error is only logged and AbortTransmit is left as passed.
            m_listStructCooling = New JavaScriptSerializer().Deserialize(Of List(Of ProgCoolingData))(CStr(dg_table.TheDataTable.Rows(0).ItemArray(0)))
        Catch ex As Exception
            Utilities.WriteErrorToFile("Cooling", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
        End Try
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As Data.DataTable) As CheckValidationResult
        ' The result starts from the table as it was before the edit, and a failed default check
        ' returns it with no change recorded.
        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        Dim RetError As CheckValidErrorCodes = CheckDefaultValidation(value)

        If RetError <> CheckValidErrorCodes.NO_ERROR Then
            Return m_objCheckValidationResult
        End If

        If value.ToString = "" Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        End If
        If Utilities.CheckMinus(value) = False Or IsNumeric(value) = False Then

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)

        End If

        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As Data.DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        ' Every cell reports 0 as both limits with an empty message, whatever row or column is
        ' asked for.
        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)
        m_objNumricMinMaxValue.Message = ""
        Return m_objNumricMinMaxValue
    End Function

End Class
