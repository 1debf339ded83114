' Keeps the controller clock for command 52 in one of two encodings, chosen by Table_Version:
' version 1 uses a Single and any other version uses an Int16. CopyData converts the chosen field
' and then rebuilds the text with FromNumToTime. FotmatedTime therefore shows the value from the
' last CopyData, not a later Time assignment.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class ACTimeTable
    Inherits cEmptyTable

    Private m_sngTimer As Single
    Private m_IntTimer As Int16
    Private m_strTime As String

    Public Sub New()
        m_intTableCommandID = 52
        enable_send_to = True
    End Sub

    Public ReadOnly Property FotmatedTime() As String
        Get
            Return m_strTime
        End Get
    End Property

    ''' <summary>
    ''' The Object value is converted implicitly to Single or Int16, so a value outside the Int16
    ''' range throws in versions other than 1.
    ''' </summary>
    Public WriteOnly Property Time() As Object
        Set(value As Object)
            If Table_Version = 1 Then
                m_sngTimer = value
            Else
                m_IntTimer = value
            End If
        End Set
    End Property

    Public Overrides Sub CopyData(data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        Else
            CopyDataVer2(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(data_direction As DataDirection)
        ElementConverter(conv_buf, m_sngTimer, data_direction, 1, IsBigEndian)
        m_strTime = FromNumToTime(m_sngTimer)
    End Sub

    Private Sub CopyDataVer2(data_direction As DataDirection)
        ElementConverter(conv_buf, m_IntTimer, data_direction, 1, IsBigEndian)
        m_strTime = FromNumToTime(m_IntTimer)
    End Sub

End Class
