''' <summary>
''' Reads six-byte input device records (ID and channel) under command 27.
''' </summary>
Public Class ControllerInputDevicesMap
    Inherits ControllerOutputDeviceMap

    Public Sub New()
        MyBase.New()
        m_intRecordSize = 6
        m_intTableCommandID = 27
        m_boolForOutput = False
    End Sub

End Class
