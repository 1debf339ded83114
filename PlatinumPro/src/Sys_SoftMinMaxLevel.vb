' Holds a temperature choice and a soft difference value and moves them between a device buffer
' and a two-row settings grid. CopyData picks the buffer layout from MemoryVersion. On the grid
' side, the difference passes through DiffToView on the way out and DiffToTransmit on the way
' back. GetMinMaxValue supplies editing bounds for the difference row only.
Imports System.Runtime.InteropServices
Imports DalnoMex

Public Class Sys_SoftMinMaxLevel
    Inherits cPlatinumProTable

    ''' <summary>
    ''' dumByte and dumInt are copied only to fill their buffer slots and never reach the grid.
    ''' </summary>
    Public m_StructMinMaxLevel As Sys_MinMaxLevel_Struct

    Public Sub New()
        m_intTableCommandID = 109
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer = 1

        ' From memory version 27 the buffer carries an extra Short, dumInt, between dumByte and
        ' Soft_Diff, while older versions go straight from dumByte to Soft_Diff. Soft_Diff
        ' therefore sits at a different offset depending on MemoryVersion.
        If MemoryVersion >= 27 Then
            Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.Temp_Choice, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.dumByte, data_direction, i) 'Skin temp-limit
            Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.dumInt, data_direction, i) 'Skin temp-limit
            Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.Soft_Diff, data_direction, i)
        Else
            Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.Temp_Choice, data_direction, i)
            Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.dumByte, data_direction, i) 'Skin temp-limit
            Utilities.ElementConverterA(conv_buf, m_StructMinMaxLevel.Soft_Diff, data_direction, i)
        End If
        

    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' Row 0 shows Soft_Diff converted by DiffToView and row 1 shows the raw Temp_Choice.
        ' UpdateStruct reads the same positions back through DiffToTransmit.
        dg_table.Item(0, 1) = DiffToView(m_StructMinMaxLevel.Soft_Diff)
        dg_table.Item(1, 1) = m_StructMinMaxLevel.Temp_Choice
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_StructMinMaxLevel.Soft_Diff = DiffToTransmit(dg_table.Item(0, 1))
        m_StructMinMaxLevel.Temp_Choice = dg_table.Item(1, 1)
    End Sub


    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        ' Bounds start at zero with an empty message, so any row other than the difference row
        ' comes back with a 0 to 0 range.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' Only the part of the column 0 key before the first dot is compared, e.g.
        ' Sys_SoftMin_DiffBelowHeat.1 gives Sys_SoftMin_DiffBelowHeat. A key without a dot is used
        ' whole.
        Dim ParName As String = CStr(dt_table.Rows(row_num).Item(0)).Split(".")(0)

        Select Case ParName
            Case "Sys_SoftMin_DiffBelowHeat"
                ' Replaces the shared object with a new one rather than changing the fields reset
                ' above.
                m_objNumricMinMaxValue = GetDiffBelowHeatBoundaries()
        End Select

        Return m_objNumricMinMaxValue
    End Function

    Private Function GetDiffBelowHeatBoundaries() As NumricMinMaxValueObject

        ' The raw range 0 to 50 is passed through DiffToView so the bounds are in the same units
        ' the grid shows.
        Return New NumricMinMaxValueObject With {.MinValue = DiffToView(0), .MaxValue = DiffToView(50)}
    End Function

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)
        Dim row_index As Short
        With dg_table

            .AddRow()
            row_index = row_num
            ' Rows are added in the same order ConvertDataFromStructureToDataTable addresses them:
            ' difference first, temperature choice second.
            .Item(Utilities.increase(row_index), 1) = DiffToView(m_StructMinMaxLevel.Soft_Diff)
            row_num = row_index

            .AddRow()
            row_index = row_num
            .Item(Utilities.increase(row_index), 1) = m_StructMinMaxLevel.Temp_Choice
            row_num = row_index
        End With
    End Sub

   
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        ' Any conversion failure is logged and swallowed. Convert.ToByte fails for values outside
        ' 0 to 255. Temp_Choice is assigned first, so a failure on the difference keeps the new
        ' Temp_Choice, while a failure on Temp_Choice leaves both fields unchanged.
        Try
            With m_StructMinMaxLevel
                .Temp_Choice = Convert.ToByte(Utilities.GetValueFromGridByName(dg_table, "Sys_SoftMin_TempChoice", 0, 0, Nothing))
                .Soft_Diff = Convert.ToSingle(DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "Sys_SoftMin_DiffBelowHeat", 0, 0, Nothing)))
            End With
        Catch ex As Exception
            Utilities.WriteErrorToFile("Sys_SoftMinMaxLevel", "UpdateStructFromDataTable", 0, 0, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' dumInt occupies buffer space only when MemoryVersion is 27 or higher.
    ''' </summary>
    Structure Sys_MinMaxLevel_Struct

        Public Temp_Choice As Byte
        Public dumByte As Byte
        Public dumInt As Short
        Public Soft_Diff As Single

    End Structure

End Class
