' Adds zone inlet settings to the vent and curtain levels grid and reads them back. When the grid
' is built, the curtain rows come first, then a blank separator row and six zone inlet rows. Each
' inlet row holds its value in column 1, its field key in column 2 and the result of advancing the
' shared row counter in column 3. On read-back, the base tunnel curtain update runs first, then
' each inlet field is found by its key.
Imports DalnoMex
Imports SolnoLio
Public Class Sys_VentAndCurtainLevelsLayer
    Inherits Sys_VentAndCurtainLevels
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Set after the base initialization, so this layer's tunnel curtain step key is the one in
        ' place once it returns.
        m_strCurtainsTunnelStepDisplayString = "Sys_CurtainsSetup_Struct.TunnelCurtain_Step"
    End Sub
    Protected Overrides Sub ConvertDataPrecision(ByRef dg_table As datagridTable)
        Dim intRowNum As Integer = 0
        Dim intComboRowIndex As Integer = 0
        Dim intHeaderRowIndex As Integer = 0
        Dim IntDecimalRowIndex As Integer = 0
        ' The counters are passed ByRef, so the inlet rows continue where the curtain rows end,
        ' and row_num then holds the table's total row count.
        UpdateCurtainSetInGrid(dg_table, intRowNum, intComboRowIndex, intHeaderRowIndex, IntDecimalRowIndex)
        UpdateZoneInletSetInGrid(dg_table, intRowNum, intComboRowIndex, intHeaderRowIndex, IntDecimalRowIndex)
        m_intTableTotalRows = intRowNum
        ' Runs only after every row has been added, so the help data covers the inlet rows as
        ' well.
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Private Sub UpdateZoneInletSetInGrid(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer)
        Dim PositionByte As ZoneInletOperationMode = m_structZoneInletSet.IsByPosition
        With dg_table
            dg_table.AddRow()
            .item(increase(row_num), 1) = ""

            dg_table.AddRow()
            .item(row_num, 1) = PositionByte
            ' These column 2 keys are the names the read-back looks values up by, so a key changed
            ' here must also be changed there.
            .item(row_num, 2) = "m_structZoneInletSet.IsByPosition"
            .item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .item(row_num, 1) = m_structZoneInletSet.Compensation
            .item(row_num, 2) = "m_structZoneInletSet.Compensation"
            .item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .item(row_num, 1) = m_structZoneInletSet.CompensationDelay
            .item(row_num, 2) = "m_structZoneInletSet.CompensationDelay"
            .item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .item(row_num, 1) = m_structZoneInletSet.MaxCompnsationOpening
            .item(row_num, 2) = "m_structZoneInletSet.maxCompnsationOpening"
            .item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            ' Shown through DiffToView; the read-back applies DiffToTransmit to convert the edited
            ' value again.
            .item(row_num, 1) = DiffToView(m_structZoneInletSet.Hysteresis)
            .item(row_num, 2) = "m_structZoneInletSet.Hysteresis"
            .item(row_num, 3) = increase(row_num)

            dg_table.AddRow()
            .item(row_num, 1) = m_structZoneInletSet.NumStepsToCalib
            .item(row_num, 2) = "m_structZoneInletSet.numStepsToCalib"
            .item(row_num, 3) = increase(row_num)
        End With
    End Sub
    Protected Overrides Sub UpdateTunnelCurtainsStruct(ByVal dg_table As datagridTable)
        MyBase.UpdateTunnelCurtainsStruct(dg_table)
        ' The base update runs first, then the inlet fields are refreshed from the same grid.
        UpdateZoneInletStruct(dg_table)
    End Sub
    Private Sub UpdateZoneInletStruct(ByVal dg_table As datagridTable)
        With dg_table
            m_structZoneInletSet.Compensation = GetValueFromGridByName(dg_table, "m_structZoneInletSet.Compensation")
            m_structZoneInletSet.CompensationDelay = GetValueFromGridByName(dg_table, "m_structZoneInletSet.CompensationDelay")
            m_structZoneInletSet.Hysteresis = DiffToTransmit(GetValueFromGridByName(dg_table, "m_structZoneInletSet.Hysteresis"))
            m_structZoneInletSet.MaxCompnsationOpening = GetValueFromGridByName(dg_table, "m_structZoneInletSet.maxCompnsationOpening")
            m_structZoneInletSet.IsByPosition = dg_table.item(GetRowNumFromGridByName(dg_table, "m_structZoneInletSet.IsByPosition"), 1)
            m_structZoneInletSet.NumStepsToCalib = GetValueFromGridByName(dg_table, "m_structZoneInletSet.NumStepsToCalib")

        End With
    End Sub

End Class
