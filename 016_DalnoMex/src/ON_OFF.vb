''' <summary>
''' _Off is 0 and _On is 1, so an unset value reads as _Off.
''' </summary>
Public Enum ON_OFF As Byte
    _Off
    _On

End Enum
