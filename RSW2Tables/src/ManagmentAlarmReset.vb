' Holds one alarm-reset byte, shown in a single cell and sent with command 3. Every step acts only
' when Table_Version is 0, so other versions leave the byte untouched.
Imports SolnoLio
Imports DalnoMex

Public Class ManagmentAlarmReset
    Inherits cRSW2Table

    Dim alarmReset As Byte

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 3
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        If Table_Version = 0 Then CopyDataVer0(data_direction)

    End Sub

    Private Sub CopyDataVer0(ByVal data_direction As DataDirection)

        ' This never reads or writes conv_buf. The byte is cleared to 0 in both directions,
        ' whatever arrived or was edited.
        alarmReset = 0

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        If Table_Version = 0 Then UpdateDataGridVer0(dg_table)

    End Sub

    Private Sub UpdateDataGridVer0(ByRef dg_table As datagridTable)

        dg_table.AddData(alarmReset, 0, 1)

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        If Table_Version = 0 Then UpdateStructVer0(dg_table)
    End Sub

    Private Sub UpdateStructVer0(ByVal dg_display As datagridTable)

        ' Row 0, column 1 is the same cell that UpdateDataGridVer0 fills.
        alarmReset = dg_display(0, 1, -1)

    End Sub

End Class
