' Maps an IO type to a new device object for a given ID: Relay yields a clsRelay, and every other
' type returns Nothing.
Imports DalnoMex

Public Class DeviceFactory

    Private Function CreateRelay(ByVal deviceID As Integer) As IDevice
        Return New clsRelay(deviceID)
    End Function

    Friend Function CreateDevice(ByVal deviceID As Integer, ByVal IOType As enumIOType) As IDevice
        Select Case IOType
            Case enumIOType.Relay
                Return CreateRelay(deviceID)
            Case enumIOType.AnalogOutput
        End Select
        Return Nothing
    End Function

End Class
