''' <summary>
''' Specializes HK_Curve only by setting the inherited table command ID to 301 at construction.
''' </summary>
Public Class HK_CurveNew
    Inherits HK_Curve

    Public Sub New()
        MyBase.m_intTableCommandID = 301
    End Sub
End Class
