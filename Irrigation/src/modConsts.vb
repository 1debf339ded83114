' Collects enums, structures, constants and a converter delegate shared across the irrigation
' tables; the module holds no logic of its own.
Imports DalnoMex
Public Module modConsts

    Enum ModeFloorHeater
        Propotional
        Linear
    End Enum
    Enum TreatmentBy
        None
        Level
        Exh
        Tunnel
    End Enum


    Enum CardContainerBox
        Main
        Extension
    End Enum
    Enum SwitchImagePosition
        OnSwitch
        OffSwitch
        AutoSwitch
    End Enum
    Enum CardLabels
        Lower
        Midle
        Upper
    End Enum
    Enum LightImage
        OffLight
        OnLight
    End Enum


    Structure RelayCardAttribute
        Dim mCardType As RelayCardType
        Dim mSlotNumber As Integer
        Dim mRelayNumber As Byte
        Dim mLocationOnCard As Byte

    End Structure
    ''' <summary>
    ''' The structure does not allocate its arrays, so code that fills it must size status,
    ''' relay_card_conected and card_location itself.
    ''' </summary>
    Structure Relay_Card_Info
        Dim [type] As SWITCHED_CARD_TYPE
        Dim status As CARD_STATUS()
        Dim relay_card_conected As Boolean()
        Dim count As Integer
        Dim card_location As Integer()
    End Structure
    ''' <summary>
    ''' Values run in declaration order from None at 0 to AdditiveE at 13.
    ''' </summary>
    Enum Dosing_Additive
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

    Enum Dosing_PumpType
        Fixed
        Variable
    End Enum

    Public Enum Analog_Outputs
        NONE

    End Enum
    Public Enum AnalogSensorsCodes
        None
    End Enum
    Public Structure RelaysTestData
        Dim ControllerData As ControllerRelaysTestData
        Dim RelayNumber As Int16
        Dim DeviceName As String
        Dim ExtBoxNumber As Int16
    End Structure

    Public Structure ControllerRelaysTestData
        Dim DeviceID As Integer
        Dim CurrentValue As Single
        Dim CurrentMinValue As Single
        Dim CurrentMaxValue As Single
        Dim OnOffState As Byte
        Dim SwitchAutoManualState As Byte
        Dim IsNC As Byte
    End Structure

    Public Const NO_DEVICE_DEFINE_CODE As Int16 = 0

    ''' <summary>
    ''' The literal &amp;H2710S is the Int16 value 10000.
    ''' </summary>
    Friend Const NOT_DEFINE As Int16 = &H2710S
    Public Const CURVE_SIZE As Int16 = 30
    Friend Const MAX_LEVEL As Integer = 30

    ''' <summary>
    ''' The literal &amp;HFF is 255, the largest value a Byte can hold.
    ''' </summary>
    Friend Const NOT_EXIST As Byte = &HFF
    Public Const MAX_USERS_FOR_PWD As Byte = 5
    Public Enum DEVICE_TITLE
        [TYPE]
        HEADER
        COMBO
        TIME
        TEMP
        DIFF
    End Enum

    ''' <summary>
    ''' The parameter is declared without a type, so it is taken as Object.
    ''' </summary>
    Public Delegate Function ValueConvertor(ByVal ValToConvert) As Object


    Public Enum CARD_STATUS
        NOT_EXIST
        EXIST
    End Enum
    Enum CardStatus
        CardError
        CardOK
    End Enum

    ''' <summary>
    ''' A member without a value takes the one before plus one, giving NUMBER 0, DAY 10, TIME 11,
    ''' TEMPERATURE 2, HUMIDITY 12, WATER 13, FEED 14, WOD 19, DDATE 20, then NONE 29 and STATUS 30
    ''' after VPD 28; no two members share a value.
    ''' </summary>
    Enum HISTORY_VIEW_ITEMS_GROUP

        NUMBER
        DAY = 11 - 1
        TIME
        TEMPERATURE = 3 - 1
        HUMIDITY = 12
        WATER
        FEED
        WOD = 19
        DDATE
        EC = 21
        PH = 22
        WIND_SPEED = 23
        WIND_DIRECTION = 24
        RAIN = 25
        RADIATION = 26
        PRESSURE = 27
        VPD = 28
        NONE
        STATUS
    End Enum


End Module
