''' <summary>
''' Holds a device group's key, ID, device limit and available connection numbers.
''' </summary>
Public Class GroupDataForDisplay
    Public GroupKeyName As String
    Public GroupID As Byte
    Public GroupMaxDevices As Short
    Public GroupAvialableNumbersForConnect As New List(Of Short)

End Class
