' Maps one analog-output setting, plus a fan boost time on newer table versions, between a byte
' buffer, a two-by-two grid and validation. CopyData moves fields to or from conv_buf.
' ConvertDataFromStructureToDataTable fills the grid, and UpdateStruct reads it back.
' CheckValidation keeps edited cells within 0 to 10, using help_array to hold the last accepted
' grid values. Sys_AnalogOutputNew is the same table under command ID 294.
Imports DalnoMex

Public Class Sys_AnalogOutputNew
    Inherits PlatinumPro.Sys_AnalogOutput

    Public Sub New()
        ' Only the command ID differs from the base table's 218.
        m_intTableCommandID = 294
        Me._ShowColumnsHeader = False
        m_strTableName = ""

    End Sub

End Class

Public Class Sys_AnalogOutput
    Inherits cPlatinumProTable

    Private AnalogOutput As Single
    Private FanBoostTime As Byte
    Private DummyByte As Byte
    Private DummyInt As Short

    Public Sub New()
        m_intTableCommandID = 218
        Me._ShowColumnsHeader = False
        m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The same index variable is passed to every converter call, so the call order sets where
        ' each field sits in conv_buf.
        Dim index As Integer = 1
        Utilities.ElementConverterA(conv_buf, Me.AnalogOutput, data_direction, index)

        ' Version 1 tables carry only AnalogOutput; FanBoostTime and the two dummy fields are left
        ' untouched for them.
        If Table_Version >= 2 Then
            Utilities.ElementConverterA(conv_buf, Me.FanBoostTime, data_direction, index)
            Utilities.ElementConverterA(conv_buf, Me.DummyByte, data_direction, index)
            Utilities.ElementConverterA(conv_buf, Me.DummyInt, data_direction, index)
        End If

    End Sub   'CopyData
    Public Overrides Sub SetRowsAndColsNum()
        ' < == == == == == == == == == == == == == == == == == == == == 
        '- ROWS  : NUMBER
        ' < == == == == == == == == == == == == == == == == == == == == 
        m_intTableTotalRows = 2
        ' < == == == == == == == == == == == == == == == == == == == == 
        '- COLUMNS  : NUMBER
        ' < == == == == == == == == == == == == == == == == == == == == 
        m_intTableTotalColumns = 2
    End Sub 'SetRowsAndColsNum
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        ' Values sit in column 1: row 0 holds AnalogOutput and row 1 holds FanBoostTime.
        dg_table.AddData(Me.AnalogOutput, 0, 1)
        dg_table.AddData(Me.FanBoostTime, 1, 1)

        Me.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Me.AnalogOutput = CSng(dg_table(0, 1))
        ' CByte rounds the cell value and throws on values outside 0 to 255.
        Me.FanBoostTime = CByte(dg_table(1, 1))
    End Sub

#Region "Check Validation"

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 10

        ' The limits are cleared first and then set to 0 and 10 for every row and column.
        m_objNumricMinMaxValue.MaxValue = CSng(Nothing)
        m_objNumricMinMaxValue.MinValue = CSng(Nothing)
        m_objNumricMinMaxValue.Message = ""

        m_objNumricMinMaxValue.MaxValue = MaxValue
        m_objNumricMinMaxValue.MinValue = MinValue

        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 10

        ' Edits go into a copy of the prior table, so a rejected value can be put back from
        ' help_array.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""

        ' On a default-check failure the cell is restored and the result returns with ErrorCode
        ' still NoError.
        If Me.CheckDefaultValidation(value) <> DalnoMex.CheckValidErrorCodes.NoError Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CType(Me.help_array, Object(,))(row_num, col_num)
            Return m_objCheckValidationResult
        End If


        ' For example, "12" fails the 0 to 10 range and is reverted, while "7" is stored in both
        ' help_array and the copy.
        If Utilities.CheckMinMaxValue(value, MinValue, MaxValue) = True Then
            CType(Me.help_array, Object(,))(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Else    'occur when value is not valid
            m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.ValueOutOfRange
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CType(Me.help_array, Object(,))(row_num, col_num)
            Return m_objCheckValidationResult

        End If

        Return m_objCheckValidationResult
    End Function

#End Region 'Check Validation

End Class
