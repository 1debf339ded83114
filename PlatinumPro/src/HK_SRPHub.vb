' Reads SRP hub data for 8 hubs from the conversion buffer and adds it to a grid. Each hub has
' three group average temperatures, eight heater duration times and one trailing word. CopyData
' builds one HK_SRPHub_Struct per hub in m_listStructHK. ConvertDataFromStructureToDataTable then
' adds each hub's 3 temperatures and 8 durations to column 1, so it needs CopyData to have run
' first.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HK_SRPHub
    Inherits cPlatinumProTable

    Const MAX_SRP_HEATERS As Integer = 8 'per group
    Const HUB_TOTAL_CARDS As Integer = 8
    ''' <summary>
    ''' Built with HUB_TOTAL_CARDS, so its duration array has 8 elements. InitializeTable sizes the
    ''' table from this instance.
    ''' </summary>
    Private m_structHK = New HK_SRPHub_Struct(HUB_TOTAL_CARDS)

    Private m_listStructHK As New List(Of HK_SRPHub_Struct)

    Public Sub New()
        m_intTableCommandID = 338
    End Sub
    Private Structure SRP_HUB_GROUP_AVERAGE_TEMPERATURES
        Public AvgTempGroupA As Short
        Public AvgTempGroupB As Short
        Public AvgTempGroupC As Short
    End Structure
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Total data size is 8 hubs times the per-hub struct size.
        m_intTotalTableDataSize = HUB_TOTAL_CARDS * sizeof(m_structHK)
        ' This table sets the base struct_size from its own struct, and the record size then
        ' follows from it.
        MyBase.struct_size = sizeof(m_structHK)
        m_intRecordSize = MyBase.struct_size
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 140

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Integer
        Dim intIndex As Integer = 1
        m_listStructHK.Clear()
        For HUB_ID As Integer = 0 To (HUB_TOTAL_CARDS - 1)
            Dim arrHeaterDurationTime(MAX_SRP_HEATERS) As Short
            Dim Group As SRP_HUB_GROUP_AVERAGE_TEMPERATURES
            Dim iDummy As Short
            m_structHK = New HK_SRPHub_Struct

            ElementConverterA(conv_buf, Group.AvgTempGroupA, data_direction, intIndex)
            ElementConverterA(conv_buf, Group.AvgTempGroupB, data_direction, intIndex)
            ElementConverterA(conv_buf, Group.AvgTempGroupC, data_direction, intIndex)

            For i = 0 To MAX_SRP_HEATERS - 1
                ElementConverterA(conv_buf, arrHeaterDurationTime(i), data_direction, intIndex)
            Next
            ' Reads one extra word after the durations so that the next hub starts at the right
            ' buffer position. It is kept in Dummy but never shown.
            ElementConverterA(conv_buf, iDummy, data_direction, intIndex)
            m_structHK.SRP_Hub_Temp = Group
            m_structHK.SRPHeaterDurationTime = arrHeaterDurationTime
            m_structHK.Dummy = iDummy
            m_listStructHK.Add(m_structHK)
        Next

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As Lang)
        Dim j As Integer = 0
        Dim i As Integer = 0

        For HUB_ID As Integer = 0 To (HUB_TOTAL_CARDS - 1)
            ' Averages are multiplied by 10 before TempToView_Int_N1. For example, 25 becomes 250.
            ' Each hub adds 11 values to column 1, all with GetIncrementValue(i).
            dg_table.AddData(TempToView_Int_N1(m_listStructHK(HUB_ID).SRP_Hub_Temp.AvgTempGroupA * 10, False), GetIncrementValue(i), 1)
            dg_table.AddData(TempToView_Int_N1(m_listStructHK(HUB_ID).SRP_Hub_Temp.AvgTempGroupB * 10, False), GetIncrementValue(i), 1)
            dg_table.AddData(TempToView_Int_N1(m_listStructHK(HUB_ID).SRP_Hub_Temp.AvgTempGroupC * 10, False), GetIncrementValue(i), 1)
            For j = 0 To MAX_SRP_HEATERS - 1
                dg_table.AddData(m_listStructHK(HUB_ID).SRPHeaterDurationTime(j), GetIncrementValue(i), 1)
            Next
            ' i counts hubs, so all values of one hub share the same increment argument.
            i += 1 'Group Increment
        Next

    End Sub

    Private Structure HK_SRPHub_Struct
        Public SRP_Hub_Temp As SRP_HUB_GROUP_AVERAGE_TEMPERATURES
        Public SRPHeaterDurationTime() As Short
        Public Dummy As Short
        ''' <summary>
        ''' The upper bound Qty - 1 gives Qty elements. For example, Qty = 8 gives indices 0 to 7,
        ''' and Qty = 0 gives an empty array.
        ''' </summary>
        Public Sub New(ByVal Qty As Byte)
            ReDim SRPHeaterDurationTime(Qty - 1)
        End Sub

    End Structure

End Class 'HK_SRPHub
