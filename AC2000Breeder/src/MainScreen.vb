''' <summary>
''' The breeder's main status screen that the engine (ValbeTix) creates as
''' AC2000_Breeder.MainScreen; the breeder controller sends the broiler's main screen table.
''' </summary>
Public Class MainScreen
    Inherits AC2000_Broiler.MainScreen
End Class
