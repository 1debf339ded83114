' Holds the state of a Platinum controller in fields that are exposed through properties, and
' converts pressure and air-weight values between raw or stored form and the user's chosen units.
' Most properties only read and write their field. The list-valued properties copy the given
' elements into a list the object owns, and they ignore null or empty input. The pressure helpers
' pick their factor and format from two parallel arrays indexed by the current pressure unit, and
' each writes its result to a shared scratch field before returning it. The relay-language indexer
' calls a function that must first be assigned through SetRelayLanguageGetStringFunction.
Imports DalnoMex

''' <summary>
''' This class represents Platinum Controller (inherited from cEmptyTable)
''' </summary>
Public Class cPlatinumTable
    Inherits cEmptyTable

    '===============================================--- Delegates ---===============================================
    Public Delegate Function GetRelayLanguageStringDelegate(ByVal RelayCode As Integer) As String
    Public Delegate Function ValueConverter(ByVal Pressure As Object) As Object

    ''' <summary>
    ''' Used only by the private Round helper: Up rounds with a ceiling and Down with a floor, at
    ''' the given number of decimals.
    ''' </summary>
    Private Enum RoundingDirection As Integer
        Up = 0
        Down = 1
    End Enum

    '===============================================--- Fields ---===============================================
#Region " Fields "

    ''' <summary>
    ''' Whether the house keeps females and males apart; the dashboard read sets it, the bird scale
    ''' tables read it.
    ''' </summary>
    Public Shared Property SeparateFemaleMale As Boolean
    Protected m_objDtForDownGrid As DataTable
    Protected m_enumVentMode As DalnoMex.VentMode
    ''' <summary>
    ''' Holds a Single value despite its prefix, and SetTemperature reads and writes it unchanged.
    ''' </summary>
    Protected m_intSetTemperature As Single
    Protected m_enumPressureCardFailed As YES_NO
    Protected m_snlZeroPressure As Single
    Protected m_snlTargetPressure As Single
    ''' <summary>
    ''' Starts as an empty list, so TemperatureSensors returns a non-null list before anything has
    ''' been assigned.
    ''' </summary>
    Protected m_intArrayTemperatureSensors As New List(Of Short)
    Protected m_snlArrayFeedInventory As Single()
    Protected m_enumArrayRelayStatus As DalnoMex.RelayStatus()
    Protected m_arrayAnalogOutputs As Object()
    ''' <summary>
    ''' Starts as an empty list, so the getter never returns Nothing unless a subclass replaces the
    ''' field.
    ''' </summary>
    Protected m_intArrayEmergencyCardSlotLocation As New List(Of Integer)
    ''' <summary>
    ''' Stored as a Boolean, although PlatinumVersion301AndUp takes and returns Object; the setter
    ''' converts with CBool, so a value CBool cannot convert throws.
    ''' </summary>
    Protected m_boolPlatinumVersion301AndUp As Boolean
    ''' <summary>
    ''' When True, Pressure_Convert uses 679 instead of 890 as the full-scale raw reading.
    ''' </summary>
    Protected m_boolArmControllerType As Boolean
    Protected m_arrayEnumHumiditySensorsStatus As EXIST_STATUS()
    Protected _NofAnalogInputCards As Integer
    Protected _RelaysCardInfo As List(Of Object)
    Protected _SetRelayLanguageGetStringFunction As GetRelayLanguageStringDelegate
    Protected m_boolFeedCycleInCycle As Boolean
    Protected m_enumCurveSelector As Integer
    Protected m_boolIsFeedScale As Boolean
    Protected m_boolIsWindChillFlag As Boolean
    Protected m_enumMinimumVentilation As YES_NO
    Protected m_enumNaturalVentilation As YES_NO
    Protected m_enumTunnelVentilation As YES_NO
    Protected m_enumFeedAreaFlag As YES_NO
    Protected m_enumLevelControl As Integer
    Protected m_intGrowingZone As Byte
    Protected m_intNumberOfSilos As Byte
    Protected m_boolSiloSelected As Boolean
    Protected m_enumListRelaySwitchCardType As List(Of SWITCHED_CARD_TYPE)
    Protected m_boolRePaint As Boolean
    'Factors from pascal to each pressure unit
    Protected m_arraySngPressureFactor As Single() = {0.00999F, 0.0040147F, 1.0F, 0.010197F, 0.10197F, 0.0F}
    ''' <summary>
    ''' Runs parallel to m_arraySngPressureFactor, and both are indexed by CInt(_PressureUnit), so
    ''' their order must match the numeric values of the unit enum. For example, index 2 pairs
    ''' factor 1.0 with the whole-number format "{0:0}". A unit value of 6 or more throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Protected m_arrayStrPressureDisplayFormat As String() = {"{0:0.000}", "{0:0.000}", "{0:0}", "{0:0.000}", "{0:0.00}", "{0:0}"}
    ''' <summary>
    ''' A scratch value that PressureToView, RoundedPressureToView, PressureToViewWithoutNone and
    ''' PressureToTransmit each overwrite, so it holds only the most recent conversion.
    ''' </summary>
    Protected m_objConvertedValue As Object
    Protected m_enumProductionType As PP_ProductionType
    Protected m_enumPlatinumType As ControllerType
    Protected m_enumFeedScale As DalnoMex.FeedScale
    Protected m_FeedByQuantity As YES_NO
    Protected m_enumByWeightCurvePoint As CurvePoint
    Protected m_enumWinSpeedUnit As SpeedUnits
    Protected m_objActiveObject As cPlatinumTable
    Protected m_enumHeatMode As VarHeatMode
    Protected m_enumHeatCycle As YES_NO
    Protected m_sngWodReduce As Single
    Protected m_boolAdvanceFeed As Boolean
    ''' <summary>
    ''' Backs IsTouch. When it is True, PressureToView floors pascal values before scaling them.
    ''' </summary>
    Protected m_boolIsWeb As Boolean

