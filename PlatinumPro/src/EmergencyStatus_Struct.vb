''' <summary>
''' Battery, cycle, set-point and temperature values; Initialize allocates the two-element Battery
''' and temp arrays.
''' </summary>
Friend Structure EmergencyStatus_Struct
    <VBFixedArray(1)> Dim Battery() As Byte
    Dim Cycle_On As Short '+5
    Dim Cycle_Off As Short '+7
    Dim P_Set As Single '+9
    <VBFixedArray(1)> Dim temp() As Single
    Public Sub Initialize()
        ReDim Battery(1)
        ReDim temp(1)
    End Sub

End Structure
