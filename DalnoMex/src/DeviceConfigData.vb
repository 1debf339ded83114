''' <summary>
''' Describes one configured device by its card, box, slot and absolute channel. InputOrOutput
''' treats analog output, relay and virtual cards as outputs and all other kinds as inputs, and
''' Number is the zero-based device number plus one, so device 0 shows as 1.
''' </summary>
Public Structure DeviceConfigData
    Public ReadOnly Property InputOrOutput As TypeOfIO
        Get
            Return If(CardKind = CARD_KIND.ANALOG_OUT_CARD Or CardKind = CARD_KIND.RELAY_CARD Or CardKind = CARD_KIND.VIRTUAL_CARD, TypeOfIO.Output, TypeOfIO.Input)
        End Get
    End Property

    Public ReadOnly Property Number As Short
        Get
            Return DeviceID.DeviceNumber + 1
        End Get
    End Property

    Public DeviceID As DeviceID
    Public AbsChannel As Short
    Public CardSlotNumber As Short
    Public CardNumber As Short
    Public BoxNumber As Short
    Public CardType As RelayCardType
    Public NormalyClose As Byte
    Public CardKind As CARD_KIND
    Public MinimumVolt_Out As Single
    Public MaximumVolt_Out As Single


End Structure
