Public Class LoadSettings
    Inherits cPlatinumProTable

    Public Sub New()
        ' Same command 48 as SaveSettings and RelayCurrentCalibration, without a column header.
        m_intTableCommandID = 48 '0x30 in the com side
        _ShowColumnsHeader = False
    End Sub
End Class
