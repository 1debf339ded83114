'These enums are not used if not supported
Public Enum eVentilationMode
    ''' <summary>
    ''' Each mode is a single bit, so modes can be combined with Or and tested with And.
    ''' </summary>
    MIN_VENT_MODE = &H1
    TUNNEL_MODE = &H2
    NATURAL_MODE = &H4
End Enum
