' Sends added mortality and culled counts for command 68 as two UInt16 values. The grid pairs an
' entry row set to 0 with a row showing the stored count: rows 0 and 1 for mortality, rows 2 and 3
' for culled. UpdateStruct reads only the entry rows.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class NewMortalityUpdate
    Inherits cTable

    Public Sub New()
        m_intTableCommandID = 68
    End Sub

    Protected m_intDailyMortality As UInt16
    Public Property AddMortality As UInt16
        Get
            Return m_intDailyMortality
        End Get
        Set(value As UInt16)
            m_intDailyMortality = value
        End Set
    End Property

    Protected m_intDailyCulled As UInt16
    Public Property AddedCulled As UInt16
        Get
            Return m_intDailyCulled
        End Get
        Set(value As UInt16)
            m_intDailyCulled = value
        End Set
    End Property

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim index As Integer = 1
        ' A write-only table has no buffer from a read (as BroilerManagementVariables does).
        If conv_buf Is Nothing Then ReDim conv_buf(m_intTotalTableDataSize)
        ' Mortality is converted before culled, and both use the same index variable, which starts
        ' at 1.
        ElementConverter(conv_buf, m_intDailyMortality, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_intDailyCulled, data_direction, index, IsBigEndian)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        dg_table(0, 1) = 0
        dg_table(1, 1) = m_intDailyMortality
        dg_table(2, 1) = 0
        dg_table(3, 1) = m_intDailyCulled
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Val turns the cell into a Double. The implicit conversion to UInt16 then rounds it and
    ''' throws for negative values or values above 65535.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_intDailyMortality = Val(dg_table(0, 1))
        m_intDailyCulled = Val(dg_table(2, 1))
    End Sub
End Class
