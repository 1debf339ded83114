''' <summary>
''' Positional from 0, with Nest at 12. Reordering changes every group's value.
''' </summary>
Public Enum RelayGruop As Integer
    Feeders_And_Drinkers = 0
    Stir_Fans
    Stir_Fans_And_Var_Stir_Fans
    Tunnel_And_Exh_Funs
    Tunnel_And_Exh_Funs_And_Var_Fan
    VariableSpeedFans
    WaterAndFeed
    Light
    Tunnel_And_Exh_Funs_AnalogOut
    WaterOnDemand_Relay_And_AnalogOut
    Tunnel_And_Exh_Funs_VirtualCard
    FeedLine
    Nest ' for reset total count on panel 12
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    CONTROLLER_HUMIDITY_MENUS = 13
    FEEDER_MOTOR = 14
    NIGHT_LIGHT = 15
    PLUKER_DISABLE = 16
    POWER_RELAY = 17
    STIR_FAN = 18
    VARIABLE_SPEED_Fan = 19
    VARIABLE_SPEED_Motor = 20
    VARIABLE_SPEED_StirFan = 21
    WATER_ON_DEAMND = 22
    zMotor = 23
    zVariableSpeed = 24
End Enum
