''' <summary>
''' UN_KNOWN is 4, not 0, so an unset mode reads as SEXED.
''' </summary>
Public Enum ScaleMode As Byte
    SEXED = 0
    MIXED = 1
    FEMALE = 2
    MALE = 3
    UN_KNOWN = 4
    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    ADULT = 5
    BREEDER = 6
    HATCHERY = 7
    HATCHERY_MALE = 8
    Male_Female = 9
    MamFemaleMode = 10
    MamMaleMode = 11
    Mix = MIXED
    MixedMode = MIXED
    Mode1 = SEXED
    Mode2 = MIXED
    Mode3 = FEMALE
    Mode4 = MALE
    None = UN_KNOWN
    One_Scale_8_Weights = 16
    SexedMode = SEXED
End Enum
