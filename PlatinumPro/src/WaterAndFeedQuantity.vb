''' <summary>
''' Uses the water and feed table layout under command ID 217.
''' </summary>
Public Class WaterAndFeedQuantity
    Inherits WaterAndFeedBaseClass

    Public Sub New()
        m_intTableCommandID = 217
    End Sub

End Class 'WaterAndFeedQuantity
