''' <summary>
''' Holds a controller's irrigation readings and settings for display, and converts raw sensor
''' values to display units and back. Pressure goes either through parallel factor and format arrays
''' indexed by the numeric value of the inherited _PressureUnit, or through Pressure_Convert's own
''' per-unit factors and a fixed nominal scale. List properties copy incoming items into lists the
''' class keeps, while array properties keep the caller's array. Sentinel raw values for pressure,
''' radiation and wind direction become placeholder text instead of numbers. The last converted
''' pressure is left in m_objConvertedValue.
''' </summary>
Public Class cIrrigationTable
    Inherits cEmptyTable
#Region "Declarations"
    Protected m_objDtForDownGrid As DataTable

    Protected m_intSetTemperature As Single
    Protected m_enumPressureCardFailed As DalnoMex.YES_NO
    Protected m_snlZeroPressure As Single
    Protected m_snlTargetPressure As Single
    Protected m_intArrayTemperatureSensors As New List(Of Short)
    Protected m_snlArrayFeedInventory() As Single
    Protected m_enumArrayRelayStatus() As DalnoMex.RelayStatus
    Protected m_arrayAnalogOutputs() As Object
    Protected m_intArrayEmergencyCardSlotLocation As New List(Of Integer)
    Protected m_boolPlatinumVersion301AndUp As Boolean
    Protected m_boolArmControllerType As Boolean
    Protected m_arrayEnumHumiditySensorsStatus() As DalnoMex.EXIST_STATUS
    Protected _NofAnalogInputCards As Integer
    Protected _RelaysCardInfo As List(Of Object)

    ''' <summary>
    ''' Signature of the relay-text lookup: relay code in, display text out.
    ''' </summary>
    Public Delegate Function GetRelayLanguageStringDelegate(ByVal RelayCode As Integer) As String
    Public Delegate Function ValueConverter(ByVal Pressure As Object) As Object

    ''' <summary>
    ''' Supplies relay text to GetRelayLanguageString; it is Nothing until assigned.
    ''' </summary>
    Protected _SetRelayLanguageGetStringFunction As GetRelayLanguageStringDelegate
    Protected m_enumListRelaySwitchCardType As List(Of DalnoMex.SWITCHED_CARD_TYPE)
    Protected m_boolRePaint As Boolean

    ''' <summary>
    ''' Multipliers from raw pressure to display units, indexed by CInt(_PressureUnit) in step with
    ''' the format array below. A unit value outside 0–5 throws IndexOutOfRangeException, and the
    ''' entry holding 0.0 makes every displayed value 0.
    ''' </summary>
    Protected m_arraySngPressureFactor() As Single = {0.00999, 0.0040147, 1.0, 0.010197, 0.10197, 0.0}
    ''' <summary>
    ''' Display format per unit, indexed the same way as the factors.
    ''' </summary>
    Protected m_arrayStrPressureDisplayFormat() As String = {"{0:0.000}", "{0:0.000}", "{0:0}", "{0:0.000}", "{0:0.00}", "{0:0}"}
    ''' <summary>
    ''' Last result of any pressure conversion; each call overwrites it.
    ''' </summary>
    Protected m_objConvertedValue As Object
    Protected m_objActiveObject As cIrrigationTable
    Private Enum RoundingDirection
        Up
        Down
    End Enum
    Protected m_boolIsWeb As Boolean

#End Region
#Region "Constructors-Destructor"

#End Region

