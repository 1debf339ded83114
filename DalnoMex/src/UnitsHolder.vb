''' <summary>
''' Bundles the chosen length, pressure, temperature, weight, capacity and volume units. Fields
''' declared with Dim in a structure are public, so they can be read and changed directly after
''' construction, and the parameterless form leaves every unit at its enum's zero value.
''' </summary>
Public Structure UnitsHolder
    Dim LengthUnit As LengthUnits
    Dim PressureUnit As PressureUnits
    Dim TemperatureUnit As TempUnits
    Dim WeightUnit As WeightUnits
    Dim CapacityUnit As CapcityUnits
    Dim VolumeUnit As VolumeUnits

    Public Sub New(_LengthUnit As LengthUnits, _PressureUnit As PressureUnits, _TemperatureUnit As TempUnits, _WeightUnit As WeightUnits, _CapacityUnit As CapcityUnits, _VolumeUnit As VolumeUnits)
        Me.LengthUnit = _LengthUnit
        Me.PressureUnit = _PressureUnit
        Me.TemperatureUnit = _TemperatureUnit
        Me.WeightUnit = _WeightUnit
        Me.CapacityUnit = _CapacityUnit
        Me.VolumeUnit = _VolumeUnit
    End Sub
End Structure
