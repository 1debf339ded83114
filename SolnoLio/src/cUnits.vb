''' <summary>
''' Converts values between the raw numbers exchanged with tables and controllers and the units a
''' user has chosen. It covers temperature, weight, pressure, capacity, length, wind speed, rain,
''' water and humidity. Each unit choice sits behind a protected property that reads and writes
''' either a TablesPreferencesInitiator held in m_objUnitHolder or a private field, and the public
''' unit properties wrap those. Every conversion reads the current unit through the protected
''' properties at call time, so changing a unit or the holder changes all later results. Most
''' conversions come as a view method and a transmit or reverse method that undo each other's scale.
''' Several keep the result as Single and return it as text, or format it to text and return Single,
''' which rounds along the way.
''' </summary>
Public Class cUnits

    ''' <summary>
    ''' The object whose unit settings the protected properties read and write. It starts as this
    ''' instance and, being protected, can be replaced by a derived class. Only a holder that is a
    ''' TablesPreferencesInitiator changes behaviour; with any other holder the private fields stay
    ''' in use.
    ''' </summary>
    Protected m_objUnitHolder As Object = Me

    ''' <summary>
    ''' Each protected unit property follows the same pattern. When the holder is a
    ''' TablesPreferencesInitiator, get and set go through that holder's public property by late
    ''' binding on Object; otherwise they use the matching private field.
    ''' </summary>
    Protected Property temp_unit() As DalnoMex.TempUnits
        Get
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                Return m_objUnitHolder.TemperatureUnit
            Else
                Return m_temp_unit
            End If
        End Get
        Set(value As DalnoMex.TempUnits)
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                m_objUnitHolder.TemperatureUnit = value
            Else
                m_temp_unit = value
            End If

        End Set
    End Property
    Protected Property weight_unit As DalnoMex.WeightUnits
        Get
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                Return m_objUnitHolder.WeightUnit
            Else
                Return m_weight_unit
            End If
        End Get
        Set(value As DalnoMex.WeightUnits)
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                m_objUnitHolder.WeightUnit = value
            Else
                m_weight_unit = value
            End If
            ' Runs after either branch, so the private weight field is updated even when the value
            ' was forwarded to the holder, while the getter still reads from the holder in that
            ' case.
            m_weight_unit = value
        End Set
    End Property
    Protected Property _PressureUnit As DalnoMex.PressureUnits
        Get
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                Return m_objUnitHolder.PressureUnit
            Else
                Return m_PressureUnit
            End If
        End Get
        Set(value As DalnoMex.PressureUnits)
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                m_objUnitHolder.PressureUnit = value
            Else
                m_PressureUnit = value
            End If
        End Set
    End Property
    Protected Property capacity_unit As DalnoMex.CapcityUnits
        Get
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                Return m_objUnitHolder.CapacityUnit
            Else
                Return m_capacity_unit
            End If
        End Get
        Set(value As DalnoMex.CapcityUnits)
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                m_objUnitHolder.CapacityUnit = value
            Else
                m_capacity_unit = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Overridable, unlike the other unit properties, so a derived class can change where the
    ''' length unit lives. LengthConvert, PsiToView and PsiToTransmit all read it through here.
    ''' </summary>
    Protected Overridable Property length_unit() As DalnoMex.LengthUnits
        Get
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                Return m_objUnitHolder.LengthUnit
            Else
                Return m_length_unit
            End If
        End Get
        Set(value As DalnoMex.LengthUnits)
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                m_objUnitHolder.LengthUnit = value
            Else
                m_length_unit = value
            End If
        End Set
    End Property
    Protected Property speed_unit As DalnoMex.SpeedUnits
        Get
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                Return m_objUnitHolder.SpeedUnit
            Else
                Return m_speed_unit
            End If
        End Get
        Set(value As DalnoMex.SpeedUnits)
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                m_objUnitHolder.SpeedUnit = value
            Else
                m_speed_unit = value
            End If
        End Set
    End Property
    Protected Property rain_unit As DalnoMex.RainUnits
        Get
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                Return m_objUnitHolder.RainUnit
            Else
                Return m_rain_unit
            End If
        End Get
        Set(value As DalnoMex.RainUnits)
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                m_objUnitHolder.RainUnit = value
            Else
                m_rain_unit = value
            End If
        End Set
    End Property
    Protected Property volume_unit As DalnoMex.VolumeUnits
        Get
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                Return m_objUnitHolder.VolumeUnit
            Else
                Return m_volume_unit
            End If
        End Get
        Set(value As DalnoMex.VolumeUnits)
            If TypeOf (m_objUnitHolder) Is TablesPreferencesInitiator Then
                m_objUnitHolder.VolumeUnit = value
            Else
                m_volume_unit = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Local storage used while the holder is not a TablesPreferencesInitiator; each field starts
    ''' at its enum's zero value until set or copied.
    ''' </summary>
    Private m_temp_unit As DalnoMex.TempUnits
    Private m_weight_unit As DalnoMex.WeightUnits
    Private m_PressureUnit As DalnoMex.PressureUnits
    Private m_capacity_unit As DalnoMex.CapcityUnits
    Private m_length_unit As DalnoMex.LengthUnits
    Private m_speed_unit As DalnoMex.SpeedUnits
    Private m_rain_unit As DalnoMex.RainUnits
    Private m_volume_unit As DalnoMex.VolumeUnits

    ''' <summary>
    ''' Added only to kph results in WindSpeedByUnit.
    ''' </summary>
    Private Const SPEED_MIN_RESOLUTION As Double = 0.02

    ''' <summary>
    ''' Reads the public properties of Units, which follow that object's own holder, but writes
    ''' straight into this instance's private fields. The copied values therefore take effect here
    ''' only while this instance's holder is not a TablesPreferencesInitiator.
    ''' </summary>
    Public Sub CopyUnits(Units As cUnits)
        m_temp_unit = Units.TemperatureUnit
        m_weight_unit = Units.WeightUnit
        m_PressureUnit = Units.PressureUnit
        m_capacity_unit = Units.CapacityUnit
        m_length_unit = Units.LengthUnit
        m_speed_unit = Units.SpeedUnit
        m_rain_unit = Units.RainUnit
        m_volume_unit = Units.VolumeUnit
    End Sub

    ''' <summary>
    ''' The public unit properties pass straight through to the protected ones, so callers outside
    ''' the class get the same holder routing.
    ''' </summary>
    Public Property VolumeUnit() As DalnoMex.VolumeUnits
        Get
            Return volume_unit
        End Get
        Set(ByVal Value As DalnoMex.VolumeUnits)
            volume_unit = Value
        End Set
    End Property
    Public Property TemperatureUnit() As DalnoMex.TempUnits
        Get
            Return temp_unit
        End Get
        Set(ByVal Value As DalnoMex.TempUnits)
            temp_unit = Value
        End Set
    End Property
    Public Property WeightUnit() As DalnoMex.WeightUnits
        Get
            Return weight_unit
        End Get
        Set(ByVal Value As DalnoMex.WeightUnits)
            weight_unit = Value
        End Set
    End Property
    Public Property PressureUnit() As DalnoMex.PressureUnits
        Get
            Return _PressureUnit
        End Get
        Set(ByVal Value As DalnoMex.PressureUnits)
            _PressureUnit = Value
        End Set
    End Property
    Public Property CapacityUnit() As DalnoMex.CapcityUnits
        Get
            Return capacity_unit
        End Get
        Set(ByVal Value As DalnoMex.CapcityUnits)
            capacity_unit = Value
        End Set
    End Property
    Public Overridable Property LengthUnit() As DalnoMex.LengthUnits
        Get
            Return length_unit
        End Get
        Set(ByVal Value As DalnoMex.LengthUnits)
            length_unit = Value
        End Set
    End Property
    Public Property SpeedUnit() As DalnoMex.SpeedUnits
        Get
            Return speed_unit
        End Get
        Set(ByVal Value As DalnoMex.SpeedUnits)
            speed_unit = Value
        End Set
    End Property
    Public Property RainUnit() As DalnoMex.RainUnits
        Get
            Return rain_unit
        End Get
        Set(ByVal Value As DalnoMex.RainUnits)
            rain_unit = Value
        End Set
    End Property
    ''' <summary>
    ''' Shows a raw temperature without any scaling by 100. The formula uses the unit's numeric
    ''' value: with value 0 the input comes back unchanged, with value 1 it becomes 1.8 × t + 32, so
    ''' 25 shows as 77. The Single result becomes text by implicit conversion, with no fixed number
    ''' of decimals.
    ''' </summary>
    Public Function TempToView(ByVal temp As Single, Optional ByVal ShowFZero As Boolean = False) As String
        Const INVALID = 10000
        Const UNDEFINED = 10100

        ' With ShowFZero a raw 0 in Fahrenheit is shown as "0" instead of being converted.
        If ShowFZero And temp_unit = DalnoMex.TempUnits.Fahrenheit And temp = 0 Then
            Return "0"
        ElseIf temp = INVALID Then
            Return "- - -"
        ElseIf temp = UNDEFINED Then
            Return "N/A"
        Else
            Dim dummy As Single = (1 + 0.8 * temp_unit) * temp + 32 * temp_unit
            Return dummy
        End If
    End Function

    ''' <summary>
    ''' Like TempToView, but the raw value is in hundredths, so raw 2500 becomes 25 and shows as 77
    ''' at unit value 1. A raw 0 in Fahrenheit is never converted and shows as "32.0" with ShowFZero
    ''' or "0.0" without.
    ''' </summary>
    Public Function TempToViewNew(ByVal temp As Single, Optional ByVal ShowFZero As Boolean = False) As String
        Const INVALID = 10000
        Const UNDEFINED = 10100

        If temp_unit = DalnoMex.TempUnits.Fahrenheit And temp = 0 Then
            If ShowFZero Then
                Return "32.0"
            Else
                Return String.Format("{0:0.0}", 0)
            End If
        ElseIf temp = INVALID Then
            Return "- - -"
        ElseIf temp = UNDEFINED Then
            Return "N/A"
        Else
            ' The sentinel tests above use the undivided value, so raw 10000 and 10100 are the
            ' markers, not 100 and 101.
            temp = temp / 100
            Dim dummy As Single = (1 + 0.8 * temp_unit) * temp + 32 * temp_unit
            Return dummy
        End If
    End Function

    ''' <summary>
    ''' The raw value is not divided by 100, and the result always carries one decimal, e.g. 25 at
    ''' unit value 1 gives "77.0". For a raw Fahrenheit 0 the text is "32.0" with ShowFZero and "32"
    ''' without.
    ''' </summary>
    Public Function TempToViewFormatted(ByVal temp As Single, Optional ByVal ShowFZero As Boolean = False) As String
        Const INVALID = 10000
        Const UNDEFINED = 10100

        If temp_unit = DalnoMex.TempUnits.Fahrenheit And temp = 0 Then
            Return IIf(ShowFZero, "32.0", "32")
        ElseIf temp = INVALID Then
            Return "- - -"
        ElseIf temp = UNDEFINED Then
            Return "N/A"
        Else
            Return String.Format("{0:0.0}", (1 + 0.8 * temp_unit) * temp + 32 * temp_unit)
        End If
    End Function

    ''' <summary>
    ''' Takes the value as Object, so the sentinel comparisons and the division by 100 are
    ''' late-bound and any numeric type can be passed. Unlike the other temperature views it tests
    ''' the Fahrenheit member directly instead of putting the unit's numeric value into a formula.
    ''' Raw 2500 gives "25" in Celsius and "77" in Fahrenheit.
    ''' </summary>
    Public Function TempToView_Int(ByVal temp As Object, Optional ByVal NoStringReturn As Boolean = False) As String
        Const INVALID = 10000
        Const UNDEFINED = 10100

        ' With NoStringReturn the markers become numbers a caller can parse: "-1" for invalid and
        ' "-999" for undefined.
        If temp = INVALID Then
            If NoStringReturn = True Then
                Return "-1"
            Else
                Return "- - -"
            End If

        ElseIf temp = UNDEFINED Then
            If NoStringReturn = True Then
                Return -999 'should return something that is not known/visible for the user
            Else
                Return "N/A"
            End If
        Else
            Dim dummy As Single
            Dim dumdum As Object

            dumdum = temp / 100
            If temp_unit = DalnoMex.TempUnits.Fahrenheit Then
                dummy = (1.8 * dumdum) + 32
                ' Fahrenheit results that are exactly 32 (raw 0) show as 0. Negative results, e.g.
                ' raw -2000 giving -4 F, pass through as in Celsius.
                If dummy = 32 Then dummy = 0
            Else
                dummy = dumdum

            End If

            Return dummy
        End If
    End Function
    ''' <summary>
    ''' TempToView_Int shown with one decimal; the missing and undefined marks pass as they are.
    ''' </summary>
    Public Function TempToView_Int_N1(ByVal temp As Object, Optional ByVal NoStringReturn As Boolean = False) As String
        Dim strValue As String = TempToView_Int(temp, NoStringReturn)
        ' IsNumeric is also true for the "-1" and "-999" markers given by NoStringReturn, so those
        ' come back as "-1.0" and "-999.0". Only "- - -" and "N/A" pass through unchanged.
        If IsNumeric(strValue) Then Return String.Format("{0:0.0}", CSng(strValue))
        Return strValue
    End Function
    ''' <summary>
    ''' Always one decimal. ShowZero drops the 32 offset but keeps the scale, so at unit value 1 an
    ''' input of 10 gives "50.0" normally and "18.0" with ShowZero; at unit value 0 both give
    ''' "10.0".
    ''' </summary>
    Public Function ACTempToView(ByVal temp As Single, Optional ByVal ShowZero As Boolean = False) As String
        Dim zeroValue As Int16 = 32

        If ShowZero = True Then zeroValue = 0
        Return String.Format("{0:0.0}", (((1 + 0.8 * temp_unit) * temp) + (zeroValue * temp_unit)))
    End Function
    ''' <summary>
    ''' Inverse of the TempToView scale and offset, without any ×100: at unit value 1, 77 gives (77
    ''' − 32) / 1.8 = 25. A Fahrenheit 0 is returned as 0 unconverted, matching the view methods
    ''' that show a raw 0 as 0.
    ''' </summary>
    Public Function TempToTransmit(ByVal temp As Single) As Single
        If temp_unit = DalnoMex.TempUnits.Fahrenheit And temp = 0 Then
            Return 0
        End If

        Return (temp - 32 * temp_unit) / (1 + 0.8 * temp_unit)
    End Function
    ''' <summary>
    ''' Differences take only the scale, never the 32 offset. At unit value 1 a difference of 9
    ''' transmits as 5, and DiffToView turns 5 back into 9. DiffToView returns the Single as text
    ''' with no fixed decimals; ACDiffToView gives two decimals.
    ''' </summary>
    Public Function DiffToTransmit(ByVal temp As Single) As Single
        Return temp / (1 + 0.8 * temp_unit)
    End Function
    Public Function DiffToView(ByVal Diff As Single) As String
        Dim dummy As Single = Diff * (1 + 0.8 * temp_unit)
        Return dummy
    End Function
    Public Function ACDiffToView(ByVal Diff As Single) As String
        Return String.Format("{0:0.00}", Diff * (1 + 0.8 * temp_unit))
    End Function
    ''' <summary>
    ''' For a Metric unit, values from the table are multiplied by 2.54 and values going to the
    ''' table are divided, so 10 from the table shows as 25.4. Any other unit passes the value
    ''' through. A direction other than the two handled leaves the function without a Return, giving
    ''' 0.
    ''' </summary>
    Public Function RainConvert(ByVal rain As Short, ByVal data_direction As DalnoMex.DataDirection) As Single
        Select Case data_direction
            Case DalnoMex.DataDirection.FromTable
                If rain_unit = DalnoMex.RainUnits.Metric Then
                    Return rain * 2.54
                Else
                    Return rain
                End If
            Case DalnoMex.DataDirection.ToTable
                If rain_unit = DalnoMex.RainUnits.Metric Then
                    Return rain / 2.54
                Else
                    Return rain
                End If
        End Select
    End Function

    ''' <summary>
    ''' convert_direction 0 turns a shown pressure into a raw value; any other value turns raw into
    ''' shown as mult × P / 912. For example, Kpa raw 733 gives 1.245 × 733 / 912 ≈ 1.0006, which is
    ''' cut to "1.00".
    ''' </summary>
    Public Function PressureConvertHP(ByVal Pressure As Single, ByVal convert_direction As Byte) As String
        Dim dummy As String = ""
        Dim mult As Double
        Dim num_format As String = "#0.00"
        Dim dum As Single
        Dim length As Integer
        'convert_direction =0 from table to view
        'convert_direction =1 from view to table
        'length - trim output to length
        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.Kpa
                mult = 1.245
                num_format = "0.00"
                length = 4
            Case DalnoMex.PressureUnits.KG
                mult = 0.5
                num_format = "0.00"
                length = 4
            Case DalnoMex.PressureUnits.mmWC
                mult = 124.5
                num_format = "0"
                length = -1
            Case DalnoMex.PressureUnits.inchWC
                mult = 1.27
                num_format = "0.00"
                length = 4
            Case DalnoMex.PressureUnits.PSI
                mult = 12.7
                num_format = "0.0"
                length = 3
        End Select
        If convert_direction = 0 Then
            ' The Single result is returned as text with its fraction kept, so 1.00 Kpa gives
            ' about 733.5 rather than a whole number.
            dum = 912 * Pressure / mult + 0.99
            dummy = dum
        Else
            dum = mult * Pressure / 912
            ' Str puts a leading space before positive numbers and writes 0.5 as " .5", hence the
            ' Trim and the "0" added below.
            Dim my_dum As String = Str(dum).Trim
            If length = -1 Then
                dummy = Math.Floor(dum)
            Else
                If my_dum.StartsWith(".") Then
                    my_dum = "0" & my_dum
                End If
                Try
                    ' Keeps the first length characters, which truncates rather than rounds:
                    ' "1.2999" becomes "1.29". If the text is shorter than length, Remove throws
                    ' and Format pads to num_format instead, so "1.5" becomes "1.50".
                    dummy = my_dum.Remove(length, my_dum.Length - length)
                Catch ex As Exception
                    dummy = Format(dum, num_format)
                End Try

            End If

        End If
        Return dummy
    End Function

    ''' <summary>
    ''' Turns a raw AC2000 pressure into text as P × mult / 228, cut toward zero to two decimals and
    ''' then to the unit's character length. In Kpa, raw 100 gives 124.5 / 228 ≈ 0.546, which Fix
    ''' reduces to 0.54 and shows as "0.54". mmWC returns the whole-number floor.
    ''' Pressure_Convert_Transmit_AC2000 reverses the scale.
    ''' </summary>
    Public Function Pressure_Convert_AC2000(ByVal Pressure As Integer) As String
        Dim mult, dum As Single

        Dim num_format As String = "0.00"
        Dim length As Integer

        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.Kpa
                mult = 1.245
                num_format = "0.00"
                length = 4
            Case DalnoMex.PressureUnits.KG
                mult = 0.5
                num_format = "0.00"
                length = 4
            Case DalnoMex.PressureUnits.mmWC
                mult = 124.5
                num_format = "0"
                length = -1
            Case DalnoMex.PressureUnits.inchWC
                mult = 1.27
                num_format = "0.00"
                length = 4
            Case DalnoMex.PressureUnits.PSI
                mult = 12.7
                num_format = "0.0"
                length = 3
        End Select
        dum = Pressure * mult / 228 * 100
        dum = Fix(dum) / 100 'fix makes sure number will be cut back to lower number(unlike int)
        If length = -1 Then
            Return Math.Floor(dum)
        Else
            Dim my_dum As String = Str(dum).Trim
            If my_dum.StartsWith(".") Then
                my_dum = "0" & my_dum
            End If
            Try
                Return my_dum.Remove(length, my_dum.Length - length)
            Catch ex As Exception
                Return Format(dum, num_format)
            End Try

        End If
    End Function
    ''' <summary>
    ''' convert 1 turns a raw reading into the shown unit, convert 2 passes the number through, and
    ''' any other value turns a shown value back into raw. Every result is returned as formatted
    ''' text. Raw 0..890 maps linearly onto 0..0.41 × mult, so in Kpa raw 890 shows as "1.021" and
    ''' 1.021 converts back to about 890.
    ''' </summary>
    Public Overridable Function Pressure_Convert(ByVal Pressure As Single, ByVal Zero_Press As Single, ByVal convert As Single) As Object
        Dim mult As Single
        Dim format As String = "{0:0}"
        Dim dummy As Object

        Dim length As String = "0"

        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.Kpa
                mult = 2.49
                format = "{0:0.000}"
            Case DalnoMex.PressureUnits.KG
                mult = 1.0
                format = "{0:0.000}"
            Case DalnoMex.PressureUnits.mmWC
                mult = 249.08
                format = "{0:0}"
            Case DalnoMex.PressureUnits.inchWC
                mult = 2.54
                format = "{0:0.000}"
            Case DalnoMex.PressureUnits.PSI
                mult = 25.4
                format = "{0:0.00}"
        End Select
        If convert = 1 Then
            If Pressure < 0 Then
                Pressure = 0
            ElseIf Pressure > (1023 - Zero_Press) Then
                Pressure = 1023 - Zero_Press
            End If
            dummy = (Pressure * 0.41 / 890) * mult
        ElseIf convert = 2 Then
            dummy = Pressure
        Else
            ' A shown value is clamped to 0.41 × mult, the shown value of raw 890, which keeps the
            ' raw result within 0..890.
            If Pressure < 0 Then
                Pressure = 0
            ElseIf (Pressure / mult) > 0.41 Then
                Pressure = (0.41 * mult)
            End If
            dummy = (Pressure / mult) * 890 / 0.41
        End If
        ' The raw result of the reverse path goes through the same unit format, so in Kpa it also
        ' carries three decimals.
        dummy = String.Format(format, dummy)
        Return dummy

    End Function
    ''' <summary>
    ''' ToTable turns a raw value into the shown unit as P × 0.5 / 548 × mult. The other direction
    ''' turns a shown value into raw as 0.95 + P × 1096 / mult, caps it at 613 and returns at once.
    ''' In Kpa, 1.245 gives 0.95 + 548 = 548.95, while 2.49 would give 1096.95 and is held at 613.
    ''' </summary>
    Public Function PressureConvert_AC2000PLUS_SE(ByVal pressure As Single, ByVal data_direction As DalnoMex.DataDirection) As Single
        Dim mult As Single
        Dim num_format As String = "0.00"
        Dim length As Integer
        Dim dummy As Single = 0

        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.Kpa
                mult = 2.49
                length = 4
                num_format = "0.00"
            Case DalnoMex.PressureUnits.KG
                mult = 1.0
                length = 4
                num_format = "0.00"
            Case DalnoMex.PressureUnits.mmWC
                mult = 249.08
                length = -1
                num_format = "0"
            Case DalnoMex.PressureUnits.inchWC
                mult = 2.54
                length = 4
                num_format = "0.00"
            Case DalnoMex.PressureUnits.PSI
                mult = 25.4
                length = 3
                num_format = "0.0"
        End Select

        If data_direction = DalnoMex.DataDirection.ToTable Then
            dummy = (pressure * 0.5 / 548) * mult
        Else

            '            v = (Actual pressure * 2* 548) / P.U.multiplyer
            dummy = 0.95 + (pressure * 548 * 2) / mult
            If dummy > 613 Then
                dummy = 613
            End If
            Return dummy
        End If
        ' mmWC is floored. For the other units, Format rounds the shown value to the unit's
        ' decimals and the return converts that text back to Single, so Kpa raw 1096 gives 2.49.
        If length = -1 Then
            Return Math.Floor(dummy)
        Else
            Dim my_dum As String = Str(dummy).Trim

            If my_dum.StartsWith(".") Then
                my_dum = "0" & my_dum
            End If
            Try
                my_dum = Format(dummy, num_format)
            Catch ex As Exception
                my_dum = Format(dummy, num_format)
            End Try
            Return my_dum
        End If

    End Function
    ''' <summary>
    ''' Both arrays are indexed by the pressure unit's numeric value, so their order must follow the
    ''' enum's order, and a value above 5 throws IndexOutOfRangeException. The formatted text is
    ''' converted back to Single on return, which rounds to the entry's decimals; at index 2 the
    ''' multiplier is 1 and the pressure is rounded to a whole number.
    ''' </summary>
    Public Function PressureConvert_NEW_FOR_AC2000(ByVal pressure As Single) As Single
        Dim mult() As Single = {0.00999, 0.0040147, 1, 0.010197, 0.10197, 0}
        Dim format() As String = {"{0:0.000}", "{0:0.00}", "{0:0}", "{0:0.000}", "{0:0.00}", "{0:0}"}
        Dim dummy As Single = 0

        dummy = pressure * mult(_PressureUnit)

        Return String.Format(format(_PressureUnit), dummy)

    End Function
    ''' <summary>
    ''' Divides by the same table entry as PressureConvert_NEW_FOR_AC2000, without rounding, so the
    ''' two tables must stay identical.
    ''' </summary>
    Public Function PressureTransmit_NEW_FOR_AC2000(ByVal pressure As Single) As Single
        Dim mult() As Single = {0.00999, 0.0040147, 1, 0.010197, 0.10197, 0}
        Dim dummy As Single = 0

        dummy = pressure / mult(_PressureUnit)
        Return dummy
    End Function
    ''' <summary>
    ''' Maps raw 0..830 linearly to 0..0.5 × mult and back, clamping the input first on each side.
    ''' mult comes from a five-entry table indexed by the unit's numeric value, so an index above 4
    ''' throws. At index 0 (2.49), raw 830 gives 1.245, 1.245 gives 830, and a shown value above
    ''' 1.245 is held there.
    ''' </summary>
    Public Function PressureConvertArm(ByVal pressure As Single, ByVal data_direction As DalnoMex.DataDirection) As Single
        Dim mult() As Single = {2.49, 1.0, 249.08, 2.54, 25.4}

        Dim dummy As Single = 0

        If data_direction = DalnoMex.DataDirection.ToTable Then
            If pressure < 0 Then
                pressure = 0
            ElseIf pressure > 830 Then
                pressure = 830
            End If
            dummy = (pressure * 0.5 / 830) * mult(_PressureUnit)
        Else

            If pressure < 0 Then
                pressure = 0
            ElseIf pressure / mult(_PressureUnit) > 0.5 Then
                pressure = (0.5 * mult(_PressureUnit))
            End If
            dummy = (pressure / mult(_PressureUnit)) * 830 / 0.5
        End If
        Return dummy
    End Function
    ''' <summary>
    ''' Reverses Pressure_Convert_AC2000's scale as 228 × P / mult and adds 0.5. The Single is
    ''' returned as text with its fraction kept, so 0.54 Kpa gives about 99.4.
    ''' </summary>
    Public Function Pressure_Convert_Transmit_AC2000(ByVal Pressure As Single) As String
        Dim mult As Single
        Dim dummy As String

        Select Case _PressureUnit
            Case DalnoMex.PressureUnits.Kpa
                mult = 1.245
            Case DalnoMex.PressureUnits.KG
                mult = 0.5
            Case DalnoMex.PressureUnits.mmWC
                mult = 124.5
            Case DalnoMex.PressureUnits.inchWC
                mult = 1.27
            Case DalnoMex.PressureUnits.PSI
                mult = 12.7
        End Select
        dummy = 228 * Pressure / mult + 0.5
        Return dummy

    End Function
    ''' <summary>
    ''' For a non-metric unit, ToTable multiplies by 3.281 and FromTable divides. SQURE applies the
    ''' factor twice for areas, so 10 gives 32.81, or about 107.65 with SQURE. A metric unit passes
    ''' the value through, and an unhandled direction returns 0.
    ''' </summary>
    Public Function LengthConvert(ByVal length As Single, ByVal data_direction As DalnoMex.DataDirection, Optional ByVal SQURE As Boolean = False) As Single
        Select Case data_direction
            Case DalnoMex.DataDirection.ToTable
                If length_unit = DalnoMex.LengthUnits.Metric Then
                    Return length
                Else
                    Dim dummy As Single = length * 3.281

                    If SQURE = True Then
                        Return dummy * 3.281
                    Else
                        Return dummy
                    End If
                End If

            Case DalnoMex.DataDirection.FromTable
                If length_unit = DalnoMex.LengthUnits.Metric Then
                    Return length
                Else
                    Dim dummy As Single = length / 3.281

                    If SQURE = True Then
                        Return dummy / 3.281
                    Else
                        Return dummy
                    End If
                End If
        End Select
    End Function
    ''' <summary>
    ''' A water quantity the caller has already scaled, shown with one decimal as
    ''' Utilities.FormattedWaterToView shows it.
    ''' </summary>
    Public Function WaterToView(ByVal Water As Object) As String
        Return DalnoMex.Utilities.FormattedWaterToView(CSng(Water))
    End Function

    ''' <summary>
    ''' Identical to WaterToView; both convert with CSng, which throws for text that is not numeric.
    ''' </summary>
    Public Function WaterToViewWithDecimal(ByVal Water As Object) As String
        Return DalnoMex.Utilities.FormattedWaterToView(CSng(Water))
    End Function

    ''' <summary>
    ''' The grid text of a water quantity back to the value sent to the controller.
    ''' </summary>
    Public Function WaterToTransmit(ByVal Water As Object) As Single
        Return CSng(Water)
    End Function

    ''' <summary>
    ''' Kilo shows three decimals; Pound shows two, with the value multiplied by 2.2026;
    ''' CompleteNumber forces a whole number for either unit. For example, 5 kg shows as "11.01" in
    ''' pounds.
    ''' </summary>
    Public Function WeightToView(ByVal weight As Single, Optional ByVal CompleteNumber As Boolean = False) As String

        Dim format As String = "{0:0.000}"
        If weight_unit = DalnoMex.WeightUnits.Pound Then
            format = "{0:0.00}"
        End If
        If CompleteNumber = True Then
            format = "{0:0}"
        End If
        If weight_unit = DalnoMex.WeightUnits.Kilo Then
            Return String.Format(format, weight)
        Else
            Return String.Format(format, weight * 2.2026)
        End If

    End Function
    ''' <summary>
    ''' Same conversion as WeightToView, but with one decimal for both units, or a whole number with
    ''' CompleteNumber.
    ''' </summary>
    Public Function WeightToViewForHKFeedScale(ByVal weight As Single, Optional ByVal CompleteNumber As Boolean = False) As String

        Dim format As String = "{0:0.0}"
        If weight_unit = DalnoMex.WeightUnits.Pound Then
            format = "{0:0.0}"
        End If
        If CompleteNumber = True Then
            format = "{0:0}"
        End If
        If weight_unit = DalnoMex.WeightUnits.Kilo Then
            Return String.Format(format, weight)
        Else
            Return String.Format(format, weight * 2.2026)
        End If

    End Function
    ''' <summary>
    ''' WeightToViewNoFormat and WeightToTransmit are the unformatted pair: any non-Kilo unit
    ''' multiplies by 2.2026 on the way out and divides on the way in.
    ''' </summary>
    Public Function WeightToViewNoFormat(ByVal weight As Single) As Single
        If weight_unit = DalnoMex.WeightUnits.Kilo Then
            Return (weight)
        Else
            Return (weight * 2.2026)
        End If
    End Function
    Public Function WeightToTransmit(ByVal weight As Single) As Single
        If weight_unit = DalnoMex.WeightUnits.Kilo Then
            Return (weight)
        Else
            Return (weight / 2.2026)
        End If

    End Function
    ''' <summary>
    ''' The direction is the reverse of the current unit. With Kilo selected the input is divided by
    ''' 2.2026 and shown with three decimals, so 2.2026 gives "1.000"; otherwise it is multiplied
    ''' and shown with two. Unit is declared ByRef but is not changed.
    ''' </summary>
    Public Function Convert_KG_LB(ByRef Unit As Single) As Object
        Dim K_L_Convert As Single = 2.2026
        If weight_unit = DalnoMex.WeightUnits.Kilo Then
            Return String.Format("{0:0.000}", Unit / K_L_Convert)
        Else
            Return String.Format("{0:0.00}", Unit * K_L_Convert)
        End If

    End Function
    ''' <summary>
    ''' Each call logs the current capacity unit at XTRA level before converting. Metric passes
    ''' through; any other unit multiplies by 0.588581, so 100 shows as about 58.86.
    ''' CapacityToTransmit divides by the same factor.
    ''' </summary>
    Public Function CapacityToView(ByVal Cap As Single) As Single
        Const M_Cf As Double = 0.588581
        DalnoMex.Utilities.WriteLoggerFile("cUnits", "CapacityToView", DalnoMex.LoggingEditor.LogLevel.XTRA, 0, String.Format("Capacity units: {0}", capacity_unit))
        If capacity_unit = DalnoMex.CapcityUnits.Metric Then
            Return (Cap)
        Else
            Return (Cap * M_Cf)
        End If

    End Function
    Public Function CapacityToTransmit(ByVal Cap As Single) As Single
        Const M_Cf As Double = 0.588581
        DalnoMex.Utilities.WriteLoggerFile("cUnits", "CapacityToTransmit", DalnoMex.LoggingEditor.LogLevel.XTRA, 0, String.Format("Capacity units: {0}", capacity_unit))
        If capacity_unit = DalnoMex.CapcityUnits.Metric Then
            Return (Cap)
        Else
            Return (Cap / M_Cf)
        End If


    End Function
    ''' <summary>
    ''' Chooses by the length unit, not the pressure unit: Inches uses the factor marked psi and any
    ''' other unit the one marked bar, so 100000 becomes about 14.5 or 1.0. PsiToTransmit divides by
    ''' the same factors.
    ''' </summary>
    Public Overridable Function PsiToView(ByVal PSI As Single) As Single
        Dim dummy As Single
        If length_unit = DalnoMex.LengthUnits.Inches Then
            dummy = (PSI * 0.0001450377378) 'psi
        Else
            dummy = (PSI * 0.00001) 'bar
        End If
        dummy = dummy
        Return dummy
    End Function
    Public Overridable Function PsiToTransmit(ByVal PSI As Single) As Single
        If length_unit = DalnoMex.LengthUnits.Inches Then
            Return (PSI / 0.0001450377378) 'psi
        Else
            Return (PSI / 0.00001) 'bar
        End If

    End Function
    ''' <summary>
    ''' Each unit has its own factor and one decimal, and 10 in km shows as "36.0". The exceptions
    ''' are kph, which shows a whole number, and mps, which returns the Single as text without fixed
    ''' decimals. An unlisted unit shows the input with one decimal, and WindSpeedTransmit divides
    ''' by the same factors.
    ''' </summary>
    Public Function WindSpeedView(ByVal Wind As Single) As String
        Dim dummy As String
        Select Case speed_unit
            Case DalnoMex.SpeedUnits.km
                dummy = String.Format("{0:0.0}", Wind * 3.6)
            Case DalnoMex.SpeedUnits.mph
                dummy = String.Format("{0:0.0}", Wind * 2.2369)
            Case DalnoMex.SpeedUnits.mps
                dummy = Wind
            Case DalnoMex.SpeedUnits.knot
                dummy = String.Format("{0:0.0}", Wind * 3.2808)
            Case DalnoMex.SpeedUnits.kph
                dummy = String.Format("{0:0}", Wind * 196.848)
            Case Else
                dummy = String.Format("{0:0.0}", Wind)
        End Select
        Return dummy
    End Function
    Public Function WindSpeedTransmit(ByVal Wind As Single) As Single
        Select Case speed_unit
            Case DalnoMex.SpeedUnits.km
                Return (Wind / 3.6)
            Case DalnoMex.SpeedUnits.mph
                Return (Wind / 2.2369)
            Case DalnoMex.SpeedUnits.mps
                Return (Wind)
            Case DalnoMex.SpeedUnits.knot
                Return (Wind / 3.2808)
            Case DalnoMex.SpeedUnits.kph
                Return (Wind / 196.848)
            Case Else
                Return (Wind)
        End Select
    End Function
    ''' <summary>
    ''' Formats to a whole number in the shown unit and converts that text back to Single, so it
    ''' rounds: 2.9 in km is 10.44 and comes back as 10. An unlisted unit returns the input
    ''' unrounded.
    ''' </summary>
    Public Function WindSpeedValidation(ByVal Wind As Single) As Single
        Select Case speed_unit
            Case DalnoMex.SpeedUnits.km
                Return (String.Format("{0:0}", Wind * 3.6))
            Case DalnoMex.SpeedUnits.mph
                Return (String.Format("{0:0}", Wind * 2.2369))
            Case DalnoMex.SpeedUnits.mps
                Return (String.Format("{0:0}", Wind))
            Case DalnoMex.SpeedUnits.knot
                Return (String.Format("{0:0}", Wind * 3.2808))
            Case DalnoMex.SpeedUnits.kph
                Return (String.Format("{0:0}", Wind * 196.848))
            Case Else
                Return (Wind)
        End Select
    End Function
    ''' <summary>
    ''' Unformatted view conversion. Here mph uses 2.236 rather than WindSpeedView's 2.2369, kph
    ''' adds SPEED_MIN_RESOLUTION, and an unlisted unit returns 0. WindSpeedToUnit goes the other
    ''' way with approximate reciprocals, so 10 mph gives 4.47, and it also returns 0 for an
    ''' unlisted unit.
    ''' </summary>
    Public Function WindSpeedByUnit(ByVal Wind As Single) As Single
        Dim dummy As Single
        Select Case speed_unit
            Case DalnoMex.SpeedUnits.mph
                dummy = Wind * 2.236
            Case DalnoMex.SpeedUnits.km
                dummy = Wind * 3.6
            Case DalnoMex.SpeedUnits.knot
                dummy = Wind * 3.2808
            Case DalnoMex.SpeedUnits.kph
                dummy = Wind * 196.848 + SPEED_MIN_RESOLUTION
            Case DalnoMex.SpeedUnits.mps
                dummy = Wind
        End Select
        Return dummy
    End Function
    Public Function WindSpeedToUnit(ByVal Wind As Single) As Single
        Dim dummy As Single
        Select Case speed_unit
            Case DalnoMex.SpeedUnits.mph
                dummy = Wind * 0.447
            Case DalnoMex.SpeedUnits.km
                dummy = Wind * 0.2777
            Case DalnoMex.SpeedUnits.knot
                dummy = Wind * 0.3048
            Case DalnoMex.SpeedUnits.kph
                dummy = Wind / 196.848
            Case DalnoMex.SpeedUnits.mps
                dummy = Wind
        End Select
        Return dummy
    End Function
    ''' <summary>
    ''' Maps the count to y = 5 × atd / 1024 and evaluates a fifth-degree polynomial in y by
    ''' Horner's rule, starting from the innermost term. For example, atd 0 gives y 0, so the result
    ''' is C5, shown as 114.8.
    ''' </summary>
    Public Function A_D_Temp(ByVal atd As Single) As Single
        ' On Error Resume Next
        Dim dummy As Single
        Dim y As Single

        '*************************************
        'calculates temperature from 12 bit AD converter output
        '*************************************
        Const C0 = -0.2248721909
        Const C1 = 2.9909486759
        Const C2 = -16.6217229506
        Const C3 = 48.5398038616
        Const C4 = -92.1811366151
        Const C5 = 114.761218991

        y = 5 * atd / 1024

        dummy = y * (y * (y * (y * (y * C0 + C1) + C2) + C3) + C4) + C5


        A_D_Temp = dummy

        ' Formatting to one decimal and assigning the text back to the Single function result
        ' rounds the value to one decimal.
        A_D_Temp = String.Format("{0:0.0}", A_D_Temp)
        Return A_D_Temp
    End Function
    ''' <summary>
    ''' Linear: a count of 0 gives −20 and 1024 gives 50.
    ''' </summary>
    Public Function A_D_Temp_AC2000HP(ByVal atd As Single) As Single
        ' On Error Resume Next
        Return (atd * 0.068359375 - 20)
    End Function
    Public Function A_D_Convert_Thai(ByVal Temp As Single, ByVal A_D_multiplier As Single) As Single
        ' On Error Resume Next
        'RETURN TO VIEW FUNCTION
        Dim dummy As Single
        ' Scales by A_D_multiplier and then applies the TempToView unit formula: Temp 250 with
        ' multiplier 10 gives 25, or 77 at unit value 1.
        dummy = (Temp / A_D_multiplier) * (1 + 0.8 * temp_unit) + (32 * temp_unit)

        If Temp = 0 And temp_unit = DalnoMex.TempUnits.Fahrenheit Then
            dummy = 0
        End If

        Return dummy
    End Function
    Public Function A_D_Convert(ByVal Temp As Single, ByVal A_D_multiplier As Single) As Single
        ' On Error Resume Next
        'RETURN TO VIEW FUNCTION
        Dim dummy As Single
        ' No unit conversion here: 350 with multiplier 10 gives 35 − 10 = 25.
        dummy = (Temp / A_D_multiplier) - 10

        Return dummy
    End Function
    ''' <summary>
    ''' Reads a 16-bit unsigned value as a two's-complement signed one. Anything above 32767 has
    ''' 65536 subtracted, so 65535 gives −1 and 40000 gives −25536. Smaller and negative values pass
    ''' unchanged, and 0 returns at once.
    ''' </summary>
    Public Function UnSign_to_Unsign_Int(ByVal sign As Int64) As Integer
        ' On Error Resume Next
        Dim dummy As Integer

        If sign = 0 Then
            Return dummy
        End If


        Dim mod_er As Int64 = 2 ^ 16


        If sign > 2 ^ 15 - 1 Then
            dummy = sign - mod_er
        Else
            dummy = sign
        End If
        Return dummy

    End Function
    ''' <summary>
    ''' Does not round by itself: it adds half a step of 10^−Fraction in the sign's direction, so
    ''' 1.234 with Fraction 2 gives 1.239. Zero gives 0.
    ''' </summary>
    Protected Function RoundNumber(ByVal InputNumber As Double, Optional ByVal Fraction As Integer = 0) As Double
        Dim dummy As Double = InputNumber
        If dummy < 0 Then dummy *= -1

        Dim sign As Integer = sgn(InputNumber)
        Dim MeshDevide As Int64 = 1
        Do While Fraction > 0
            MeshDevide *= 10
            Fraction -= 1
        Loop

        ' The sign was taken before this test, so a positive input below 0.99 / 10^Fraction
        ' becomes exactly half a step: 0.001 with Fraction 2 gives 0.005.
        If dummy < 0.99 / MeshDevide Then InputNumber = 0

        RoundNumber = InputNumber + (sign * 0.5 / MeshDevide)
    End Function

    Private Function sgn(number As Single) As Integer
        If number < 0 Then
            Return -1
        ElseIf number > 0 Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' −1 is the missing-data marker; any other value is rounded to a whole number.
    ''' </summary>
    Public Function HumToView(ByVal HumData As Single) As String
        If HumData = -1 Then Return "- - -"
        Return String.Format("{0:0}", HumData)
    End Function
End Class