#Region "Properties"
    Public Property RePaint() As Boolean
        Get
            Return m_boolRePaint
        End Get
        Set(ByVal value As Boolean)
            m_boolRePaint = value
        End Set
    End Property


    Public Property ListRelaySwitchCardType() As List(Of DalnoMex.SWITCHED_CARD_TYPE)
        Get
            Return m_enumListRelaySwitchCardType
        End Get
        Set(ByVal value As List(Of DalnoMex.SWITCHED_CARD_TYPE))
            ' Null or empty input is ignored, so the list can't be emptied through this setter.
            ' Otherwise the items are copied into the kept list, which the getter returns
            ' directly.
            If value Is Nothing OrElse value.Count = 0 Then
                Exit Property
            End If
            If m_enumListRelaySwitchCardType Is Nothing Then m_enumListRelaySwitchCardType = New List(Of DalnoMex.SWITCHED_CARD_TYPE)
            m_enumListRelaySwitchCardType.Clear()
            For cnt As Integer = 0 To value.Count - 1
                m_enumListRelaySwitchCardType.Add(value(cnt))
            Next
        End Set
    End Property

    Public ReadOnly Property GetRelayLanguageString(ByVal RelayCode As Integer) As String
        Get
            ' Calls the delegate set through SetRelayLanguageGetStringFunction, which must be
            ' assigned first.
            Return _SetRelayLanguageGetStringFunction(RelayCode)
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
        Set(ByVal value As Boolean)
            m_boolArmControllerType = value
        End Set
    End Property
    ''' <summary>
    ''' Backed by m_boolIsWeb; PressureToView reads it to decide whether digital pressure is
    ''' floored.
    ''' </summary>
    Public Property IsTouch() As Boolean
        Get
            Return m_boolIsWeb
        End Get
        Set(ByVal value As Boolean)
            m_boolIsWeb = value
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
    Public Property ZeroPressure() As Single
        Get
            Return m_snlZeroPressure
        End Get
        Set(ByVal Value As Single)
            m_snlZeroPressure = Value
        End Set
    End Property
    Public Property RelayStatus() As DalnoMex.RelayStatus()
        Get
            Return m_enumArrayRelayStatus
        End Get
        Set(ByVal Value As DalnoMex.RelayStatus())
            ' Stores the caller's array itself, so later changes to that array show here.
            m_enumArrayRelayStatus = Value
        End Set
    End Property
    Public Property TemperatureSensors() As List(Of System.Int16)
        Get
            Return m_intArrayTemperatureSensors
        End Get
        Set(ByVal Value As List(Of System.Int16))
            ' Same copy-in rule as ListRelaySwitchCardType: null or empty input leaves the current
            ' sensors in place.
            If Value Is Nothing OrElse Value.Count = 0 Then
                Exit Property
            End If
            If m_intArrayTemperatureSensors Is Nothing Then m_intArrayTemperatureSensors = New List(Of Short)
            m_intArrayTemperatureSensors.Clear()
            For cnt As Integer = 0 To Value.Count - 1
                m_intArrayTemperatureSensors.Add(Value(cnt))
            Next

        End Set
    End Property
    Public Property PressureCardFailed() As DalnoMex.YES_NO

        Get
            Return m_enumPressureCardFailed
        End Get
        Set(ByVal Value As DalnoMex.YES_NO)
            m_enumPressureCardFailed = Value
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
    Public Overridable Property EmergencyCardSlotLocation() As List(Of System.Int32)

        Get
            Return m_intArrayEmergencyCardSlotLocation
        End Get
        Set(ByVal Value As List(Of System.Int32))
            ' Same copy-in rule; null or empty input keeps the current slot locations.
            If Value Is Nothing OrElse Value.Count = 0 Then
                Exit Property
            End If
            If m_intArrayEmergencyCardSlotLocation Is Nothing Then m_intArrayEmergencyCardSlotLocation = New List(Of Integer)
            m_intArrayEmergencyCardSlotLocation.Clear()
            For cnt As Integer = 0 To Value.Count - 1
                m_intArrayEmergencyCardSlotLocation.Add(Value(cnt))
            Next

        End Set
    End Property
    Public Property AnalogOutputs() As Object()
        Get
            Return m_arrayAnalogOutputs
        End Get
        Set(ByVal Value() As Object)
            ' Keeps the caller's array reference rather than a copy.
            m_arrayAnalogOutputs = Value
        End Set
    End Property

    Public Property HumiditySensorsStatus() As DalnoMex.EXIST_STATUS()
        Get
            Return m_arrayEnumHumiditySensorsStatus
        End Get
        Set(ByVal Value() As DalnoMex.EXIST_STATUS)
            ' Keeps the caller's array reference rather than a copy.
            m_arrayEnumHumiditySensorsStatus = Value
        End Set
    End Property

    Public Property NofAnalogInputCards() As Integer
        Get
            Return _NofAnalogInputCards
        End Get
        Set(ByVal value As Integer)
            _NofAnalogInputCards = value
        End Set
    End Property
    Public Property RelaysCardInfo() As List(Of Object)
        Get
            Return _RelaysCardInfo
        End Get
        Set(ByVal Value As List(Of Object))
            ' Same copy-in rule; null or empty input keeps the current card info.
            If Value Is Nothing OrElse Value.Count = 0 Then
                Exit Property
            End If
            If _RelaysCardInfo Is Nothing Then _RelaysCardInfo = New List(Of Object)
            _RelaysCardInfo.Clear()
            For cnt As Integer = 0 To Value.Count - 1
                _RelaysCardInfo.Add(Value(cnt))
            Next
        End Set
    End Property

#End Region

