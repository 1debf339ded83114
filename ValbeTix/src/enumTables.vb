''' <summary>
''' Menu IDs of the settings tables that Send To All checks (clsSite.CompareRelays). They are the
''' MenuID values of the menu data files (Data\Setting\Metadata\{type}_MenuList.json: CoolPad,
''' Foggers, HK_Light and HK_Silo of PlatinumPro, ControlFoggers of AC2000) and the IDs that
''' clsSite.ValidSentToAll lets through.
''' </summary>
Public Enum enumTables
    iLightPrograms = 92
    iDimmingProgram = 93
    iSilo = 24
    iFeedWaterProgram = 18
    iFans = 85
    iVTunnel = 66
    iStirFan = 87
    iVStirFan = 71
    iFans_Ex = 34
    iFans_ExCirculation = 86
    iHeatProgram = 72
    iInlet = 74
    iFeeders = 88
    iFeeders_Cards = 98
    iFeedWaterDemand = 32
    iVelvonoHeat = 16
    iIrrigationProgram = 17
    iIrrigationProgramExtended = 115
    iLineHopperValves = 134
    iCoolPad = 100298
    iFoggerProgram = 100134
    iNests = 100108
End Enum

''' <summary>
''' Controller models compared with a controller's ControllerType.
''' </summary>
Public Enum enumControllerModels
    PlatinumPro_1103_LT = ControllerType.PLATINUM_PLUS_AC2000_3G_PRECISION
End Enum

''' <summary>
''' Device model types found in a device's XML info (cXMLController.DeviceModelType holds a
''' ControllerType value).
''' </summary>
Public Enum DeviceModelType
    AlarmIOBoardBacnetServer = ControllerType.AlarmIO
End Enum

''' <summary>
''' Card kinds of the irrigation card menus, as CARD_KIND values.
''' </summary>
Public Enum enumCardKind As Byte
    AI1 = CARD_KIND.ANALOG_IN_CARD
    DI = CARD_KIND.DIGITAL_IN_CARD
    AO = CARD_KIND.ANALOG_OUT_CARD
    RELAY = CARD_KIND.RELAY_CARD
End Enum

''' <summary>
''' Index into the Utilities.LANG_KEY_*_UNIT(S) lists: metric first, then non-metric.
''' </summary>
Public Enum enumUnitsFamily
    Metric = 0
    NonMetric = 1
End Enum

''' <summary>
''' House brooding status reported in clsOverviewStatus.HouseBoordingStatus; an empty house is 4
''' as the AC2000 Breeder reports it.
''' </summary>
Public Enum HouseStatus As Byte
    FlockHouse = 0
    EmptyHouse = 4
End Enum

''' <summary>
''' House state an irrigation controller reports in its overview.
''' </summary>
Public Enum HouseStates
    Open = 0
    Closed = 1
End Enum
