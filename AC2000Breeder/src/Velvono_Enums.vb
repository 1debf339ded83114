''' <summary>
''' The command IDs of the breeder's daily histories, the same commands that
''' their update tables write (female mortality 66, eggs 79, hatches 80).
''' </summary>
Namespace Velvono_Enums
    Public Enum TableCommandIDs As Short
        MortalityCommand = 66
        EggsCommand = 79
        HatchesCommand = 80
    End Enum
End Namespace
