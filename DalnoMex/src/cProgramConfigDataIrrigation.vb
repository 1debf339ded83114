' Holds an irrigation controller's setup values in one config object and exposes each as a
' property that reads and writes straight through to it. m_stuctConfigData owns a
' ControllerSetupTableData with EC, pH, temperature unit, liter/gallon and weather-station fields,
' plus its own extension first card number and switch-change flag. Two size properties ask
' Utilities.sizeof for the byte size of either the setup table alone or the whole config object.
' The memory version sits outside that object and is set through the one-argument constructor or
' its property.
Imports System.Runtime.InteropServices
Imports DalnoMex.TableValueObjects
Imports TeldaRo

Public Class cProgramConfigDataIrrigation


    ''' <summary>
    ''' Holds the last size computed. Each read of ControllerSetupTableSize or DataSize overwrites
    ''' it, so after a DataSize read it holds the whole-config size rather than the setup-table
    ''' size.
    ''' </summary>
    Private m_intDataSize As Short

    Public Class ControllerSetupTableData
        Public Ec_on_off As Byte '(2) When EC system enable as pulse and 0 when disable 
        Public Ph_on_off As Byte '(3) When EC system enable as pulse and 0 when disable   
        Public TemperatureUnit As TempUnits '(7) Farinheit or Celsius
        Public Liter_Gallon As Byte '(10) gallon or liter
        Public Weather_Station As Byte '(48) Wheather station

    End Class

    Protected Class structConfigData

        Public m_objControllerSetupTableData As New ControllerSetupTableData

        Public m_intExtensionFirstCardNumber As Byte
        Public m_intSwitchChangeFlag As Byte

    End Class
    ''' <summary>
    ''' Created together with the object, so every setup property can be read or set straight away
    ''' with no prior call. All of them share this one instance.
    ''' </summary>
    Protected m_stuctConfigData As New structConfigData
    Protected ConrollerMainVersion As TableVersion
    Protected m_enumMemoryVersion As Memory_Version

    ''' <summary>
    ''' Leaves MemoryVersion at its enum's zero value until it is set.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(memory_version As Memory_Version)
        MemoryVersion = memory_version
    End Sub


    Public ReadOnly Property ControllerSetupTableSize As Short
        Get
            m_intDataSize = Utilities.sizeof(m_stuctConfigData.m_objControllerSetupTableData)
            Return m_intDataSize
        End Get
    End Property
    Public ReadOnly Property DataSize As Short
        Get
            m_intDataSize = Utilities.sizeof(m_stuctConfigData)
            Return m_intDataSize
        End Get
    End Property


    Public Property Ec_on_off As Byte
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.Ec_on_off
        End Get
        Set(ByVal value As Byte)
            m_stuctConfigData.m_objControllerSetupTableData.Ec_on_off = value
        End Set
    End Property ' 26
    Public Property Ph_on_off As Byte
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.Ph_on_off
        End Get
        Set(ByVal value As Byte)
            m_stuctConfigData.m_objControllerSetupTableData.Ph_on_off = value
        End Set
    End Property ' 27
    Public Property Liter_Gallon As Byte
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.Liter_Gallon
        End Get
        Set(ByVal value As Byte)
            m_stuctConfigData.m_objControllerSetupTableData.Liter_Gallon = value
        End Set
    End Property 'Liter_Flow_Meter
    Public Property TemperatureUnit As TempUnits
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.TemperatureUnit
        End Get
        Set(ByVal value As TempUnits)
            m_stuctConfigData.m_objControllerSetupTableData.TemperatureUnit = value
        End Set
    End Property
    Public Property Weather_Station As Byte
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.Weather_Station
        End Get
        Set(ByVal value As Byte)
            m_stuctConfigData.m_objControllerSetupTableData.Weather_Station = value
        End Set
    End Property

    Public Property ExtensionFirstCardNumber As Byte
        Get
            Return m_stuctConfigData.m_intExtensionFirstCardNumber
        End Get
        Set(ByVal value As Byte)
            m_stuctConfigData.m_intExtensionFirstCardNumber = value
        End Set
    End Property
    ''' <summary>
    ''' This value lives in its own field, not in m_stuctConfigData, so it is not part of the object
    ''' that DataSize measures.
    ''' </summary>
    Public Property MemoryVersion As Memory_Version
        Get
            Return m_enumMemoryVersion
        End Get
        Set(ByVal value As Memory_Version)
            m_enumMemoryVersion = value
        End Set
    End Property
    Public Property SwitchChangeFlag As Byte
        Get
            Return m_stuctConfigData.m_intSwitchChangeFlag
        End Get
        Set(ByVal value As Byte)
            m_stuctConfigData.m_intSwitchChangeFlag = value
        End Set
    End Property  ' Whether the controller is in the middle of switching from Exp3.02 to Ver1.00

End Class
