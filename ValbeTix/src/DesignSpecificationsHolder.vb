' Bundles a controller type family and a ventilation type into one object, both set once by its
' constructor.
Imports DalnoMex

Public Class DesignSpecificationsHolder
    Friend ControllerTypeFamily As ControllerTypeFamily
    Friend VentilationType As eVentType

    Friend Sub New(ByVal typeFamily As ControllerTypeFamily, ByVal ventType As eVentType)
        Me.ControllerTypeFamily = typeFamily
        Me.VentilationType = ventType
    End Sub

End Class
