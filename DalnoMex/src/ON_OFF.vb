''' <summary>
''' _Off is 0 and _On is 1, so an unset value reads as _Off.
''' </summary>
Public Enum ON_OFF As Byte
    _Off
    _On

    ' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
    OFF = _Off
    [ON] = _On
End Enum
