''' <summary>
''' Enums that other parts name as ControllerConfiguration.X. They sit in a module so that an
''' unqualified ControllerType, in files importing both this namespace and DalnoMex, still means
''' DalnoMex.ControllerType.
''' </summary>
Public Module ConfigurationEnums

    ''' <summary>
    ''' Platinum models that the temperature-curve table tells apart; they are compared with
    ''' DalnoMex.ControllerType values, and no source numbers them, so they sit apart from those.
    ''' </summary>
    Public Enum ControllerType
        platinum10 = 7000
        platinum11 = 7001
        platinum12CX = 7002
        PlatinumLG = 7003
    End Enum

    ' Unit settings, in the order of DalnoMex.Utilities' LANG_KEY_* lists that they index.
    Public Enum CAPACITY_UNITS
        M3H
        CFM
    End Enum
    Public Enum LENGTH_UNITS
        METRIC
        NON_METRIC
    End Enum
    Public Enum PRESSURE_UNITS
        MILIBAR
        INWC
        PASCAL
        CMWC
        MMWC
        NONE
    End Enum
    Public Enum TEMPERATURE_UNITS
        CELSIUS
        FAHRENHEIT
    End Enum
    Public Enum VOLUME_UNITS
        LITER
        GALLON
    End Enum
    Public Enum WEIGHT_UNITS
        KG
        LB
    End Enum

End Module
