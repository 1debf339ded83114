''' <summary>
''' The table a designer controller (cControl_Designer) opens for a menu: it has no controller
''' behind it, so it holds the menu's command ID and main class name and no data.
''' </summary>
Public Class cDesignTable
    Inherits cTable

    Public ReadOnly Property MenuID As Integer

    Public Sub New(ByVal MenuID As Integer, ByVal CommandID As Integer, ByVal ClassName As String)
        MyBase.New()
        Me.MenuID = MenuID
        m_intTableCommandID = CShort(CommandID)
        m_strTableName = ClassName
    End Sub

    ''' <summary>No controller memory to copy from or to.</summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    End Sub

    ''' <summary>No data rows: the layout comes from the table's metadata.</summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 0
        m_intTableTotalColumns = 0
    End Sub

    ''' <summary>Nothing is sent: a designer table is never transmitted.</summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        AbortTransmit = True
    End Sub
End Class
