' Holds three configuration bytes read from the controller under command 49, the same command ID
' Setup uses, and exposes them as a min/max definition, a sensor temperature limit and a
' controller subtype. CopyData fills the private structure only for table version 3; for any other
' version the fields keep their zero defaults, so each property returns its enum's zero value.
Imports DalnoMex
Imports SolnoLio

Public Class CommSetting
    Inherits cEmptyTable
    Private CommSetting_Struct As b
    Public ReadOnly Property DefMinMax As MinMaxDefinition
        Get
            Return CommSetting_Struct.def_min_max
        End Get
    End Property
    Public ReadOnly Property DefSensorTemperatureLimit As SensorsTemperatureLimits
        Get
            Return CommSetting_Struct.def_sensor_limit
        End Get
    End Property
    Public ReadOnly Property AC_ControllerType As ACControllerSubType
        Get
            Return CommSetting_Struct.type
        End Get
    End Property
    Public Sub New()
        MyBase.new()
        m_intTableCommandID = 49
    End Sub
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 3
                CopyDataVer3(data_direction)
        End Select
    End Sub
    ''' <summary>
    ''' Reads def_min_max, def_sensor_limit and type in that order from offset 1, so this call order
    ''' fixes their byte positions 1, 2 and 3.
    ''' </summary>
    Private Sub CopyDataVer3(data_direction As DalnoMex.DataDirection)
        Dim offset As Integer = 1
        Utilities.ElementConverter(conv_buf, CommSetting_Struct.def_min_max, data_direction, offset, IsBigEndian)
        Utilities.ElementConverter(conv_buf, CommSetting_Struct.def_sensor_limit, data_direction, offset, IsBigEndian)
        Utilities.ElementConverter(conv_buf, CommSetting_Struct.type, data_direction, offset, IsBigEndian)
    End Sub
    Public Structure b
        Public def_min_max As Byte
        Public def_sensor_limit As Byte
        Public type As Byte
    End Structure
End Class
