''' <summary>
''' Reuses the light-table layout under table command ID 206.
''' </summary>
Public Class LightForNoFeedDays
    Inherits LightForFeedDays

    Sub New()
        MyBase.New()
        m_intTableCommandID = 206


    End Sub

End Class
