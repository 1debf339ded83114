''' <summary>
''' Numbers are set explicitly and not in name order; changing one changes the meaning of any
''' stored or exchanged code. RSW2 uses 4 and RFS6 uses 5.
''' </summary>
Public Enum ControllerType
    NONE = 0
    AC2000_PIG = 1
    AC2000_BROILER = 2
    AC2000_BREEDER = 3
    'RSW2 Defines
    AC2000_HP_BROILER = 8

    'Agri2000 controller types - AC2000 Plus!

    AC2000_PLUS_BREEDER = 30
    AC2000_PLUS_BROILER = 31
    AC2000_PLUS_PIG = 32

    PIGGUARD = 44
    SUPERGUARD = 45
    ELEMENT = 47

    '###########################  Platinum controllers
    'Controller Types
    PLATINUM_PRO = 20           'Cursolor
    PLATINUM_PLUS = 23          'New e-Touch
    PLATINUM_2_82 = 28
    PLATINUM_PIGS = 46          ' Pigs platinum controller
    '###########################  Platinum controllers

    RSW2 = &H4
    ''' <summary>
    ''' These RSW2 curve codes sit below 1000, outside the virtual START to END range.
    ''' </summary>
    VIRTUAL_RSW2_GP = 401   'RSW2 Curve Program
    VIRTUAL_RSW2_BRO = 402   'RSW2 Curve Program
    VIRTUAL_RSW2_BRE = 403   'RSW2 Curve Program

    SMART = 61
    ''' <summary>
    ''' RFS6 is 5; its line variants use the separate codes 1123 and 1124.
    ''' </summary>
    RFS6 = &H5

    'Communicator configuration type
    COMMUNICATOR_TYPE = &H7F

    'Design controller
    DESIGN_CONTROLLER = 666

    '###########################  Pigs controllers
    'Pigs controller
    PIGS_BASIC = 4000  'Millennium
    PIGS_MULTI_HOUSE = 4100  'Millennium2
    PIGS_Avance = 4200  'Millennium3
    PIGS_FARROW_BASIC = 4300  'Millennium2
    PIGS_FARROW_MULTI_HOUSE = 4400  'Millennium2
    PIGS_FARROW_Avance = 4500  'Millennium3
    '###########################  Pigs controllers


    VIRTUAL_CONTROLS_TYPES_START = 1000
    '----------------------------------------------------------------------
    VIRTUAL_PLATINUM_CONTROLS_START = 1100
    '----------------------------------------------------------------------
    PLATINUM_PLUS_BROILER_PRECISION = 1101
    PLATINUM_PLUS_BREEDER_PRECISION = 1102
    PLATINUM_PLUS_AC2000_3G_PRECISION = 1103
    PLATINUM_PLUS_PRO_BROILER_PRECISION = 1104
    PLATINUM_PLUS_PRO_TOUCH_PRECISION = 1105
    PLATINUM_PLUS_PIGS_PRECISION = 1106
    PLATINUM_PLUS_LAYERS_PRECISION = 1107

    PLATINUM_PLUS_BROILER_STANDARD = 1108
    PLATINUM_PLUS_BREEDER_STANDARD = 1109
    PLATINUM_PLUS_AC2000_3G_STANDARD = 1110
    PLATINUM_PLUS_PRO_BROILER_STANDARD = 1111
    PLATINUM_PLUS_PRO_TOUCH_STANDARD = 1112
    PLATINUM_PLUS_PRO_BREEDER_STANDARD = 1113
    PLATINUM_PLUS_PIGS_STANDARD = 1114
    PLATINUM_PLUS_PRO_LAYER_PRECISION = 1115
    PLATINUM_PLUS_PRO_BREEDER_PRECISION = 1116
    PLATINUM_PLUS_PRO_PIGS_PRECISION = 1117
    PLATINUM_PLUS_LAYERS_STANDARD = 1118
    PLATINUM_PLUS_PRO_LAYERS_STANDARD = 1119
    PLATINUM_PLUS_PRO_PIGS_STANDARD = 1120
    ''' <summary>
    ''' END is one past the last Platinum variant. Adding a variant means raising END, which
    ''' would then collide with VIRTUAL_RFS6_CONTROLS_START at 1122.
    ''' </summary>
    VIRTUAL_PLATINUM_CONTROLS_END = 1121
    '----------------------------------------------------------------------
    VIRTUAL_RFS6_CONTROLS_START = 1122
    '----------------------------------------------------------------------
    RFS6_SINGLE_LINE = 1123
    RFS6_MULTI_LINE = 1124
    '----------------------------------------------------------------------
    VIRTUAL_RFS6_CONTROLS_END = 1125
    '----------------------------------------------------------------------
    VIRTUAL_CONTROLS_TYPES_END = 1126

    ''' <summary>
    ''' ALL is one past VIRTUAL_CONTROLS_TYPES_END; the pig codes 4000 to 4500 lie above both.
    ''' </summary>
    ALL = 1127
End Enum

''' <summary>
''' Numbers do not follow the names' sequence: VALIDATE_START is 3 and VALIDATE_DONE is 0, so
''' comparing states with &lt; or &gt; gives no order.
''' </summary>
Public Enum ControllersValidationStates
    VALIDATE_DONE = 0
    VALIDATE_SUCCEEDED = 1
    VALIDATE_FAILED = 2
    VALIDATE_START = 3
    VALIDATING = 4
    IDLE = 5       'When app start load the last loaded file if one existed
End Enum

''' <summary>
''' Implicit values 0 to 9; reordering the names renumbers them.
''' </summary>
Public Enum ControllerTypeFamily
    BREEDER
    BROILER
    PIGS
    AC3G
    SGPG
    ELEMENT
    AC2000
    RSW2
    RFS6
    PLATINUM
End Enum
