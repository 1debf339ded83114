''' <summary>
''' Analog output device that adds nothing to clsDevice and only forwards the device ID to its
''' constructor.
''' </summary>
Public Class clsAnalogOut
   Inherits clsDevice

 Public Sub New(ByVal DeviceID As Integer)

     MyBase.New(DeviceID)

 End Sub
End Class
