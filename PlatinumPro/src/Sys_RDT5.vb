' Holds a record of one status byte plus five type bytes and five difference values for table
' command 125, and moves it between conv_buf, the record and a ten-row, two-column grid. The
' constructor must size the arrays before CopyData or the grid methods touch them. CopyData reads
' or writes the record, and ConvertDataFromStructureToDataTable shows the five differences in rows
' 0 to 4 and the five types in rows 5 to 9. CheckValidation range-checks difference rows by their
' label, and UpdateStruct writes the grid back. Status travels only through the buffer and is
' never shown in the grid.
Imports System.Data.DataTable
Imports DalnoMex

Public Class Sys_RDT5
    Inherits cPlatinumProTable

    Public m_structSysRdt5 As Sys_RDT5_Struct
    Protected m_strListRdt5ComboText As New List(Of String)
    ''' <summary>
    ''' Loop bound for CopyData, which must not exceed the five elements that Initialize allocates.
    ''' </summary>
    Protected NUM_OF_ELEMNTS As Byte = 5

#Region "Structure"

    Public Structure Sys_RDT5_Struct

        Dim Status As Byte
        Dim Type() As Byte
        Dim Diff() As Single

        ''' <summary>
        ''' ReDim with upper bound 4 gives five elements, indices 0 to 4; without this call Type and
        ''' Diff are Nothing and any element access fails.
        ''' </summary>
        Public Sub Initialize()

            ReDim Type(4)
            ReDim Diff(4)

        End Sub

    End Structure

#End Region

    Public Sub New()

        m_intTableCommandID = 125
        _ShowColumnsHeader = False
        m_strTableName = ""

        ' Sizes the arrays at construction so that CopyData and the grid methods can index them.
        m_structSysRdt5.Initialize()

    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub

#Region "Data table"

    Public Overrides Sub CopyData(data_direction As DataDirection)

        Dim point As Integer = TableShowOrderStartNum - 1

        ' Status comes first, then the five elements as interleaved pairs Type(0), Diff(0),
        ' Type(1), Diff(1) and so on, all through one shared position variable.
        Utilities.ElementConverterA(conv_buf, m_structSysRdt5.Status, data_direction, point)

        For i As Integer = 0 To NUM_OF_ELEMNTS - 1
            Utilities.ElementConverterA(conv_buf, m_structSysRdt5.Type(i), data_direction, point)
            Utilities.ElementConverterA(conv_buf, m_structSysRdt5.Diff(i), data_direction, point)
        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 10

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)


        ' Differences go through DiffToView for display and back through DiffToTransmit in
        ' UpdateStruct, while types are copied as raw bytes.
        dg_table(0, 1) = DiffToView(m_structSysRdt5.Diff(0))
        dg_table(1, 1) = DiffToView(m_structSysRdt5.Diff(1))
        dg_table(2, 1) = DiffToView(m_structSysRdt5.Diff(2))
        dg_table(3, 1) = DiffToView(m_structSysRdt5.Diff(3))
        dg_table(4, 1) = DiffToView(m_structSysRdt5.Diff(4))

        dg_table(5, 1) = m_structSysRdt5.Type(0)
        dg_table(6, 1) = m_structSysRdt5.Type(1)
        dg_table(7, 1) = m_structSysRdt5.Type(2)
        dg_table(8, 1) = m_structSysRdt5.Type(3)
        dg_table(9, 1) = m_structSysRdt5.Type(4)

        ' This snapshot is what CheckValidation restores when an edit is rejected.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)


        m_structSysRdt5.Diff(0) = DiffToTransmit(dg_table(0, 1))
        m_structSysRdt5.Diff(1) = DiffToTransmit(dg_table(1, 1))
        m_structSysRdt5.Diff(2) = DiffToTransmit(dg_table(2, 1))
        m_structSysRdt5.Diff(3) = DiffToTransmit(dg_table(3, 1))
        m_structSysRdt5.Diff(4) = DiffToTransmit(dg_table(4, 1))

        ' These are Byte assignments, so each type cell must hold a whole number from 0 to 255.
        m_structSysRdt5.Type(0) = dg_table(5, 1)
        m_structSysRdt5.Type(1) = dg_table(6, 1)
        m_structSysRdt5.Type(2) = dg_table(7, 1)
        m_structSysRdt5.Type(3) = dg_table(8, 1)
        m_structSysRdt5.Type(4) = dg_table(9, 1)

    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject

        ' Returns the same shared min/max object for every cell, whatever the row, column or unit
        ' settings.
        Return m_objNumricMinMaxValue

    End Function

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim MinVal As Object = 0
        Dim MaxVal As Object = 0
        Dim objTempNumricMinMaxValueObject As New NumricMinMaxValueObject

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        Dim default_check_result As CheckValidErrorCodes = MyBase.CheckDefaultValidation(value)
        ' A failed base check restores the help_array value with ErrorCode left at NO_ERROR.
        If (default_check_result <> CheckValidErrorCodes.NO_ERROR) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' Picks limits by the row's label in column 0, taking the text before the first dot, so a
        ' label like RDT_StageDiff3.x yields RDT_StageDiff3, and a label without a dot is used
        ' whole.
        Select Case CStr(TableDataBeforeChange.Rows(row_num).Item(0)).Split(".")(0)

            Case "RDT_StageDiff1", "RDT_StageDiff2", "RDT_StageDiff3", "RDT_StageDiff4", "RDT_StageDiff5" 'steps in the stage
                ' Each of the five stage differences is limited to DiffToView(-20) through
                ' DiffToView(55.6).
                MaxVal = DiffToView(55.6)
                MinVal = DiffToView(-20)

            Case Else ' If we come to validation for unknow reason
                ' Other rows, including the type rows, are accepted as entered, and help_array is
                ' updated only when it exists.
                If Not help_array Is Nothing Then
                    help_array(row_num, col_num) = value
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = (value)
                Return m_objCheckValidationResult

        End Select

        '---Min/Max validation---'
        If Utilities.CheckMinMaxValue(value, MinVal, MaxVal) Then
            If Not help_array Is Nothing Then
                help_array(row_num, col_num) = value
            End If
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = (value)
        Else 'out of range: return old value
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Warning_Reset_Value
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            ' Without help_array the cell keeps its value from the copied pre-change table, which
            ' already holds the old value.
            If Not help_array Is Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If
            Return m_objCheckValidationResult
        End If

        Return m_objCheckValidationResult

    End Function

    ''' <summary>
    ''' The body is empty, so the base class version does not run for this table.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

    End Sub

    ''' <summary>
    ''' The body is empty, so the base class version does not run for this table.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)

    End Sub

#End Region

End Class
