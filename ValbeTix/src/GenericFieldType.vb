''' <summary>
''' Field-kind enums: the element set adds date and alarm fields to the generic three, plus choices
''' for showing a disconnected device.
''' </summary>
Public Enum GenericFieldType
    PropertyField = 0
    DeviceField = 1
    TimeField = 2
End Enum

Public Enum ElementMDTFieldType
    PropertyField = 0
    DeviceField = 1
    TimeField = 2
    DateField = 3
    AlarmGroupField = 4
    AlarmNumberField = 5
End Enum

Public Enum HandleDisconnectedDevice
    ShowEmpty = 0
    Remove = 1
    ShowNA = 2
End Enum