#End Region

#Region " Properties "

    Public Property PlatinumType() As ControllerType
        Get
            Return m_enumPlatinumType
        End Get
        Set(ByVal Value As ControllerType)
            m_enumPlatinumType = Value
        End Set
    End Property

    Public Property FeedScale() As DalnoMex.FeedScale
        Get
            Return m_enumFeedScale
        End Get
        Set(ByVal Value As DalnoMex.FeedScale)
            m_enumFeedScale = Value
        End Set
    End Property

    Public Property ByWeightCurvePoint() As CurvePoint
        Get
            Return m_enumByWeightCurvePoint
        End Get
        Set(ByVal Value As CurvePoint)
            m_enumByWeightCurvePoint = Value
        End Set
    End Property

    Public Property ProductionType() As PP_ProductionType
        Get
            Return m_enumProductionType
        End Get
        Set(ByVal Value As PP_ProductionType)
            m_enumProductionType = Value
        End Set
    End Property

    Public Property RePaint() As Boolean
        Get
            Return m_boolRePaint
        End Get
        Set(ByVal Value As Boolean)
            m_boolRePaint = Value
        End Set
    End Property

    Public Property ListRelaySwitchCardType() As List(Of SWITCHED_CARD_TYPE)
        Get
            Return m_enumListRelaySwitchCardType
        End Get
        Set(ByVal Values As List(Of SWITCHED_CARD_TYPE))
            ' A null or empty list is ignored, so the previous contents stay. Otherwise the
            ' elements are copied one by one, so later changes to the caller's list do not reach
            ' this one, although the getter hands out the internal list itself.
            If Values Is Nothing OrElse Values.Count = 0 Then Exit Property
            If m_enumListRelaySwitchCardType Is Nothing Then m_enumListRelaySwitchCardType = New List(Of SWITCHED_CARD_TYPE)
            m_enumListRelaySwitchCardType.Clear()
            For ind As Integer = 0 To Values.Count - 1
                m_enumListRelaySwitchCardType.Add(Values(ind))
            Next ind
        End Set
    End Property

    Public Property SiloSelected() As Boolean
        Get
            Return m_boolSiloSelected
        End Get
        Set(ByVal Value As Boolean)
            m_boolSiloSelected = Value
        End Set
    End Property

    Public Property NumberOfSilos() As Byte
        Get
            Return m_intNumberOfSilos
        End Get
        Set(ByVal Value As Byte)
            m_intNumberOfSilos = Value
        End Set
    End Property

    Public Property GrowingZone() As Byte
        Get
            Return m_intGrowingZone
        End Get
        Set(ByVal Value As Byte)
            m_intGrowingZone = Value
        End Set
    End Property

    Public Property LevelControl() As Integer
        Get
            Return m_enumLevelControl
        End Get
        Set(ByVal Value As Integer)
            m_enumLevelControl = Value
        End Set
    End Property

    Public Property MinimumVentilation() As YES_NO
        Get
            Return m_enumMinimumVentilation
        End Get
        Set(ByVal Value As YES_NO)
            m_enumMinimumVentilation = Value
        End Set
    End Property

    Public Property AdvanceFeed() As Boolean
        Get
            Return m_boolAdvanceFeed
        End Get
        Set(ByVal Value As Boolean)
            m_boolAdvanceFeed = Value
        End Set
    End Property

    Public Property NaturalVentilation() As YES_NO
        Get
            Return m_enumNaturalVentilation
        End Get
        Set(ByVal Value As YES_NO)
            m_enumNaturalVentilation = Value
        End Set
    End Property

    Public Property TunnelVentilation() As YES_NO
        Get
            Return m_enumTunnelVentilation
        End Get
        Set(ByVal Value As YES_NO)
            m_enumTunnelVentilation = Value
        End Set
    End Property

    Public Property FeedAreaFlag() As YES_NO
        Get
            Return m_enumFeedAreaFlag
        End Get
        Set(ByVal Value As YES_NO)
            m_enumFeedAreaFlag = Value
        End Set
    End Property

    Public Property FeedCycleInCycle() As Boolean
        Get
            Return m_boolFeedCycleInCycle
        End Get
        Set(ByVal Value As Boolean)
            m_boolFeedCycleInCycle = Value
        End Set
    End Property

    Public Property FeedScaleFlag() As Boolean
        Get
            Return m_boolIsFeedScale
        End Get
        Set(ByVal Value As Boolean)
            m_boolIsFeedScale = Value
        End Set
    End Property

    Public Property WindChillFlag() As Boolean
        Get
            Return m_boolIsWindChillFlag
        End Get
        Set(ByVal Value As Boolean)
            m_boolIsWindChillFlag = Value
        End Set
    End Property

    Public Property CurveSelector() As Integer
        Get
            Return m_enumCurveSelector
        End Get
        Set(ByVal Value As Integer)
            m_enumCurveSelector = Value
        End Set
    End Property

    ''' <summary>
    ''' Lets callers write table(code) to get the relay text. It calls the assigned delegate
    ''' directly, so SetRelayLanguageGetStringFunction must have been set before it is read.
    ''' </summary>
    Default Public ReadOnly Property GetRelayLanguageString(ByVal RelayCode As Integer) As String
        Get
            Return _SetRelayLanguageGetStringFunction.Invoke(RelayCode)
        End Get
    End Property

    Public Property SetRelayLanguageGetStringFunction() As GetRelayLanguageStringDelegate
        Get
            Return _SetRelayLanguageGetStringFunction
        End Get
        Set(ByVal value As GetRelayLanguageStringDelegate)
            _SetRelayLanguageGetStringFunction = value
        End Set
    End Property

    Public Property ArmControllerType() As Boolean
        Get
            Return m_boolArmControllerType
        End Get
        Set(ByVal Value As Boolean)
            m_boolArmControllerType = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes m_boolIsWeb, which the pressure display code checks.
    ''' </summary>
    Public Property IsTouch() As Boolean
        Get
            Return m_boolIsWeb
        End Get
        Set(ByVal Value As Boolean)
            m_boolIsWeb = Value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the enum as a Byte. CType does no range check, so any byte is stored even if no
    ''' VentMode member has that value.
    ''' </summary>
    Public Property VentMode() As Byte
        Get
            Return CByte(m_enumVentMode)
        End Get
        Set(ByVal Value As Byte)
            m_enumVentMode = CType(Value, DalnoMex.VentMode)
        End Set
    End Property

    Public Property SetTemperature() As Single
        Get
            Return m_intSetTemperature
        End Get
        Set(ByVal Value As Single)
            m_intSetTemperature = Value
        End Set
    End Property

    Public Property PressureCardFailed() As YES_NO
        Get
            Return m_enumPressureCardFailed
        End Get
        Set(ByVal Value As YES_NO)
            m_enumPressureCardFailed = Value
        End Set
    End Property

    Public Property ZeroPressure() As Single
        Get
            Return m_snlZeroPressure
        End Get
        Set(ByVal Value As Single)
            m_snlZeroPressure = Value
        End Set
    End Property

    Public Property HeatMode() As VarHeatMode
        Get
            Return m_enumHeatMode
        End Get
        Set(ByVal Value As VarHeatMode)
            m_enumHeatMode = Value
        End Set
    End Property

    Public Property HeatCycle() As YES_NO
        Get
            Return m_enumHeatCycle
        End Get
        Set(ByVal Value As YES_NO)
            m_enumHeatCycle = Value
        End Set
    End Property

    Public Property WodReduce() As Single
        Get
            Return m_sngWodReduce
        End Get
        Set(ByVal Value As Single)
            m_sngWodReduce = Value
        End Set
    End Property

    Public Overridable Property TargetPressure() As Single
        Get
            Return m_snlTargetPressure
        End Get
        Set(ByVal Value As Single)
            m_snlTargetPressure = Value
        End Set
    End Property

    Public Property TemperatureSensors() As List(Of Short)
        Get
            Return m_intArrayTemperatureSensors
        End Get
        Set(ByVal Values As List(Of Short))
            ' Same rule as the other list setters: null or empty input is ignored, and otherwise
            ' the contents are replaced by copies of the elements.
            If Values Is Nothing OrElse Values.Count = 0 Then Exit Property
            If m_intArrayTemperatureSensors Is Nothing Then m_intArrayTemperatureSensors = New List(Of Short)
            m_intArrayTemperatureSensors.Clear()
            For ind As Integer = 0 To Values.Count - 1
                m_intArrayTemperatureSensors.Add(Values(ind))
            Next ind
        End Set
    End Property

    Public Overridable Property FeedInventory() As Single()
        Get
            Return m_snlArrayFeedInventory
        End Get
        Set(ByVal Value As Single())
            ' Ignores Nothing but stores the caller's array reference itself, unlike the list
            ' properties, which copy their elements.
            If Value Is Nothing Then Exit Property
            m_snlArrayFeedInventory = Value
        End Set
    End Property

    Public Property RelayStatus() As DalnoMex.RelayStatus()
        Get
            Return m_enumArrayRelayStatus
        End Get
        Set(ByVal Value As DalnoMex.RelayStatus())
            m_enumArrayRelayStatus = Value
        End Set
    End Property

    Public Property AnalogOutputs() As Object()
        Get
            Return m_arrayAnalogOutputs
        End Get
        Set(ByVal Value As Object())
            m_arrayAnalogOutputs = Value
        End Set
    End Property

    Public Overridable Property EmergencyCardSlotLocation() As List(Of Integer)
        Get
            Return m_intArrayEmergencyCardSlotLocation
        End Get
        Set(ByVal Values As List(Of Integer))
            ' Null or empty input leaves the current slot list unchanged; otherwise the list is
            ' cleared and refilled in the given order.
            If Values Is Nothing OrElse Values.Count = 0 Then Exit Property
            If m_intArrayEmergencyCardSlotLocation Is Nothing Then m_intArrayEmergencyCardSlotLocation = New List(Of Integer)
            m_intArrayEmergencyCardSlotLocation.Clear()
            For ind As Integer = 0 To Values.Count - 1
                m_intArrayEmergencyCardSlotLocation.Add(Values(ind))
            Next ind
        End Set
    End Property

    Public Property PlatinumVersion301AndUp() As Object
        Get
            ' Returns the stored Boolean boxed as Object.
            Return m_boolPlatinumVersion301AndUp
        End Get
        Set(ByVal Value As Object)
            m_boolPlatinumVersion301AndUp = CBool(Value)
        End Set
    End Property

    Public Property HumiditySensorsStatus() As EXIST_STATUS()
        Get
            Return m_arrayEnumHumiditySensorsStatus
        End Get
        Set(ByVal Value As EXIST_STATUS())
            m_arrayEnumHumiditySensorsStatus = Value
        End Set
    End Property

    Public Property NofAnalogInputCards() As Integer
        Get
            Return _NofAnalogInputCards
        End Get
        Set(ByVal Value As Integer)
            _NofAnalogInputCards = Value
        End Set
    End Property

    Public Property RelaysCardInfo() As List(Of Object)
        Get
            Return _RelaysCardInfo
        End Get
        Set(ByVal Values As List(Of Object))
            ' Null or empty input keeps the existing card info; otherwise each element reference
            ' is copied into the owned list.
            If Values Is Nothing OrElse Values.Count = 0 Then Exit Property
            If _RelaysCardInfo Is Nothing Then _RelaysCardInfo = New List(Of Object)
            _RelaysCardInfo.Clear()
            For ind As Integer = 0 To Values.Count - 1
                _RelaysCardInfo.Add(Values(ind))
            Next ind
        End Set
    End Property

#End Region

#Region "Methods"

    ''' <summary>
    ''' Initialize table object.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Adds nothing to the base initialization; it only forwards both arguments.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' Converts air weight between the stored value and the user's weight unit.
    ''' </summary>
    Protected Function AirWeightConvertor(ByVal value As Single, ByVal dataDirection As DataDirection, Optional ByVal FractionFormat As String = "{0:0.00}") As Single
        ' Logs the current weight unit on every call, before any conversion.
        DalnoMex.Utilities.WriteLoggerFile("cPlatinumTable", "AirWeightConvertor", 0, 0, String.Format("Weight units: {0}", weight_unit), 0, False, False, "", False, False, "")
        Dim sngResult As Single
        Dim sngCapacity As Single
        ' StructToTable passes the value through CapacityToView and divides by 2.2026 for LB.
        ' TableToStruct passes it through CapacityToTransmit and multiplies by 2.2026. For
        ' example, a viewed capacity of 22.026 in LB gives 22.026 / 2.2026 = 10, formatted as
        ' "10.00" and parsed back to 10.
        Select Case dataDirection
            Case DataDirection.StructToTable
                sngCapacity = CapacityToView(value)
                Select Case weight_unit
                    Case WeightUnits.KG
                        ' Rounding happens by formatting to FractionFormat and parsing back with
                        ' CSng. Both steps use the current culture, so the decimal separator stays
                        ' consistent.
                        sngResult = CSng(String.Format(FractionFormat, sngCapacity))
                    Case WeightUnits.LB
                        sngResult = CSng(String.Format(FractionFormat, sngCapacity / 2.2026))
                End Select
            Case DataDirection.TableToStruct
                sngCapacity = CapacityToTransmit(value)
                Select Case weight_unit
                    Case WeightUnits.KG
                        sngResult = CSng(String.Format(FractionFormat, sngCapacity))
                    Case WeightUnits.LB
                        sngResult = CSng(String.Format(FractionFormat, sngCapacity * 2.2026))
                End Select
        End Select
        ' If the direction or weight_unit matches none of the cases, sngResult is never assigned
        ' and 0 is returned.
        Return sngResult
    End Function

    ''' <summary>
    ''' Converts a pressure reading to the selected pressure unit and formats it.
    ''' </summary>
    Public Overrides Function Pressure_Convert(ByVal Pressure As Single, ByVal Zero_Press As Single, ByVal convert As Single) As Object
        Dim objResult As Object
        Dim sngFactor As Single
        Dim strFormat As String = "{0:0}"
        ' The full-scale raw reading: 890 by default and 679 for the Arm controller type. The 0.41
        ' used below is the matching maximum in inch water.
        Dim intMaxReading As Integer = 890
        If m_boolArmControllerType Then intMaxReading = 679
        ' The factors convert from inch water to each unit. For NONE or any other unit, sngFactor
        ' stays 0 and the format stays "{0:0}".
        Select Case _PressureUnit
            Case PressureUnits.MBAR
                sngFactor = 2.49F
                strFormat = "{0:0.000}"
            Case PressureUnits.INCH_WATER
                sngFactor = 1.0F
                strFormat = "{0:0.000}"
            Case PressureUnits.PASCAL
                sngFactor = 249.08F
                strFormat = "{0:0}"
            Case PressureUnits.CM_WATER
                sngFactor = 2.54F
                strFormat = "{0:0.000}"
            Case PressureUnits.MM_WATER
                sngFactor = 25.4F
                strFormat = "{0:0.00}"
        End Select
        ' convert = 1 turns a raw reading into the unit, after clamping it to 0..1023-Zero_Press.
        ' For example, raw 445 with factor 890 in pascal gives 445 * 0.41 / 890 = 0.205 inch
        ' water, times 249.08 = 51.06, shown as "51".
        If convert = 1 Then
            If Pressure < 0 Then
                Pressure = 0
            ElseIf Pressure > 1023 - Zero_Press Then
                Pressure = 1023 - Zero_Press
            End If
            objResult = Pressure * 0.41 / intMaxReading * sngFactor
        ElseIf convert = 2 Then
            objResult = Pressure
        Else
            If Pressure < 0 Then
                Pressure = 0
            ElseIf Pressure / sngFactor > 0.41 Then
                Pressure = CSng(0.41 * sngFactor)
            End If
            objResult = Pressure / sngFactor * intMaxReading / 0.41
        End If
        ' Runs on every path, so the result is always a formatted string, not a number.
        objResult = String.Format(strFormat, objResult)
        Return objResult
    End Function

    Public Overridable Function PressureToView(ByVal Pressure As Single) As Object
        ' On touch units only, a pascal value is floored first, so 12.7 Pa becomes 12 before
        ' scaling.
        If IsTouch Then
            If _PressureUnit = PressureUnits.PASCAL Then Pressure = CSng(Math.Floor(Pressure))
        End If
        ' Scales by the unit's factor and returns the boxed Single unformatted; for example, 100
        ' Pa with factor 0.00999 gives 0.999.
        m_objConvertedValue = Pressure * m_arraySngPressureFactor(CInt(_PressureUnit))
        Return m_objConvertedValue
    End Function

    Public Function RoundedPressureToView(ByVal Pressure As Single) As Object
        ' Floors pascal values whether or not IsTouch is set, then scales, rounds up to three
        ' decimals and applies the unit's display format.
        If _PressureUnit = PressureUnits.PASCAL Then Pressure = CSng(Math.Floor(Pressure))
        m_objConvertedValue = Pressure * m_arraySngPressureFactor(CInt(_PressureUnit))
        Return String.Format(m_arrayStrPressureDisplayFormat(CInt(_PressureUnit)), Round(CSng(m_objConvertedValue), 3, RoundingDirection.Up))
    End Function

    ''' <summary>
    ''' Shifts the decimal point by precision places, takes the ceiling or floor, then shifts back.
    ''' For example, 0.12345 at precision 3 becomes 123.45, then 124 with Up, then 0.124. The CSng
    ''' conversions can leave tiny binary rounding errors.
    ''' </summary>
    Private Function Round(ByVal value As Single, ByVal precision As Integer, ByVal roundingDirection As RoundingDirection) As Single
        value = CSng(value * Math.Pow(10, precision))
        If roundingDirection = cPlatinumTable.RoundingDirection.Up Then
            value = CSng(Math.Ceiling(value))
        Else
            value = CSng(Math.Floor(value))
        End If
        Return CSng(value * Math.Pow(10, -1 * precision))
    End Function

    Public Overridable Function PressureToViewWithoutNone(ByVal Pressure As Single) As Object
        ' Replaces NONE with INCH_WATER in the shared unit field itself, so every later pressure
        ' call also uses inch water.
        If _PressureUnit = PressureUnits.NONE Then _PressureUnit = PressureUnits.INCH_WATER
        m_objConvertedValue = Pressure * m_arraySngPressureFactor(CInt(_PressureUnit))
        ' Unlike PressureToView, this returns a formatted string and not a number.
        Return String.Format(m_arrayStrPressureDisplayFormat(CInt(_PressureUnit)), m_objConvertedValue)
    End Function

    Public Overridable Function PressureToTransmit(ByVal Pressure As Single) As Object
        ' The inverse of PressureToView: it divides by the unit's factor and leaves the result
        ' unrounded. For example, 0.999 with factor 0.00999 gives back 100.
        m_objConvertedValue = Pressure / m_arraySngPressureFactor(CInt(_PressureUnit))
        Return m_objConvertedValue
    End Function

#End Region

End Class
