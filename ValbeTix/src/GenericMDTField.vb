' Holds one output field's descriptive settings as public fields with no logic, which callers fill
' in directly.
Imports DalnoMex
Public Class GenericMDTField
    Public OutputName As String
    Public OutputTable As String
    Public FieldType As GenericFieldType
    Public UnitOfMeasurement As String
    Public ParameterDisplayName As String
    Public ParameterCategory As String
    Public Icon As String
    Public HandleDisconnection As HandleDisconnectedDevice
    ''' <summary>
    ''' Starts as none; every other field stays Nothing until set.
    ''' </summary>
    Public UnitType As MDT_UnitTypes = MDT_UnitTypes.none
End Class
