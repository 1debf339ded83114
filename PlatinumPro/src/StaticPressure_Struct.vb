' Holds static-pressure Single settings: attic, two-element Low_Temp, High_Temp, Low_Alarm and
' High_Alarm arrays, and a three-element Banb array.
Imports DalnoMex
Imports SolnoLio
Imports System
Imports DevicesGroupsManager
Imports DevicesGroupsManager.VelvonoUnitsConverterClass
Friend Structure StaticPressure_Struct
    Dim attic As Single
    <VBFixedArray(1)> Dim Low_Temp() As Single
    <VBFixedArray(1)> Dim High_Temp() As Single
    <VBFixedArray(1)> Dim Low_Alarm() As Single
    <VBFixedArray(1)> Dim High_Alarm() As Single
    <VBFixedArray(2)> Dim Banb() As Single

    ''' <summary>
    ''' Call before use; the arrays stay Nothing until these ReDim statements allocate them.
    ''' </summary>
    Public Sub Initialize()
        ReDim Low_Temp(1)
        ReDim High_Temp(1)
        ReDim Low_Alarm(1)
        ReDim High_Alarm(1)
        ReDim Banb(2)
    End Sub
End Structure
