''' <summary>
''' Settings records: radiant heater ignition time and differences, plus nipple flushing day and
''' order byte arrays.
''' </summary>
Public Structure Sys_RadiantHeaters_Struct
    Dim Ignition_Rad_Time As Byte
    Dim Dummy As Byte
    Dim Rad_Diff As Single
    Dim High_Rad_Diff As Single
End Structure

Public Structure Sys_NippleFlushing_Struct
    <VBFixedArray(6)> Dim Day() As Byte
    <VBFixedArray(9)> Dim Order() As Byte
    Dim dummy As Byte


    ''' <summary>
    ''' VBFixedArray doesn't allocate, so callers must run this first; ReDim creates 7 Day and 10
    ''' Order elements.
    ''' </summary>
    Public Sub Initialize()
        ReDim Day(6)
        ReDim Order(9)

    End Sub


End Structure
