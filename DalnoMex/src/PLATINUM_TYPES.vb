''' <summary>
''' Type codes counted from 1, so no member has value 0 and a default-initialized variable matches
''' none of them.
''' </summary>
Public Enum PLATINUM_TYPES As Byte
    PP_BROILER_PRECISION = 1
    PP_BREEDER_PRECISION
    PP_AC2000_3G_PRECISION
    PP_PRO_BROILER_PRECISION
    PP_PRO_TOUCH_PRECISION
    PP_PIGS_PRECISION
    PP_LAYERS_PRECISION

    PP_BROILER_STANDARD
    PP_BREEDER_STANDARD
    PP_AC2000_3G_STANDARD
    PP_PRO_BROILER_STANDARD
    PP_PRO_TOUCH_STANDARD
    PP_PRO_BREEDER_STANDARD
    PP_PIGS_STANDARD
    ''' <summary>
    ''' Precision members resume here at 15 through 17, after the standard ones, so codes are not
    ''' grouped by kind.
    ''' </summary>
    PP_PRO_LAYER_PRECISION
    PP_PRO_BREEDER_PRECISION
    PP_PRO_PIGS_PRECISION
    PP_LAYERS_STANDARD
    PP_PRO_LAYERS_STANDARD
    PP_PRO_PIGS_STANDARD

    PP_AC2000_3G_PIGS
    PP_AC2000_3G_LAYER

End Enum
