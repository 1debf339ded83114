' Stand-in for the drive maker's fan profile calculator (JalberaDriveFanAirCapCalc): outside code
' that holds the makers' fan curves, which no file or package here gives. It is compiled into
' PlatinumPro, whose LevelsOfVentilation asks it for the air capacity of a drive-controlled
' (butterfly) fan by its profile, the level's pressure step and its speed. Knowing no curve, it
' answers 0 (no capacity known), which the level's total then leaves out.
Public Class JalberaDriveFanAirCapCalc

    Public Function GetFanProfile_CFM(ByVal ProfileNumber As Byte, ByVal PressureIndex As Byte, ByVal Speed As Integer) As Integer
        Return 0
    End Function

End Class
