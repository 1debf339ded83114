''' <summary>
''' Added for issue 6: the breeder's main status screen that the engine (029) creates as
''' AC2000_Breeder.MainScreen; the breeder controller sends the broiler's main screen table.
''' </summary>
Public Class MainScreen
    Inherits AC2000_Broiler.MainScreen
End Class
