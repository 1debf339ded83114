''' <summary>
''' Holds a controller date as day, month and a year stored minus 2000. IsEmpty is true unless all
''' three are above zero; Init fills them from the local clock, while Day_Of_Week is set by neither
''' Init nor the constructor.
''' </summary>
Public Structure structControllerDate
    Public Day As Byte 'day within month
    Public Month As Byte
    Public Year As Byte
    Public Day_Of_Week As Byte
    Public Sub New(ByVal day As Byte, ByVal month As Byte, ByVal year As Byte)
        Me.Day = day
        Me.Month = month
        Me.Year = year
    End Sub

    Public Function IsEmpty() As Boolean
        If Me.Day > 0 And Me.Month > 0 And Me.Year > 0 Then Return False
        Return True
    End Function

    Public Sub Init()
        Dim current As DateTime = Now
        Me.Day = current.Day
        Me.Month = current.Month
        Me.Year = current.Year - 2000
    End Sub
End Structure
