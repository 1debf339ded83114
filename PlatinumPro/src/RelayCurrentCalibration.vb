Public Class RelayCurrentCalibration
    Inherits cPlatinumProTable

    Public Sub New()
        ' Same command 48 as Save and Load settings, but with column headers.
        m_intTableCommandID = 48 '0x30 in the com side
        _ShowColumnsHeader = True
    End Sub
End Class
