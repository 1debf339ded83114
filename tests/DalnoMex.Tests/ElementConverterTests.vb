Public Class ElementConverterTests

    <Fact>
    Public Sub BufferToValuesAndBack_AdvancesIndexByEachWidth()
        Dim buf() As Byte = {&H34, &H12, &H78, &H56, &H34, &H12, 0, 0, &HC0, &H3F, 9}
        Dim s As Object = CShort(0), i As Object = 0, f As Object = CSng(0), b As Object = CByte(0)
        Dim index As Integer = 0
        Utilities.ElementConverterA(buf, s, DataDirection.ControllerToCAB, index)
        Utilities.ElementConverterA(buf, i, DataDirection.DATA_TO_PC, index)
        Utilities.ElementConverterA(buf, f, DataDirection.FromByteArrayToStructure, index)
        Utilities.ElementConverterA(buf, b, DataDirection.ReadFromDevice, index)
        Assert.Equal(New Object() {CShort(&H1234), &H12345678, 1.5F, CByte(9), 11}, New Object() {s, i, f, b, index})

        Dim outBuf(10) As Byte
        index = 0
        For Each v In New Object() {s, i, f, b}
            Utilities.ElementConverterA(outBuf, v, DataDirection.ConvertForTransmit, index)
        Next
        Assert.Equal(buf, outBuf)
    End Sub

    <Fact>
    Public Sub BigEndianRead_ReversesBytes_AndPastTheEndGivesZero()
        Dim buf() As Byte = {1, 2}
        Dim v As Object = CShort(0)
        Dim index As Integer = 0
        Utilities.ElementConverter(buf, v, DataDirection.DATA_TO_PC, index, True)
        Assert.Equal(CShort(258), v)
        Assert.Equal(2, index)
        Utilities.ElementConverter(buf, v, DataDirection.DATA_TO_PC, index, True)
        Assert.Equal(0, v)
        Assert.Equal(2, index)
    End Sub

    <Fact>
    Public Sub EnumFieldsUseTheirUnderlyingWidth()
        Dim buf() As Byte = {CByte(TempUnits.F), 4, 0, 0, 0}
        Dim unit As Object = TempUnits.C
        Dim card As Object = ControllerType.NONE
        Dim index As Integer = 0
        Utilities.ElementConverterA(buf, unit, DataDirection.DATA_TO_PC, index)
        Utilities.ElementConverterA(buf, card, DataDirection.DATA_TO_PC, index)
        Assert.Equal(TempUnits.F, unit)
        Assert.Equal(ControllerType.RSW2, card)
        Assert.Equal(5, index)
    End Sub

    Private Class WeighingRecord
        Public GrowthDay As Short = 7
        Public MaxTemp As Short = 30
        Public Temp As Short = 20
        Public Weights() As Integer = {500, 510}
    End Class

    <Fact>
    Public Sub RecordFields_GiveOneColumnAndOneValueEach()
        Dim rec As New WeighingRecord
        Dim dt As New DataTable
        Utilities.AddColumnsFromRecordMembersToDataTable(rec, dt)
        Assert.Equal({"GrowthDay", "MaxTemp", "Temp", "Weights_1", "Weights_2"}, dt.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray)

        Dim returned As String = "", index As Integer = -1, name As String = ""
        Dim values As New List(Of Object)
        Dim v As Object = Utilities.GetNextValueFromRecord(rec, returned, index, name)
        While v IsNot Nothing
            values.Add(v)
            v = Utilities.GetNextValueFromRecord(rec, returned, index, name)
        End While
        ' Temp is returned although MaxTemp ends with its name.
        Assert.Equal(New Object() {7S, 30S, 20S, 500, 510}, values.ToArray)
    End Sub
End Class
