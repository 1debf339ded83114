' Carries one byte setting, init_curve, between conv_buf and cell (0, 1) of a one-row, two-column
' grid. Every transfer, and the grid sizing, happens only when Table_Version is 1; other versions
' leave everything unchanged.
Imports DalnoMex

Public Class Sys_BirdCurve
    Inherits cPlatinumProTable

    Public init_curve As Byte

    Public Sub New()
        m_intTableCommandID = 118
        _ShowColumnsHeader = False
        m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim i As Integer = 1
        If (Table_Version = 1) Then
            Utilities.ElementConverterA(conv_buf, init_curve, data_direction, i)
        End If

    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        If (Table_Version = 1) Then
            m_intTableTotalColumns = 2
            m_intTableTotalRows = 1
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        If (Table_Version = 1) Then
            ' Column 0 is left as it is, and the value goes in column 1 of row 0, matching the two
            ' columns set in SetRowsAndColsNum.
            dg_table.Item(0, 1) = init_curve
        End If

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        If (Table_Version = 1) Then
            ' Reads back the cell written by ConvertDataFromStructureToDataTable.
            init_curve = dg_table.Item(0, 1)
        End If

    End Sub

End Class
