''' <summary>
''' The feed cycle length (days) that ManagementTimeAndGrowthDay asks for by
''' name as the upper bound of the day of cycle; one Int16 from offset 1. The command ID is not
''' named by any file: 78 is the free number between the egg entry (77) and the egg update (79).
''' </summary>
Public Class FeedCycle
    Inherits cAC2000Table

    Private m_intCycleDay As Int16

    Public Sub New()
        m_intTableCommandID = 78
    End Sub

    Public ReadOnly Property CycleDay As Int16
        Get
            Return m_intCycleDay
        End Get
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Utilities.ElementConverter(conv_buf, m_intCycleDay, data_direction, 1, IsBigEndian)
    End Sub
End Class