#Region "Public Methods"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
    Public Overrides Function Pressure_Convert(ByVal Pressure As Single, ByVal Zero_Press As Single, ByVal convert As Single) As Object
        Dim factor As Single
        Dim intDisplayFormat As String = "{0:0}"
        ' Fixed scale: a raw value of 890 corresponds to 0.41 times the unit factor. A unit not
        ' listed below leaves the factor at 0.
        Dim NOMINAL_PRESSURE As Integer = 890
        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.KgCm2
                factor = 2.49
                intDisplayFormat = "{0:0.000}"
            Case DalnoMex.PressureUnits.NCm2
                factor = 1.0
                intDisplayFormat = "{0:0.000}"
            Case DalnoMex.PressureUnits.onlyDigitals
                factor = 249.08
                intDisplayFormat = "{0:0}"
            Case DalnoMex.PressureUnits.InchHg
                factor = 2.54
                intDisplayFormat = "{0:0.000}"
            Case DalnoMex.PressureUnits.mmHg
                factor = 25.4
                intDisplayFormat = "{0:0.00}"
        End Select

        ' Mode 1 turns a raw reading into the unit. The reading is clamped between 0 and 1023
        ' minus the zero offset; then 445 in NCm2 gives 445 × 0.41 / 890 × 1 = 0.205.
        If convert = 1 Then
            If Pressure < 0 Then
                Pressure = 0
            ElseIf Pressure > 1023 - Zero_Press Then
                Pressure = 1023 - Zero_Press
            End If

            Pressure_Convert = (Pressure * 0.41 / NOMINAL_PRESSURE) * factor
        ElseIf convert = 2 Then
            Pressure_Convert = Pressure
        Else
            'convert==0
            If Pressure < 0 Then
                ' Any other mode converts a unit value back to raw, with negatives set to 0.
                Pressure = 0
            ElseIf Pressure / factor > 0.41 Then
                Pressure = 0.41 * factor
            End If
            ' 0.205 in NCm2 gives 0.205 / 1 × 890 / 0.41 = 445.
            Pressure_Convert = ((Pressure / factor) * NOMINAL_PRESSURE) / 0.41
        End If
        ' Every mode returns a String formatted for the unit; for example, 445 in NCm2 comes back
        ' as 445.000.
        Pressure_Convert = String.Format(intDisplayFormat, Pressure_Convert)

    End Function

    Public Overridable Function PressureToView(ByVal Pressure As Single) As Object
        ' 100 and 101 are sentinels shown as text. Any other value is scaled and returned as a
        ' number without formatting.
        If Pressure = 100 Then
            Return "- - -"
        ElseIf Pressure = 101 Then
            Return "N/A"
        Else
            ' Digital-unit flooring applies only when IsTouch is set, whereas
            ' RoundedPressureToView floors in every case.
            If IsTouch AndAlso _PressureUnit = DalnoMex.PressureUnits.onlyDigitals Then
                Pressure = Math.Floor(Pressure)
            End If
            ' For example, raw 250 with factor 0.010197 gives 2.54925.
            m_objConvertedValue = Pressure * m_arraySngPressureFactor(CInt(_PressureUnit))
            Return m_objConvertedValue
        End If

    End Function
    Public Overridable Function RadiationToView(ByVal rad As Single) As Object
        ' 10001 and 10000 are sentinels; otherwise the value is in hundredths, so 2550 shows as
        ' 25.5.
        If rad = 10001 Then
            Return "N/A"
        ElseIf rad = 10000 Then
            Return "- - -"
        Else
            Return rad / 100
        End If
    End Function
    Public Overridable Function WindDirToView(ByVal wind_dir As Object) As Object
        ' wind_dir is an Object, compared and divided through late binding. -1 is the sentinel,
        ' and other values are in hundredths.
        If wind_dir = -1 Then
            Return "- - -"
        Else
            Return wind_dir / 100
        End If
    End Function
    Public Function RoundedPressureToView(ByVal Pressure As Single) As Object
        ' Always floors digital pressure, then rounds the scaled value up to three decimals before
        ' applying the unit format.
        If _PressureUnit = DalnoMex.PressureUnits.onlyDigitals Then
            Pressure = Math.Floor(Pressure)
        End If
        m_objConvertedValue = Pressure * m_arraySngPressureFactor(CInt(_PressureUnit))
        Return String.Format(m_arrayStrPressureDisplayFormat(CInt(_PressureUnit)), Round(CSng(m_objConvertedValue), 3, RoundingDirection.Up))
    End Function
    Private Function Round(ByVal value As Single, ByVal precision As Integer, ByVal direction As RoundingDirection) As Single
        ' Rounds in the chosen direction at the given number of decimals: 1.2341 at precision 3
        ' becomes 1234.1, its ceiling 1235, then 1.235, while Down would give 1.234. The Single
        ' result can carry floating-point error.
        value = value * (10 ^ precision) 'shift precision digits to the left
        If direction = RoundingDirection.Up Then
            value = Math.Ceiling(value) 'round always Up
        Else
            value = Math.Floor(value) '...or round always down
        End If
        Return value * (10 ^ (-1 * precision)) 'shift precision digits to the right again and return
    End Function
    Public Overridable Function PressureToViewWithoutNone(ByVal Pressure As Single) As Object
        ' None is replaced on the shared field itself, so later conversions also use NCm2.
        If _PressureUnit = DalnoMex.PressureUnits.None Then _PressureUnit = DalnoMex.PressureUnits.NCm2
        m_objConvertedValue = Pressure * m_arraySngPressureFactor(CInt(_PressureUnit))
        Return String.Format(m_arrayStrPressureDisplayFormat(CInt(_PressureUnit)), m_objConvertedValue)

    End Function

    Public Overridable Function PressureToTransmit(ByVal Pressure As Single) As Object
        ' Inverse of PressureToView's scaling, without sentinels or formatting: 2.54925 / 0.010197
        ' gives back 250.
        m_objConvertedValue = Pressure / m_arraySngPressureFactor(CInt(_PressureUnit))
        Return m_objConvertedValue
    End Function
#End Region

End Class
