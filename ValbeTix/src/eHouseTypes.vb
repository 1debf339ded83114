''' <summary>
''' FULL_HOUSE is 0, the default, and brood stages run 1 to 3 in order.
''' </summary>
Public Enum eHouseBroodingMode
    FULL_HOUSE = 0
    FIRST_BROOD = 1
    SECOND_BROOD = 2
    THIRD_BROOD = 3
    EMPTY_HOUSE = 4
    NO_HOUSE_MODE = 5
    CATCHING = 6
    ' What a generic controller reports; it has no brooding modes of its own.
    BROODER_MODE_GENERAL = 7
End Enum

Public Enum eHouseType
    Birds = 0
    Pigs = 1
    Pigs_AC2000 = 2
End Enum

Public Enum eInterfaceConfiguration
    TOUCH = 0
    VELVONO_NET = 1
    ' 2 and 4 carry the numbers of Velvono.Interfaces' None and Gateway, which RNBLEngine copies by number.
    None = 2
    RNBL_GATEWAY = 3
    WEB = 4
    MODEM = 5
    Client = 6
    ROM_BASED_PROTOCOL = 7
    MODBUS = 8
    eCommOn = 9
    ETH = 10
    USB = 11
    SerialRTU = 12
End Enum

Public Enum eContentType
    Header = 0
    SubHeader = 1
    Graph = 2
    Table = 3
    SetPoint = 4
    Tab = 5
    OKCancel = 6
    ColumnsSelection = 7
    URL = 8
    SettingControl = 9
    ''' <summary>
    ''' Value 10 is skipped, so the member count does not give the highest value.
    ''' </summary>
    Accordion = 11
    ToggleSeries = 12
    MessageControl = 13
    SwitchesAndRelays = 14
End Enum

Public Enum eSirenStatus
    SIREN_OFF = 0
    SIREN_ON = 1
    SIREN_MUTED = 2
End Enum

Public Enum eTemperatureSensorsIcon
    None = 0
    eInsideIcon = 1
    eOutsideIcon = 2
    eAtticIcon = 3
    eEmergencyIcon = 4
    eCircuitBreakerIcon = 5
    eWindChillIcon = 6
    eTunnelIcon = 7
    eEggRoomIcon = 8
End Enum
