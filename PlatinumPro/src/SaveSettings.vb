Public Class SaveSettings
    Inherits cPlatinumProTable

    Public Sub New()
        ' SaveSettings, LoadSettings and RelayCurrentCalibration all use command 48.
        m_intTableCommandID = 48 '0x30 in the com side
        _ShowColumnsHeader = False
    End Sub

End Class
