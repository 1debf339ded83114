' Types that the part's files use and that no file of the first commit defines.

''' <summary>
''' Platinum products that the tables compare with their ControllerType. No source gives their
''' codes, so they sit apart from every ControllerType value.
''' </summary>
Public Enum PRODUCT_PLATINUM
    PRODUCT_PLATINUM_III_50 = 7200
    PRODUCT_PLATINUM_RIO_LIGHT
    PRODUCT_PLATINUM_DCS
    PRODUCT_PLATINUM_MAX
End Enum

''' <summary>
''' Fan mode that the dashboard shows: minimum ventilation, temperature (natural) or maximum
''' (tunnel).
''' </summary>
Public Enum eFanMode
    eMin
    eTemp
    eMax
End Enum

''' <summary>
''' Message kind that the tables pass to WriteLoggerFile as its control number.
''' </summary>
Public Enum MsgType As Byte
    Failure
End Enum

''' <summary>
''' Log level that the tables pass to WriteLoggerFile as its control number.
''' </summary>
Public Enum DebugLevel As Byte
    Always
End Enum

''' <summary>
''' Platinum units that the system parameters compare with their ControllerType. No source gives
''' their codes, so they sit apart from every ControllerType value.
''' </summary>
Public Enum UnitsIDs
    Pltn01_Breeder = 7300
    Pltn02_Breeder
    Pltn04_Breeder
    Pltn07_Controller
End Enum

''' <summary>
''' Unit type of a main-screen row that the engine (029) adds beside the tables' own rows.
''' </summary>
Public Enum eUnitType
    UNITTYPE_Text
End Enum
