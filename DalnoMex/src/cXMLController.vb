' Property bag for one device: model type, sub-type version, address, connection status, serial
' number and room count.
Imports DalnoMex.ControllerType
Public Class cXMLController
    Public Property DeviceModelType As Integer
    Public Property DeviceModelSubTypeVersion As Integer
    Public Property DeviceAddress As Integer
    Public Property DeviceStatus As ControllerConnectionStatus
    Public Property DeviceSerialNumber As Integer
    Public Property NumberOfRooms As Integer
End Class
