''' <summary>
''' Hands a received buffer to the group-definition tables as ReadData leaves it (from index 1 on):
''' the read itself waits for DalnoMex's TableVersion.Version_1/Version_2 to carry the numbers 1 and 2.
''' </summary>
Public Class ReceivedGroups(Of T As {ControllerOutputDevicesGroupsDefinition, New})
    Public Shared Function Read(data As Byte()) As List(Of DeviceGroupDefinition)
        Dim objTable As New T
        objTable.TableSize = data.Length
        Dim objField = GetType(cTable).GetField("conv_buf", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
        objField.SetValue(objTable, New Byte() {0}.Concat(data).ToArray())
        objTable.CopyData(DataDirection.DATA_TO_PC)
        Return CType(objTable.GetConfiguration(ConfigurationData.ConfigurationType.DevicesGroup), List(Of DeviceGroupDefinition))
    End Function
End Class

Public Class ConfigurationTests

    ''' <summary>
    ''' Two records: group 3 with 8 devices, group 12 with 2 devices; the last byte of each is the
    ''' device type of the side the table reads.
    ''' </summary>
    Private Shared ReadOnly Records As Byte() = {3, 0, 8, 0, 2, 12, 0, 2, 0, 3}

    <Fact>
    Public Sub TheDeviceGroupsAreReadWithTheTypeOfTheirSide()
        Dim lstOutput = ReceivedGroups(Of ControllerOutputDevicesGroupsDefinition).Read(Records)
        Assert.Equal(New Short() {3, 12}, lstOutput.Select(Function(g) g.GroupID).ToArray())
        Assert.Equal(New Short() {8, 2}, lstOutput.Select(Function(g) g.MaxDevicesForGroup).ToArray())
        Assert.Equal({OutputDeviceTypeIs.IS_RELAY, OutputDeviceTypeIs.IS_ANALOG_OUT}, lstOutput.Select(Function(g) g.DeviceTypeForOutputIs).ToArray())

        Dim lstInput = ReceivedGroups(Of ControllerInputDevicesGroupsDefinition).Read(Records)
        Assert.Equal({InputDeviceTypeIs.IS_ANALOG_IN, InputDeviceTypeIs.IS_SCALE}, lstInput.Select(Function(g) g.DeviceTypeForInputIs).ToArray())
        Assert.All(lstInput, Sub(g) Assert.Equal(OutputDeviceTypeIs.NONE, g.DeviceTypeForOutputIs))
    End Sub
End Class

Public Class SystemConfigurationTests

    ''' <summary>
    ''' A memory version after 7 reads CardAttribute records: a relay card of 32 channels from
    ''' channel 0 in slot 2, then an analog input card of 16 channels from channel 32 in slot 3.
    ''' </summary>
    <Fact>
    Public Sub TheCardsAreReadInTheirDeclaredOrder()
        Dim objTable As New ControllerSystemConfigurationCommand
        objTable.MemoryVersion = 14
        objTable.InitializeTable(Preferences(New ControllerMemory, "SystemConfiguration", 14, 22))
        Assert.Equal(2, objTable.Table_Version)
        Dim data As Byte() = {0, 0, 0, 0, CARD_KIND.RELAY_CARD, 1, 0, 2, 32, 0, 0,
                              32, 0, 0, 0, CARD_KIND.ANALOG_IN_CARD, 1, 0, 3, 16, 0, 1}
        objTable.TableSize = data.Length
        GetType(cTable).GetField("conv_buf", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(objTable, New Byte() {0}.Concat(data).ToArray())
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim objCards = CType(objTable.GetConfiguration(ConfigurationData.ConfigurationType.SystemConfig), CardsConfigData)
        Assert.Equal(1, objCards.TotalCards)
        Assert.Equal(32, objCards.GetCardAttribute(CARD_KIND.RELAY_CARD).CardTotalChannels)
        Dim objInputs = objCards.GetCardAttribute(CARD_KIND.ANALOG_IN_CARD)
        Assert.Equal(32, objInputs.CardFirstAbsChannel)
        Assert.Equal(CByte(3), objInputs.CardSlotNumber)
        Assert.Equal(CByte(1), objInputs.CardError)
    End Sub
End Class

Public Class DeviceMapTests

    ''' <summary>
    ''' Memory version 14 reads version 2 output records of 23 bytes: device ID, channel, card slot,
    ''' card and box, relay card type, normally-closed flag, card kind, then the analog volts.
    ''' </summary>
    <Fact>
    Public Sub TheOutputMapIsReadRecordByRecord()
        Dim objTable As New ControllerOutputDeviceMap
        objTable.MemoryVersion = 14
        objTable.InitializeTable(Preferences(New ControllerMemory, "OutputDeviceMap", 28, 46))
        Dim lstBytes As New List(Of Byte)
        For Each rec In {New Object() {&H1020304, 5S, 2S, 1S, 0S, CByte(1), CByte(0), CByte(CARD_KIND.RELAY_CARD), 0.0F, 0.0F},
                         New Object() {&H2000001, 3S, 4S, 2S, 1S, CByte(0), CByte(1), CByte(CARD_KIND.ANALOG_OUT_CARD), 1.5F, 9.0F}}
            lstBytes.AddRange(BitConverter.GetBytes(CInt(rec(0))))
            For i As Integer = 1 To 4 : lstBytes.AddRange(BitConverter.GetBytes(CShort(rec(i)))) : Next
            lstBytes.AddRange({CByte(rec(5)), CByte(rec(6)), CByte(rec(7))})
            lstBytes.AddRange(BitConverter.GetBytes(CSng(rec(8))).Concat(BitConverter.GetBytes(CSng(rec(9)))))
        Next
        objTable.TableSize = lstBytes.Count
        GetType(cTable).GetField("conv_buf", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(objTable, New Byte() {0}.Concat(lstBytes).ToArray())
        objTable.CopyData(DataDirection.DATA_TO_PC)

        Dim lstMap = CType(objTable.GetConfiguration(ConfigurationData.ConfigurationType.OutputDeviceMap), List(Of DeviceConfigData))
        Assert.Equal(New Short() {5, 3}, lstMap.Select(Function(d) d.AbsChannel).ToArray())
        Assert.Equal(&H2000001, lstMap(1).DeviceID.v)
        Assert.Equal(CByte(1), lstMap(1).NormalyClose)
        Assert.Equal(TypeOfIO.Output, lstMap(1).InputOrOutput)
        Assert.Equal(9.0F, lstMap(1).MaximumVolt_Out)
    End Sub
End Class
