''' <summary>
''' The male mortality history that NewHistoryMortality and
''' MortalityManagement ask for by name; it fills the male columns beside the female history.
''' Command 67, the one MaleMortalityUpdate writes.
''' </summary>
Public Class MaleMortalityHistory
    Inherits DailyDataHistoryRelaytedClass

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 67
    End Sub
End Class
