' Moves a fixed array of level entries (each with a min, a max and a start time) between the raw
' buffer and a three-column grid, and limits what can be typed into the grid. CopyData reads or
' writes conv_buf, depending on the direction. ConvertDataFromStructureToDataTable and
' UpdateStruct move rows between the array and the grid. InitializeTable must run before the other
' methods, because it can grow the array from 11 to 31 entries.
Imports DalnoMex

Public Class MinMaxLevelByTime
    Inherits cPlatinumProTable


    Dim ARRAY_SIZE As Short = 11
    Dim Min_Max_Level(ARRAY_SIZE - 1) As MinMaxLevelByTime_Struct
    Dim set_button As Object

    Public Sub New()

        m_intTableCommandID = 32

        '' This is a scalar variable, this way it is set as read/write
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' ReDim without Preserve clears any existing entries. SetRowsAndColsNum reads ARRAY_SIZE,
        ' so it gives the larger row count only after this has run.
        If m_intMemoryVersion >= 16 Then
            ARRAY_SIZE = 31
            ReDim Min_Max_Level(ARRAY_SIZE - 1)
        End If
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim i, index As Integer

        index = 0

        ' Each record takes up the step's worth of buffer positions: offsets i, i+1 and i+2 hold
        ' min, max and From, and index counts the records.
        For i = 1 To TableSize Step Len(Min_Max_Level(1))

            ElementConverter(conv_buf, Min_Max_Level(index).min, data_direction, i)
            ElementConverter(conv_buf, Min_Max_Level(index).max, data_direction, (i + 1))
            ElementConverter(conv_buf, Min_Max_Level(index).From, data_direction, (i + 2))

            index = index + 1

        Next i
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Element 0 gets no grid row. With 11 entries there are 10 rows, and grid row r maps to
        ' element r+1.
        m_intTableTotalRows = ARRAY_SIZE - 1
        m_intTableTotalColumns = 3
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)

        For i As Integer = 1 To m_intTableTotalRows
            dg_table.AddData(FromNumToTime(Min_Max_Level(i).From), (i - 1), 0)
            dg_table.AddData(Min_Max_Level(i).min, (i - 1), 1)
            dg_table.AddData(Min_Max_Level(i).max, (i - 1), 2)

        Next i

        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        For i As Integer = 1 To m_intTableTotalRows
            Min_Max_Level(i).From = FromTimeToNum(dg_table.Item(i - 1, 0))
            Min_Max_Level(i).min = dg_table.Item(i - 1, 1)
            ' Stores the larger of the two as max; for example, min 12 and max 5 saves max as 12.
            If CByte(dg_table.Item(i - 1, 1)) > CByte(dg_table.Item(i - 1, 2)) Then
                Min_Max_Level(i).max = dg_table.Item(i - 1, 1)
            Else
                Min_Max_Level(i).max = dg_table.Item(i - 1, 2)
            End If
        Next i

    End Sub


    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' Any other column, such as the time column, keeps the zero bounds set above.
        Select Case col_num
            Case 1
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 30
            Case 2
                ' The lower bound of a max cell is the min in the same row, so max cannot go below
                ' min; both are capped at 30.
                m_objNumricMinMaxValue.MinValue = dt_table.Rows(row_num)(col_num - 1)
                m_objNumricMinMaxValue.MaxValue = 30
        End Select

        Return m_objNumricMinMaxValue
    End Function


End Class
