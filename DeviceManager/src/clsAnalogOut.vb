' Analog output device; it passes its ID to clsDevice and overrides nothing.
Imports DalnoMex

Public Class clsAnalogOut
    Inherits clsDevice


    Sub New(ByVal DeviceID As Integer)
        MyBase.New(DeviceID)
    End Sub

End Class
