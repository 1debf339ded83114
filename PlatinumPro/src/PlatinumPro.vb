''' <summary>
''' Holds minimum-ventilation pressure targets and alarms; init sizes LowTarget and HighTarget to
''' two elements each (indices 0 and 1), and New_PressureStandard_Struct.init initializes only its
''' mv_pressure member.
''' </summary>
Friend Structure MinimumVentilationPressure_Struct

    Public LowTarget() As Single
    Public HighTarget() As Single
    Public LowAlarm As Single
    Public HighAlarm As Single

    Public Sub init()

        ReDim Me.LowTarget(1), Me.HighTarget(1)

    End Sub

End Structure

Friend Structure New_PressureStandard_Struct

    Public mv_pressure As MinimumVentilationPressure_Struct
    Public tunnel_pressure As TunnelPressure_Struct
    Public attic_pressure As AtticPressure_Struct

    Public Sub init()

        mv_pressure.init()

    End Sub
End Structure
