Option Explicit On
Imports system.io.ports
Imports galnenix

Partial Public Class CommunicationManager
End Class
