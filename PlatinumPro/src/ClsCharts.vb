''' <summary>
''' Holds curtain and attic settings as public fields with no behavior. Several versioned layouts
''' exist: ver1 and ver3 extend this base, ver2 extends ver1, and ver5 extends ver4, which stands
''' alone.
''' </summary>
Public Class Sys_CurtainsSetup

    Public Step_Size As Byte
    Public Stage_Delay As Byte
    Public Curt_Relay_Lock As Byte
    Public Attic_To_Level As Byte
    Public Inlet2_Level As Byte

    Public Inlet2_Day As Short
    Public TR_Curt_Stop_Fan As Short
    Public Curt_Stop_Fan As Short
    Public Attic_From_Time As Short
    Public Attic_To_Time As Short
    Public Attic_Min_Temp As Single

End Class

Public Class Sys_CurtainsSetup_ver1
    Inherits Sys_CurtainsSetup

    Public Curtain_Step As Byte
    Public Inlet2_Calib As Byte
    Public Attic_Stop_Fan As Byte
    Public Power_Up_Calib As Byte

    Public Max_Temp_For_Attic As Single
End Class

Public Class Sys_CurtainsSetup_ver2
    Inherits Sys_CurtainsSetup_ver1

    Public Attic_Max_Temp As Single
    ''' <summary>
    ''' An Integer field beside the Byte Attic_Stop_Fan inherited from ver1, so a ver2 object
    ''' carries both.
    ''' </summary>
    Public Attic_Stop_Fan_New As Integer
End Class

''' <summary>
''' Adds ver2's two fields directly onto the base, so it has none of the ver1 fields.
''' </summary>
Public Class Sys_CurtainsSetup_ver3
    Inherits Sys_CurtainsSetup

    Public Attic_Max_Temp As Single
    Public Attic_Stop_Fan_New As Integer
End Class

''' <summary>
''' Repeats the base fields except TR_Curt_Stop_Fan, with wider types declared first, but does not
''' derive from Sys_CurtainsSetup.
''' </summary>
Public Class Sys_CurtainsSetup_ver4

    Public Attic_Min_Temp As Single
    Public Attic_Max_Temp As Single
    Public Attic_Stop_Fan_New As Integer
    Public Inlet2_Day As Short
    Public Curt_Stop_Fan As Short
    Public Attic_From_Time As Short
    Public Attic_To_Time As Short

    Public Step_Size As Byte
    Public Stage_Delay As Byte
    Public Curt_Relay_Lock As Byte
    Public Attic_To_Level As Byte
    Public Inlet2_Level As Byte

End Class

Public Class Sys_CurtainsSetup_ver5
    Inherits Sys_CurtainsSetup_ver4

    Public Temp_Choice As Byte

End Class
