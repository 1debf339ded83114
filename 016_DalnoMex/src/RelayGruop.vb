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
End Enum
