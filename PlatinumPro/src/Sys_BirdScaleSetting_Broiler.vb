' Stores an upper and a lower broiler bird scale setting and moves them between conv_buf, a
' two-row grid and back. CopyData fixes the buffer layout. ConvertDataFromStructureToDataTable and
' InsertDataToTableRows put the values into column 1, and UpdateStruct reads them back from fixed
' rows 0 and 1. CheckValidation accepts an edited cell only if it lies within 5 to 50; otherwise
' it restores the value held in help_array, which UpdateHelpArray refreshes after the grid is
' filled.
Imports DalnoMex

Public Class Sys_BirdScaleSetting_Broiler
    Inherits cPlatinumProTable


#Region "Structures"

    ''' <summary>
    ''' Upper comes before Lower both in the buffer and in the grid rows.
    ''' </summary>
    Private Structure SysBirdScaleSetting_Bro
        Public Upper As UShort
        Public Lower As UShort
    End Structure

#End Region

#Region "Members"

    Private SysSetting As SysBirdScaleSetting_Bro

#End Region

#Region "Methods"

    Public Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 142
        Me.enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

#End Region

#Region "Funtions"
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Both calls get the same index variable, so the call order is the field order in
        ' conv_buf: Upper, then Lower.
        Dim index As Integer = 1

        Utilities.ElementConverterA(conv_buf, Me.SysSetting.Upper, data_direction, index)
        Utilities.ElementConverterA(conv_buf, Me.SysSetting.Lower, data_direction, index)

    End Sub ' CopyData


    Public Overrides Sub SetRowsAndColsNum()
        'Function should set m_intTableTotalRows and m_intTableTotalColumns according to the table's data
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 2
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Row 0 holds Upper and row 1 holds Lower; UpdateStruct reads the same rows, so the two
        ' methods must change together.
        dg_table(0, 1, -1) = Me.SysSetting.Upper
        dg_table(1, 1, -1) = Me.SysSetting.Lower

        Me.UpdateHelpArray(dg_table)

    End Sub


    ''' <summary>
    ''' Appends two rows after the rows the caller has already added, each with its name key in
    ''' column 0 and its value in column 1. row_num is ByRef and goes through Utilities.increase so
    ''' the caller's counter moves on. CheckValidation matches rows by these same keys.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

        With dg_table
            .AddRow()
            .Item(row_num, 0, -1) = "SysBirdScaleSetting_BroUpper"
            .Item(Utilities.increase(row_num), 1, -1) = Me.SysSetting.Upper

            .AddRow()
            .Item(row_num, 0, -1) = "SysBirdScaleSetting_BroLower"
            .Item(Utilities.increase(row_num), 1, -1) = Me.SysSetting.Lower

        End With
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Me.SysSetting.Upper = dg_table(0, 1, -1)
        Me.SysSetting.Lower = dg_table(1, 1, -1)
    End Sub


    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        Dim max_real_value As Object
        Dim min_real_value As Object
        Dim row_name As String

        ' The same 5 to 50 range is returned whatever row is asked for.
        max_real_value = 50
        min_real_value = 5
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

        ' The result object is a member reused between calls, so it starts from a copy of the
        ' pre-edit table with any earlier error cleared.
        Me.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy

        Me.m_objCheckValidationResult.ErrorCode = 0
        Me.m_objCheckValidationResult.ErrorMsg = ""

        ' Input that fails the default check is dropped: the cell in the copy is set back to the
        ' help_array value and the method returns without a range check.
        If (Me.CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR) Then
            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CType(Me.help_array, Object(,))(row_num, col_num)
            Return Me.m_objCheckValidationResult
        End If

        ' The key is the text before the first dot in column 0, so
        ' "SysBirdScaleSetting_BroUpper.x" still matches.
        row_name = CStr(TableDataBeforeChange.Rows(row_num).Item(0)).Split(".")(0)

        ' A row with any other name keeps the 0 to 0 range set at the top.
        If row_name = "SysBirdScaleSetting_BroUpper" OrElse row_name = "SysBirdScaleSetting_BroLower" Then
            max_real_value = 50
            min_real_value = 5
        End If

        ' For example "30" passes and is written to help_array and to the copy, while "60" fails
        ' and the previous value is put back.
        If Utilities.CheckMinMaxValue(value, min_real_value, max_real_value) = True Then

            If CType(Me.help_array, Object(,)) IsNot Nothing Then
                CType(Me.help_array, Object(,))(row_num, col_num) = value
            End If

            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Else
            ' The error code and language key let the caller show the range message; the cell in
            ' the copy reverts only when help_array exists.
            Me.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.CHECK_VALID_MSG_MINMAX
            Me.m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"

            If CType(Me.help_array, Object(,)) IsNot Nothing Then
                Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CType(Me.help_array, Object(,))(row_num, col_num)
            End If

            Return Me.m_objCheckValidationResult
        End If

        Return Me.m_objCheckValidationResult
    End Function
#End Region

End Class
