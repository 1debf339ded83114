''' <summary>
''' Holds a minimum and maximum as strings plus a message; unit conversion stays allowed by default.
''' </summary>
Public Class NumricMinMaxValueObject
    Public MinValue As String
    Public MaxValue As String
    Public Message As String
    Public IsPreventUnitConversion As Boolean

    Public Sub New()
        Me.IsPreventUnitConversion = False
    End Sub
End Class
