' Holds one Single setting for command 158 and moves it between a byte buffer, a one-row,
' two-column grid and a list of named parameter rows. CopyData reads or writes m_floatBand through
' conv_buf depending on data_direction. ConvertDataFromStructureToDataTable and UpdateStruct copy
' it to and from grid cell (0,1), and InsertDataToTableRows appends it as a named row.
Imports DalnoMex

''' <summary>
'''   Class for command 158 - the Sys_STDFoggers struct
'''   Command_ID = 158
'''   TableType = 2
'''   Table Size. 4 Bytes
'''   struct was first added to "Basic_Settings_V_3_20.xlsx" file.
'''   in "Param_Table_pack.h" file that is located at PrivateLib\PrivateLib\RS485_Protocol catalog
'''   minimum vatsion = 2.1
''' </summary>
''' <remarks></remarks>

Public Class Sys_STDFoggers
    Inherits cPlatinumProTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 158
        _ShowColumnsHeader = False
    End Sub
    Public m_floatBand As Single

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Conversion starts at position 1 of conv_buf, and this table carries only this one field.
        Dim ptr = 1
        Utilities.ElementConverterA(conv_buf, m_floatBand, data_direction, ptr)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Row 0, column 1 is the only value cell used, and it lies inside the 1 by 2 size set in
        ' SetRowsAndColsNum.
        dg_table(0, 1) = m_floatBand
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' If the cell cannot be read as a number, CSng throws and m_floatBand keeps its old value.
        m_floatBand = CSng(dg_table(0, 1))
    End Sub

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, _
                                              ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)
        Dim m_dg_table As datagridTable = dg_table


        ' The name is written at row_num and the value at Utilities.increase(row_num); row_num is
        ' ByRef, so the caller continues from wherever it ends.
        dg_table.AddRow()
        m_dg_table(row_num, GridColName.ParameterName) = "SysPar_Fogs_HumBand"
        m_dg_table(Utilities.increase(row_num), GridColName.ParameterValue) = m_floatBand


    End Sub

End Class
