' Adds controller type and version numbers, a sensor temperature limit, ventilation and tunnel
' levels and a relay count to the base settings object. The constructor only passes the
' communication assembly object to the base.
Imports DalnoMex
Public Class AC2000TablesPreferencesInitiatorObj
  Inherits TablesPreferencesInitiator

  Public ControllerType As Short
  Public ControllerVersionMajor As Integer
  Public ControllerVersionMinor As Integer
  Public ControllerVersionRevision As Integer

  Public SensorTemperatureLimit As Integer
  Public MinMaxMode As Integer
  Public ACType As AC2000Type

  Public VentLevel As Integer
  Public TunnelLevel As Integer
  Public EmptyHouse As Byte
  Public TotalRelaysSupported As Integer

  Public Sub New(_objCommincationMessageAssembly As Object)
    MyBase.New(_objCommincationMessageAssembly)
  End Sub
End Class
