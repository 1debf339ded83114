' Moves a breeder pair of female and male upper and lower scale limits between the controller
' buffer and a fixed four-row, two-column grid. CopyData, ConvertDataFromStructureToDataTable and
' UpdateStruct all use the same order (female upper, female lower, male upper, male lower), so
' buffer position and grid row stay aligned. CheckValidation bounds those rows to 5 to 50 and
' keeps help_array current for reverting rejected edits.
Imports DalnoMex
Imports System.Runtime.InteropServices
Public Class Sys_BirdScaleSetting_Breeder
    Inherits cPlatinumProTable
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 118
        enable_send_to = True

        _ShowColumnsHeader = False
    End Sub

    ''' <summary>
    ''' One layout used twice, once per sex, each holding two 16-bit unsigned limits.
    ''' </summary>
    Private Structure SysBirdScaleSetting_Bre
        Dim Upper As UInt16
        Dim Lower As UInt16

    End Structure

    Private SysSettingFemale As SysBirdScaleSetting_Bre
    Private SysSettingMale As SysBirdScaleSetting_Bre
#Region "Sys_BirdScaleSetting"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim fake As Int32 = 1
        ' Four UInt16 values in fixed order. Changing the order here without changing the grid
        ' methods would put female and male limits on the wrong rows.
        Utilities.ElementConverterA(conv_buf, SysSettingFemale.Upper, data_direction, fake)
        Utilities.ElementConverterA(conv_buf, SysSettingFemale.Lower, data_direction, fake)
        Utilities.ElementConverterA(conv_buf, SysSettingMale.Upper, data_direction, fake)
        Utilities.ElementConverterA(conv_buf, SysSettingMale.Lower, data_direction, fake)

    End Sub

    ''' <summary>
    ''' Always four rows, since this table removes no rows for any mode.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)


        dg_table(0, 1) = SysSettingFemale.Upper
        dg_table(1, 1) = SysSettingFemale.Lower
        dg_table(2, 1) = SysSettingMale.Upper
        dg_table(3, 1) = SysSettingMale.Lower

        ' Stores the values just shown, so CheckValidation can restore a cell after a rejected
        ' edit.
        UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        SysSettingFemale.Upper = dg_table(0, 1)
        SysSettingFemale.Lower = dg_table(1, 1)
        SysSettingMale.Upper = dg_table(2, 1)
        SysSettingMale.Lower = dg_table(3, 1)

    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Int32, ByVal col_num As Int32, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim min_max_value As New NumricMinMaxValueObject

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        'base class check
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' Only the part of the column-0 name before the first dot is matched. Any other name
        ' leaves both bounds at 0.
        Dim row_name As String = TableDataBeforeChange.Rows(row_num).Item(0).ToString.Split(".")(0)
        Select Case row_name
            Case "SysBirdScaleSetting_BreFemaleLower", "SysBirdScaleSetting_BreFemaleUpper", "SysBirdScaleSetting_BreMaleLower", "SysBirdScaleSetting_BreMaleUpper"
                max_value = 50
                min_value = 5

        End Select

        ' On success help_array takes the new value, so it becomes the value restored on the next
        ' rejection.
        If Utilities.CheckMinMaxValue(value, min_value, max_value) = True Then

            If help_array IsNot Nothing Then
                help_array(row_num, col_num) = value
            End If

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

        Else
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.MinMaxError
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            If help_array IsNot Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If
            Return m_objCheckValidationResult
        End If
        Return m_objCheckValidationResult
    End Function

#End Region

End Class
