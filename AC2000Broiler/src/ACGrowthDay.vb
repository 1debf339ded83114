' Holds one growth-day value for table command 16. CopyData moves it between the conversion buffer
' and the field with ElementConverter, and the grid shows it in column 1 of row 0.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class ACGrowthDay
    Inherits cTable


    Public Sub New()
        m_intTableCommandID = 16
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ElementConverter(conv_buf, m_intGrowthDay, data_direction, 1, IsBigEndian)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        dg_table(0, 1) = m_intGrowthDay
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' CByte throws for any cell value outside 0 to 255 rather than clamping it.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_intGrowthDay = CByte(dg_table(0, 1))
    End Sub

End Class
