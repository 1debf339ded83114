''' <summary>
''' Integer-coded enums for a connect status, the parts of a device ID and the group types.
''' </summary>
Public Enum ConnectStatus As Integer
	NotConnect = 0
	Connect = 1
End Enum

Public Enum DeviceIDParts As Integer
	GroupID = 0
	GroupIOType = 1
	GroupTypeOfIO = 2
	DeviceNumber = 3
End Enum

Public Enum GroupsTypes As Integer
	FANS = 0
	HEATERS = 1
	WATER = 2
	FANS_AND_VAR_FANS = 3
	HEATERS_AND_VAR_HEATERS = 4
End Enum
