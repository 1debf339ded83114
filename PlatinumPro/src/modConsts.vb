' Holds the shared constants, enumerations, a converter delegate and small data structures that
' other code uses for device codes, curtain and sensor indices, relay cards and relay test data.
' No member here runs logic, so what matters is each enum's numeric values. Several enums set
' explicit values part way through, and the members after them count on from there. The two
' curtain enumerations number the same kinds of device differently, so a value from one must not
' be read with the other.
Imports DalnoMex

Public Module modConsts
    ''' <summary>
    ''' A Short sentinel of 10000. It is separate from the Byte NOT_EXIST below and from
    ''' CARD_STATUS.NOT_EXIST, and the enum member needs its qualifier to tell it apart.
    ''' </summary>
    Friend Const NOT_DEFINE As Short = 10000
    ' ----------------------------------------------------------------------
    ' General
    ' ----------------------------------------------------------------------
    Friend Const MAX_LEVEL As Integer = 30
    ''' <summary>
    ''' 255 is the largest value a Byte holds.
    ''' </summary>
    Friend Const NOT_EXIST As Byte = 255

    Public Const NO_DEVICE_DEFINE_CODE As Short = 0

    Public Const CURVE_SIZE As Short = 30 ' 3 Points per day * 10 days = 30 Points

    Public Const MAX_USERS_FOR_PWD As Byte = 5
    ''' <summary>
    ''' The closing member equals the count of the ones above it (4 here, 5 in EggRoomDevices), so
    ''' it can size arrays indexed by these devices.
    ''' </summary>
    Public Enum WorkRoomDevices
        Heat1
        Heat2
        Fan1
        Fan2

        TotalWorkRoomDevices
    End Enum
    Public Enum EggRoomDevices
        Heater
        Fan1
        Fan2
        Cooling
        Humidifier

        TotalEggRoomDevices

    End Enum
    ''' <summary>
    ''' Takes and returns Object, so any type fits and callers cast the result themselves.
    ''' </summary>
    Public Delegate Function ValueConvertor(ValToConvert As Object) As Object

    Public Enum DEVICE_TITLE
        TYPE = 0
        HEADER
        COMBO
        TIME
        TEMP
        DIFF
    End Enum
    ''' <summary>
    ''' Members without a value count on from the one before. DAY is 10, so TIME is 11; HUMIDITY is
    ''' 12, so WATER is 13 and FEED is 14. The numbers do not follow the declaration order.
    ''' </summary>
    Public Enum HISTORY_VIEW_ITEMS_GROUP

        NUMBER = 0
        DAY = 10
        TIME
        TEMPERATURE = 2
        HUMIDITY = 12
        WATER
        FEED
        WOD = 19
        ' The soil sensors' groups, which no source numbers: they follow WOD.
        SOIL_MOISTURE = 20
        SOIL_TEMERATURE = 21

    End Enum
    Public Enum CARD_STATUS
        NOT_EXIST = 0
        EXIST
    End Enum
    ''' <summary>
    ''' These codes (100 to 102) differ from the matching members of SET_TEMPERATURE_TEMP_TIMER_OLD
    ''' (46 to 48), so the two enums are not interchangeable.
    ''' </summary>
    Public Enum SET_TEMPERATURE_TEMP_TIMER
        SET_TEMPERATURE = 100
        NATURAL_TEMPERATURE = 101
        TUNNEL_TEMPERATURE = 102
    End Enum

    Public Enum TEMPERATURE_GROWING_ZONES
        TEMP_ZONE_NONE
        FULL_HOUSE
        FIRST_BROOD
        SECOND_BROOD
        THIRD_BROOD
        TUNNEL
        ATTIC
        OUTSIDE
        NATURAL
        SET_TEMPERATURE
        END_TEMP_ZONE_DEF
    End Enum

    Public Enum SET_TEMPERATURE_TEMP_TIMER_OLD
        SET_TEMPERATURE = 46
        NATURAL_TEMPERATURE
        TUNNEL_TEMPERATURE
    End Enum

    Public Enum SwitchImagePosition
        OnSwitch = 0
        OffSwitch
        AutoSwitch
    End Enum
    Public Enum LightImage
        OffLight = 0
        OnLight
    End Enum
    Public Enum CardStatus
        CardError = 0
        CardOK
    End Enum
    Public Enum CardLabels
        Lower = 0
        Midle
        Upper
    End Enum
    ''' <summary>
    ''' NONE is 0, and each group of four takes the next block: speeds 1 to 4, dimmers 5 to 8, stir
    ''' fans 9 to 12.
    ''' </summary>
    Public Enum Analog_Outputs
        NONE
        VARIABLE_SPEED_1
        VARIABLE_SPEED_2
        VARIABLE_SPEED_3
        VARIABLE_SPEED_4
        LIGHT_DIMMER_1
        LIGHT_DIMMER_2
        LIGHT_DIMMER_3
        LIGHT_DIMMER_4
        VARIABLE_STIR_FAN_1
        VARIABLE_STIR_FAN_2
        VARIABLE_STIR_FAN_3
        VARIABLE_STIR_FAN_4
    End Enum


    Public Enum ModeFloorHeater
        Propotional
        Linear

    End Enum
    Public Enum CardContainerBox
        Main
        Extension
    End Enum
    ''' <summary>
    ''' CM_NONE comes last at 5, so a default zero value of this enum means CM_ByDay, not CM_NONE.
    ''' </summary>
    Public Enum LevelControl
        CM_ByDay
        CM_ByDayCurve
        CM_ByTime
        CM_SoftMin
        CM_ByWeight
        CM_NONE
    End Enum

    ''' <summary>
    ''' None is -1, which puts Auger1 at 0 so the augers map onto zero-based indices.
    ''' </summary>
    Public Enum AugerLayOutPro
        None = -1
        Auger1
        Auger2
        Auger3
        Auger4
    End Enum
    Public Enum Dosing_PumpType
        Fixed
        Variable
    End Enum

    ''' <summary>
    ''' Vent is 0 and Tunnel_Curtain is 1, the same value as YES, so a comparison cannot tell those
    ''' two apart.
    ''' </summary>
    Public Enum SIDE_VENT
        Vent
        Tunnel_Curtain
        ' Names that the curtain tables use. YES is a side vent as YES_NO.Yes (1); no source gives the other two codes.
        YES = 1
        NO_SIDE_VENT = 2
        SIDE_VENT_COMMON_WITH_INLET = 4
    End Enum

    ' Kilograms to pounds, the factor cUnits uses.
    Friend Const CNVERT_KG_TO_LBS As Single = 2.2026F

    ' A table's first data byte in conv_buf, after the command byte.
    Friend Const DATA_POS As Integer = 1
    ' The set point tables start reading at TableShowOrderStartNum - 1, which is DATA_POS.
    Friend Const TableShowOrderStartNum As Integer = DATA_POS + 1

    ''' <summary>
    ''' Filling starts at 4 and Emptying follows at 5.
    ''' </summary>
    Public Enum SiloStatus
        Filling = 4
        Emptying
    End Enum

    Public Enum TreatmentBy
        None
        Level
        Exh
        Tunnel
    End Enum

    ''' <summary>
    ''' Curtains take 0 to 7, Inlet1 and Inlet2 take 8 and 9, Attic is 10, the zone inlets take 11
    ''' to 22, and TotalCurtains is 23.
    ''' </summary>
    Public Enum CurtainsDevices
        Curtain_1
        Curtain_2
        Curtain_3
        Curtain_4
        Tunnel_Curtain_1
        Tunnel_Curtain_2
        Tunnel_Curtain_3
        Tunnel_Curtain_4
        Inlet1
        Inlet2
        Attic
        ZoneInlet1
        ZoneInlet2
        ZoneInlet3
        ZoneInlet4
        ZoneInlet5
        ZoneInlet6
        ZoneInlet7
        ZoneInlet8
        ZoneInlet9
        ZoneInlet10
        ZoneInlet11
        ZoneInlet12

        TotalCurtains
    End Enum
    ''' <summary>
    ''' Six tunnel curtains and four inlets shift the later indices: Inlet1 is 10, Attic is 14,
    ''' ZoneInlet1 is 15, and TotalCurtains is 27.
    ''' </summary>
    Public Enum CurtainsDevicesNew

        Curtain_1
        Curtain_2
        Curtain_3
        Curtain_4
        Tunnel_Curtain_1
        Tunnel_Curtain_2
        Tunnel_Curtain_3
        Tunnel_Curtain_4

        Tunnel_Curtain_5
        Tunnel_Curtain_6



        Inlet1
        Inlet2
        Inlet3
        Inlet4
        Attic

        ZoneInlet1
        ZoneInlet2
        ZoneInlet3
        ZoneInlet4
        ZoneInlet5
        ZoneInlet6
        ZoneInlet7
        ZoneInlet8
        ZoneInlet9
        ZoneInlet10
        ZoneInlet11
        ZoneInlet12

        TotalCurtains
    End Enum

    Public Enum Installed_Silo
        NONE
        SCALE_1
        SCALE_2
        SILO_1
        SILO_2
        SILO_3
        SILO_4
    End Enum

    ''' <summary>
    ''' Dim fields in a Structure are public. The arrays start as Nothing and must be sized before
    ''' use. count is stored on its own, and nothing here keeps it in step with the array lengths.
    ''' </summary>
    Public Structure Relay_Card_Info
        Dim type As DalnoMex.SWITCHED_CARD_TYPE
        Dim status() As CARD_STATUS
        Dim relay_card_conected() As Boolean
        Dim count As Integer
        Dim card_location() As Integer
    End Structure

    ''' <summary>
    ''' Temperature1 to Temperature18 take 1 to 18 after None. NumberOfSensors is 27, which counts
    ''' None as well as the 26 sensors.
    ''' </summary>
    Public Enum AnalogSensorsCodes As Integer
        None
        Temperature1
        Temperature2
        Temperature3
        Temperature4
        Temperature5
        Temperature6
        Temperature7
        Temperature8
        Temperature9
        Temperature10
        Temperature11
        Temperature12
        Temperature13
        Temperature14
        Temperature15
        Temperature16
        Temperature17
        Temperature18
        HumidityIn1
        HumidityIn2
        HumidityOut
        CO2
        Light
        CircuitBreaker
        VentPosition1
        VentPosition2
        NumberOfSensors
    End Enum

    Public Structure ControllerRelaysTestData
        Dim DeviceID As Integer
        Dim CurrentValue As Single
        Dim CurrentMinValue As Single
        Dim CurrentMaxValue As Single
        Dim OnOffState As Byte
        Dim SwitchAutoManualState As Byte
        Dim IsNC As Byte

    End Structure

    ''' <summary>
    ''' Holds a ControllerRelaysTestData by value, so assigning a RelaysTestData copies the
    ''' controller fields rather than sharing them.
    ''' </summary>
    Public Structure RelaysTestData
        Dim ControllerData As ControllerRelaysTestData
        Dim RelayNumber As Short
        Dim DeviceName As String
        Dim ExtBoxNumber As Short
    End Structure


    ''' <summary>
    ''' None is 0, so the additives start at 1 and AdditiveE is 13.
    ''' </summary>
    Public Enum Dosing_Additive
        None
        LpH100
        ProxyClean
        Cid2000Pro
        ProOxineAll
        PenHguaSolG
        MANAGE
        MinerolClean
        Aspen
        AdditiveA
        AdditiveB
        AdditiveC
        AdditiveD
        AdditiveE
    End Enum

    ''' <summary>
    ''' Its fields are declared Public explicitly, which has the same effect as Dim in the
    ''' structures above.
    ''' </summary>
    Public Structure RelayCardAttribute

        Public mCardType As RelayCardType
        Public mSlotNumber As Integer
        Public mRelayNumber As Byte
        Public mLocationOnCard As Byte

    End Structure

End Module
