''' <summary>
''' Vent is 0 and Tunnel_Curtain is 1.
''' </summary>
Public Enum SIDE_VENT As Integer
    Vent
    Tunnel_Curtain
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    disable = 2
    SV_WITH_TUNNEL_CURTAIN = 3
End Enum
