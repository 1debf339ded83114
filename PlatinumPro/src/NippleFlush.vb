''' <summary>
''' Edits twenty nipple-flush entries, each made of a start time, an on time and a status, and moves
''' them between the controller buffer, the nipple_flush structure and a three-column grid. CopyData
''' fills or drains the structure, ConvertDataFromStructureToDataTable shows it, and UpdateStruct
''' writes grid edits back. Start times pass through FromNumToTime and FromTimeToNum so that the
''' grid shows a time while the structure keeps a number.
''' </summary>
Public Class NippleFlush
    Inherits SolnoLio.cTable

    Private nipple_flush As NippleFlush_Struct


    Public Sub New()
        m_intTableCommandID = 139
        _ShowColumnsHeader = True
        ' Initialize runs before any copy, because CopyDataVer and the grid methods index into the
        ' structure's arrays.
        nipple_flush.Initialize()
        _ShowColumnsHeader = True
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Call CopyDataVer(data_direction)
    End Sub

    Private Sub CopyDataVer(ByVal data_direction As DalnoMex.DataDirection)
        Dim i, ver As Integer

        ver = 1
        ' The buffer holds all 20 start times, then all 20 on times, then all 20 statuses, one
        ' field after another rather than one row after another. The loop bound 19 matches the 20
        ' rows set in SetRowsAndColsNum.
        For i = 0 To 19
            DalnoMex.Utilities.ElementConverterA(conv_buf, nipple_flush.From_T(i), data_direction, ver)
        Next

        For i = 0 To 19
            DalnoMex.Utilities.ElementConverterA(conv_buf, nipple_flush.On_T(i), data_direction, ver)
        Next

        For i = 0 To 19
            DalnoMex.Utilities.ElementConverterA(conv_buf, nipple_flush.Status(i), data_direction, ver)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 20
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Call UpdateDataGridVer(dg_table)
    End Sub

    ''' <summary>
    ''' Column 0 is the start time converted to text, column 1 is the on time, and column 2 is the
    ''' status.
    ''' </summary>
    Private Sub UpdateDataGridVer(ByRef dg_table As DalnoMex.datagridTable)
        Dim prg_index As Integer

        For prg_index = 0 To m_intTableTotalRows - 1

            ' An exception in one row is swallowed, so that row's remaining cells are left unset
            ' and the loop moves on to the next row.
            Try
                dg_table(prg_index, 0, DalnoMex.datagridTable.enDataTableType.dtDetails) = DalnoMex.Utilities.FromNumToTime(nipple_flush.From_T(prg_index))
                dg_table(prg_index, 1, DalnoMex.datagridTable.enDataTableType.dtDetails) = nipple_flush.On_T(prg_index)
                dg_table(prg_index, 2, DalnoMex.datagridTable.enDataTableType.dtDetails) = nipple_flush.Status(prg_index)

            Catch ex As Exception
            End Try
        Next

        Call UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Call UpdateStructVer(dg_table)
    End Sub

    ''' <summary>
    ''' Reverses UpdateDataGridVer for every row. CByte throws for values above 255 or below 0, and
    ''' nothing catches that here.
    ''' </summary>
    Private Sub UpdateStructVer(ByVal dg_table As DalnoMex.datagridTable)
        Dim prg_index As Integer
        For prg_index = 0 To m_intTableTotalRows - 1
            nipple_flush.From_T(prg_index) = DalnoMex.Utilities.FromTimeToNum(dg_table(prg_index, 0, DalnoMex.datagridTable.enDataTableType.dtDetails))
            nipple_flush.On_T(prg_index) = CByte(dg_table(prg_index, 1, DalnoMex.datagridTable.enDataTableType.dtDetails))
            nipple_flush.Status(prg_index) = CByte(dg_table(prg_index, 2, DalnoMex.datagridTable.enDataTableType.dtDetails))
        Next
    End Sub

    ''' <summary>
    ''' Only the on time column (1) gets a range, 0 to 250. The other columns return the 0/0
    ''' defaults.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0 'Default
        m_objNumricMinMaxValue.MinValue = 0 'Default
        m_objNumricMinMaxValue.Message = "" 'Default


        If col_num = 1 Then
            m_objNumricMinMaxValue.MaxValue = 250
            m_objNumricMinMaxValue.MinValue = 0
        End If

        Return m_objNumricMinMaxValue
    End Function

End Class
