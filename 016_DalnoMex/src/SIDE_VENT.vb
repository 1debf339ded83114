''' <summary>
''' Vent is 0 and Tunnel_Curtain is 1.
''' </summary>
Public Enum SIDE_VENT As Integer
    Vent
    Tunnel_Curtain
End Enum
