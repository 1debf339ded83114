''' <summary>
''' Same emergency-setting table, sent under table command ID 291 instead of 60.
''' </summary>
Public Class EmergencySetting19
    Inherits EmergencySetting
    Sub New()
        m_intTableCommandID = 291
    End Sub
End Class
