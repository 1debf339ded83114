' Supplies the My.Computer device objects and a single shared My.MyApplication instance. The
' logger reads the OS name and physical memory figures from Computer.Info, and the product name
' for archive file names from the application's Info. Each Computer field is built once, when the
' module is first used.
Namespace My

    ''' <summary>
    ''' Provides the computer information objects used by the logger.
    ''' </summary>
    Public Module Computer
        Public ReadOnly Audio As New Devices.Audio()
        Public ReadOnly Clock As New Devices.Clock()
        Public ReadOnly Info As New Devices.ComputerInfo()
        Public ReadOnly Keyboard As New Devices.Keyboard()
        Public ReadOnly Mouse As New Devices.Mouse()
        Public ReadOnly Network As New Devices.Network()
        Public ReadOnly Ports As New Devices.Ports()
    End Module

    ''' <summary>
    ''' Returns the application object.
    ''' </summary>
    Partial Friend Class MyApplication
        Inherits Global.Microsoft.VisualBasic.ApplicationServices.ApplicationBase

        Private Shared MyApp As MyApplication

        Public Sub New()
        End Sub

        Friend Shared ReadOnly Property Application() As MyApplication
            Get
                ' Built on first read and then reused, so every caller sees the same Info data.
                If MyApp Is Nothing Then MyApp = New MyApplication()
                Return MyApp
            End Get
        End Property
    End Class

End Namespace
