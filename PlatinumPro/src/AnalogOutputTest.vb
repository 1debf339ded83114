' Table that requests controller command 122 and hides its column header.
Imports SolnoLio

Public Class AnalogOutPutTest
    Inherits cPlatinumProTable

    Sub New()
        m_intTableCommandID = 122
        _ShowColumnsHeader = False
    End Sub

End Class
