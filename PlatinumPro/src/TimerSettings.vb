' Keeps five on/off timer records that are packed to and from the shared conversion buffer and
' edited as a four-row grid. The grid's first column is just the row number, 1 to 4. Records 1 to
' 4 map to the grid rows; record 0 is transferred by CopyData but never shown or changed.
Imports DalnoMex
Public Class TimerSettings : Inherits cPlatinumProTable
    Private Const ARRAY_SIZE As Short = 5
    Private timer_set(4) As TimerSettings_Struct
    Dim my_dt As datagridTable

    Public Structure TimerSettings_Struct
        Public Off As Short
        Public Onn As Short
    End Structure

    Public Sub New()
        m_intTableCommandID = 244
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        ' Each record goes Off then Onn in the buffer, while the grid shows Onn in column 1 and
        ' Off in column 2.
        For i = 0 To 4
            Utilities.ElementConverter(conv_buf, timer_set(i).Off, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, timer_set(i).Onn, data_direction, index, IsBigEndian)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        For i = 0 To m_intTableTotalRows - 1
            dg_table.AddData((i + 1), i, 0)
            dg_table.AddData(timer_set(i + 1).Onn, i, 1)
            dg_table.AddData(timer_set(i + 1).Off, i, 2)
        Next

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        For i = 0 To m_intTableTotalRows - 1
            timer_set(i + 1).Onn = CShort(dg_table(i, 1))
            timer_set(i + 1).Off = CShort(dg_table(i, 2))
        Next
    End Sub
End Class
