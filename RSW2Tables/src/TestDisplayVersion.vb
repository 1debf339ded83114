' Reads seven version bytes from the controller under command 1 and shows them as one text cell.
' Only bytes 3, 4 and 5 are displayed; for example, if bytes 3 to 5 hold 2, 7 and 9, the cell
' reads 2.07r09.
Imports SolnoLio
Imports DalnoMex.Utilities
Imports DalnoMex

Public Structure Date_Struct
    Dim dd, MM, yy, DayOfWeek As Byte
End Structure

Public Class TestDisplayVersion
    Inherits cRSW2Table


    Private cVersion(6) As Byte

    Public Sub New()
        Me.m_intTableCommandID = 1  'Fix number
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Table_Version is not checked, so all seven bytes are always copied in index order.
        For i As Integer = 0 To 6 'All Version
            ElementConverter(conv_buf, Me.cVersion(i), data_direction, 1, MyBase.IsBigEndian)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2   'Col 1 Version
        Me.m_intTableTotalRows = 1  'one row
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        dg_table(0, 1) = cVersion(3) & "." & Format(cVersion(4), "00") & "r" & Format(cVersion(5), "00")
    End Sub

End Class
