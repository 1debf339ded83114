Imports DalnoMex

''' <summary>
''' Describes where and how one main-screen value is placed and shown.
''' </summary>
Public Class ElemetMDTField
    ''' <summary>
    ''' The value name
    ''' </summary>
    Public OutputName As String
    ''' <summary>
    ''' The table that will contain the value
    ''' </summary>
    Public OutputTable As String
    ''' <summary>
    ''' The type of field - device, alarm..
    ''' </summary>
    Public FieldType As ElementMDTFieldType
    ''' <summary>
    ''' Unit of measurement
    ''' </summary>
    Public UnitOfMeasurement As String
    ''' <summary>
    ''' DisplayName
    ''' </summary>
    Public ParameterDisplayName As String
    ''' <summary>
    ''' category that the field belongs to
    ''' </summary>
    Public ParameterCategory As String
    ''' <summary>
    ''' The icon for the element
    ''' </summary>
    Public Icon As String
    ''' <summary>
    ''' Handling of dead controller issue
    ''' </summary>
    Public HandleDisconnection As HandleDisconnectedDevice
    ''' <summary>
    ''' type of unit that should be added to the parameter unit type
    ''' </summary>
    Public UnitType As MDT_UnitTypes = MDT_UnitTypes.NOT_DEFINED
End Class
