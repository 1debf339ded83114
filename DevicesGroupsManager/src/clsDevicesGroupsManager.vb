''' <summary>
''' The names that AnalogOutput imports from the device groups manager's namespace, which no
''' file defines: the card kind of the generic analog outputs and their table's command id.
''' </summary>
Public NotInheritable Class clsDevicesGroupsManager
    Public Const GenericsCardKind As DalnoMex.CARD_KIND = DalnoMex.CARD_KIND.ANALOG_OUT_CARD
    Public Enum CENTERAL_TABLE_CMD As Short
        ' No source gives the id: 42 is free among the installation tables (AnalogSensors has 51).
        ANALOG_OUT_DEVICES_TABLE = 42
    End Enum
End Class
