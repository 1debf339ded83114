' Reads a single pressure value from the controller with command 124 and shows it in column 1 of a
' one-row, two-column grid with refresh enabled; the Pressure property returns the last value
' copied.
Imports SolnoLio
Imports DalnoMex

Public Class PressureTest : Inherits cPlatinumProTable

    Private press As Short
    Public ReadOnly Property Pressure As Short
        Get
            Return press
        End Get
    End Property
    Sub New()
        m_intTableCommandID = 124
        _ShowColumnsHeader = False
        m_boolRefreshTable = True

    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The whole payload is one short at position 1.
        Utilities.ElementConverter(conv_buf, press, data_direction, 1)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        dg_table.AddData(press, 0, 1)
    End Sub

End Class
