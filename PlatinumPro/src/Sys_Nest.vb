' Stores the nest open time, close time and mode and moves them between conv_buf, a three-row grid
' and back. CopyData uses the buffer order open, close, mode, while the grid rows run mode, open,
' close. UpdateStruct therefore reads fixed rows in grid order, and UpdateStructFromDataTable
' looks each value up by its row name. CheckValidation checks the two times against 0 to 999, lets
' a mode edit through once it passes the default check, and restores from help_array when a check
' fails.
Imports DalnoMex

Public Class Sys_Nest
    Inherits cPlatinumProTable
#Region "Members"

    ''' <summary>
    ''' Filled by UpdateStruct, UpdateStructFromDataTable or CopyData, and read by the grid methods.
    ''' </summary>
    Public m_structSysNest As Sys_Nest_Struct
    Protected m_strListNestComboText As List(Of String)


#End Region

#Region "Methods"

    Public Sub New()
        MyBase.New()
        Me.m_strListNestComboText = New List(Of String)

        Me.m_intTableCommandID = 81
        Me._ShowColumnsHeader = False
        Me.m_strTableName = ""

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

#End Region

#Region "functions"

#Region "Table Base Functions"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The shared index makes the call order the buffer layout: OpenTime, CloseTime, then Mode.
        Dim index As Integer = 1

        Utilities.ElementConverterA(conv_buf, Me.m_structSysNest.OpenTime, data_direction, index)
        Utilities.ElementConverterA(conv_buf, Me.m_structSysNest.CloseTime, data_direction, index)
        Utilities.ElementConverterA(conv_buf, Me.m_structSysNest.Mode, data_direction, index)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        'Function should set m_intTableTotalRows and m_intTableTotalColumns according to the table's data
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)


        ' Names go to column 0 and values to column 1 of the same rows; these names are the keys
        ' that CheckValidation and UpdateStructFromDataTable match on.
        dg_table.AddData("SysPar_Nest_Mode", 0, 0)
        dg_table.AddData("SysPar_Nest_Open", 1, 0)
        dg_table.AddData("SysPar_Nest_Close", 2, 0)

        dg_table(0, 1, -1) = Me.m_structSysNest.Mode
        dg_table(1, 1, -1) = Me.m_structSysNest.OpenTime
        dg_table(2, 1, -1) = Me.m_structSysNest.CloseTime

        Me.UpdateHelpArray(dg_table)


    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Reads by fixed position, so it relies on the row order set in
        ' ConvertDataFromStructureToDataTable.
        Me.m_structSysNest.Mode = dg_table(0, 1, -1)
        Me.m_structSysNest.OpenTime = dg_table(1, 1, -1)
        Me.m_structSysNest.CloseTime = dg_table(2, 1, -1)


    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        Dim max_real_value As Object
        Dim min_real_value As Object
        Dim row_name As String

        ' One range, 0 to 999, is returned for every row, the mode row included.
        min_real_value = 0
        max_real_value = 999

        Me.m_objNumricMinMaxValue.MaxValue = max_real_value
        Me.m_objNumricMinMaxValue.MinValue = min_real_value
        Me.m_objNumricMinMaxValue.Message = ""

        row_name = CStr(dt_table.Rows(row_num).Item(0)).Split(".")(0)

        Return Me.m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min_real_value As Object = 0
        Dim max_real_value As Object = 0
        Dim row_name As String
        Dim tmp_min_max As New NumricMinMaxValueObject

        ' The result member is reused, so it starts from a fresh copy of the pre-edit table with
        ' no error.
        Me.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy

        Me.m_objCheckValidationResult.ErrorCode = 0
        Me.m_objCheckValidationResult.ErrorMsg = ""

        ' A value failing the default check is replaced in the copy by the previous value kept in
        ' help_array, and no range check follows.
        If (Me.CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR) Then
            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CType(Me.help_array, Object(,))(row_num, col_num)
            Return Me.m_objCheckValidationResult
        End If

        ' Only the text before the first dot in column 0 is compared, so a name such as
        ' "SysPar_Nest_Open.1" still matches.
        row_name = CStr(TableDataBeforeChange.Rows(row_num).Item(0)).Split(".")(0)

        If row_name = "SysPar_Nest_Open" OrElse row_name = "SysPar_Nest_Close" Then
            max_real_value = 999
            min_real_value = 0
        ElseIf row_name = "SysPar_Nest_Mode" Then

            ' Mode gets no range here: the value is stored and the method returns before the
            ' min/max check.
            If CType(Me.help_array, Object(,)) IsNot Nothing Then
                CType(Me.help_array, Object(,))(row_num, col_num) = value
            End If

            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            Return Me.m_objCheckValidationResult

        End If


        ' A time within 0 to 999, such as 120, is kept. A value such as 1000 sets the error code
        ' and language key, and the old value is restored if help_array exists. An unmatched row
        ' keeps the 0 to 0 range.
        If Utilities.CheckMinMaxValue(value, min_real_value, max_real_value) = True Then

            If CType(Me.help_array, Object(,)) IsNot Nothing Then
                CType(Me.help_array, Object(,))(row_num, col_num) = value
            End If

            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

        Else
            Me.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.CHECK_VALID_MSG_MINMAX
            Me.m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"

            If CType(Me.help_array, Object(,)) IsNot Nothing Then
                Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CType(Me.help_array, Object(,))(row_num, col_num)
            End If

            Return Me.m_objCheckValidationResult
        End If

        Return Me.m_objCheckValidationResult

    End Function

    ''' <summary>
    ''' Appends the three rows in grid order after the caller's rows. row_num is ByRef and goes
    ''' through Utilities.increase, so later rows continue below these.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

        With dg_table
            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Nest_Mode"
            .Item(Utilities.increase(row_num), 1, -1) = Me.m_structSysNest.Mode

            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Nest_Open"
            .Item(Utilities.increase(row_num), 1, -1) = Me.m_structSysNest.OpenTime

            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Nest_Close"
            .Item(Utilities.increase(row_num), 1, -1) = Me.m_structSysNest.CloseTime

        End With

    End Sub


    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)

        With dg_table
            ' Each value is found by its name key rather than by position, so the rows can sit
            ' anywhere in dg_table; each is converted with CShort before it is stored.
            Me.m_structSysNest.Mode = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_Nest_Mode", 0, 0, Nothing))
            Me.m_structSysNest.OpenTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_Nest_Open", 0, 0, Nothing))
            Me.m_structSysNest.CloseTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_Nest_Close", 0, 0, Nothing))

        End With

    End Sub

#End Region

#End Region

End Class
