Public Class MainScreen
    Inherits SolnoLio.cAC2000Table

    Protected main_screen As MainScreen_Struct
    Protected m_strControllerTime As String

    ''' <summary>
    ''' main_screen starts as the base struct until InitializeTable picks the subclass for the
    ''' table version.
    ''' </summary>
    Public Sub New()
        ' Command ID 50 identifies this table to the base class.
        m_intTableCommandID = 50
        main_screen = New MainScreen_Struct
    End Sub

    Default Public ReadOnly Property Output(ByVal index As Integer, ByVal primery As Byte) As DalnoMex.RelayStatus
        Get
            Return CType(main_screen.Outputs(index), DalnoMex.RelayStatus)
        End Get
    End Property

    ''' <summary>
    ''' MainScreen_Struct is a class, so this hands out the live object. A caller's changes are
    ''' written back by the next CopyData in the write direction.
    ''' </summary>
    ReadOnly Property g() As MainScreen_Struct
        Get
            Return main_screen
        End Get
    End Property
    ''' <summary>
    ''' Returns 1 below the tunnel level and 2 once vent_level has reached it. For example,
    ''' vent_level 5 with TunnelLevel 4 gives 2. A TunnelLevel of 0 always gives 1.
    ''' </summary>
    ReadOnly Property VentModeMain(ByVal TunnelLevel As Byte) As Integer
        Get
            Dim intCalcVenModeMain As Integer
            intCalcVenModeMain = 1
            If main_screen.vent_level >= TunnelLevel And TunnelLevel > 0 Then
                intCalcVenModeMain = 2
            End If
            Return intCalcVenModeMain
        End Get
    End Property

    ''' <summary>
    ''' The structure under the name the engine (ValbeTix) reads it by; the same
    ''' live object as g.
    ''' </summary>
    ReadOnly Property MainScreen() As MainScreen_Struct
        Get
            Return main_screen
        End Get
    End Property

    ''' <summary>
    ''' VentModeMain at the tunnel level of the controller's preferences, as
    ''' the engine (ValbeTix) shows it.
    ''' </summary>
    ReadOnly Property VentMode() As Integer
        Get
            Dim objPreferences As SolnoLio.AC2000TablesPreferencesInitiatorObj = TryCast(m_objTableInitSet, SolnoLio.AC2000TablesPreferencesInitiatorObj)
            If objPreferences Is Nothing Then Return VentModeMain(0)
            Return VentModeMain(CByte(objPreferences.TunnelLevel))
        End Get
    End Property

    ''' <summary>
    ''' The engine (ValbeTix) reads the main screen through this each cycle. The
    ''' table comes into conv_buf; the result is the message assembly's protocol error, 0
    ''' (NO_ERROR_ACK) when the table came. ReloadProtocolConfig is the engine's own flag.
    ''' </summary>
    Public Function ReadMainScreen(ByVal Primary As Byte, ByVal ReloadProtocolConfig As Boolean) As Integer
        If ReadData(Primary, 0US) Then Return 0
        Return CInt(m_objCommunicationMessageAssembly.GetProtocolError())
    End Function

    Public ReadOnly Property AvrageTemperature() As String
        Get
            Return TempToView_Int(main_screen.inside_temp, False)
        End Get
    End Property

    Public Property Time() As String
        Get
            Return m_strControllerTime
        End Get
        Set(ByVal value As String)
            m_strControllerTime = value
        End Set
    End Property


    ''' <summary>
    ''' Must initialize table data class as new to initialize all new variables
    ''' </summary>
    ''' <param name="TablePreferncesSet"></param>
    ''' <param name="RelatedObjects"></param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base initialization runs first, so m_enumTableVersion is read after the base
        ' class has run with the given preferences. The old struct is replaced here, so any
        ' values it held are discarded.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case m_enumTableVersion
            Case 0 To 2
                main_screen = New MainScreen_Struct
            Case 3
                main_screen = New MainScreen_StructForWindChill
            Case 4
                main_screen = New MainScreen_Version4
            ' Any version above 4 takes the version 5 layout, and CopyData routes it to
            ' CopyDataVer5 in the same way.
            Case Else
                main_screen = New MainScreen_Version5
        End Select
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' These version ranges must match the ones in InitializeTable. Version 3 uses
        ' CopyDataVer only because that routine reads WindChill itself. Every cast in the
        ' version routines depends on InitializeTable having created the matching subclass, or
        ' it throws InvalidCastException.
        Select Case m_enumTableVersion
            Case 0 To 3
                CopyDataVer(data_direction)
            Case 4
                CopyDataVer4(data_direction)
            Case Else
                CopyDataVer5(data_direction)
        End Select
    End Sub
    Public Sub CopyDataVer(ByVal data_direction As DalnoMex.DataDirection)
        ' The conversion starts at offset 1 of conv_buf, and j is reused by every call that
        ' follows. So the order of these calls is the controller's byte layout for versions 0
        ' to 3. Reordering, inserting or removing a field shifts every field after it.
        Dim j As Integer = 1
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.foggers, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.vent_level, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.heater, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.cooling, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.alarm, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.pressure_unit, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.growth_day, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.static_pressure, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.target_pressure, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.inside_temp, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.target, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.heat_temp, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.cool_temp, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.temp_out, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.humidity, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.humidity_out, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.target_humidity, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.daily_feed, data_direction, j, IsBigEndian)
        Dim i As Integer
        ' weight is declared with upper bound 2, so three Shorts are read in index order.
        For i = 0 To main_screen.weight.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.weight(i), data_direction, j, IsBigEndian)
        Next
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.daily_water, data_direction, j, IsBigEndian)
        ' Only version 3 has WindChill here. It is read after daily_water, so it must stay the
        ' last field of this layout.
        If m_enumTableVersion = 3 Then
            DalnoMex.Utilities.ElementConverter(conv_buf, CType(main_screen, MainScreen_StructForWindChill).WindChill, data_direction, j, IsBigEndian)
        End If
    End Sub

    Public Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        Dim j As Integer = 1
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.foggers, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.vent_level, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.heater, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.cooling, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.alarm, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.pressure_unit, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.growth_day, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.static_pressure, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.target_pressure, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.inside_temp, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.target, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.heat_temp, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.cool_temp, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.temp_out, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.humidity, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.humidity_out, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.target_humidity, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.daily_feed, data_direction, j, IsBigEndian)
        Dim i As Integer
        For i = 0 To main_screen.weight.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.weight(i), data_direction, j, IsBigEndian)
        Next
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.daily_water, data_direction, j, IsBigEndian)
        ' These casts need main_screen to be a MainScreen_Version4 or a subclass of it, which
        ' InitializeTable creates for version 4 and above.
        DalnoMex.Utilities.ElementConverter(conv_buf, CType(main_screen, MainScreen_StructForWindChill).WindChill, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, CType(main_screen, MainScreen_Version4).CO2Sensor, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, CType(main_screen, MainScreen_Version4).CO2Target, data_direction, j, IsBigEndian)
    End Sub
    ''' <summary>
    ''' Version 5 moves the three humidity values to follow pressure_unit, ahead of growth_day.
    ''' Each one takes a single byte, where the older layouts give it a Short.
    ''' </summary>
    Public Sub CopyDataVer5(ByVal data_direction As DalnoMex.DataDirection)
        Dim j As Integer = 1
        Dim disposable As Byte
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.foggers, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.vent_level, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.heater, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.cooling, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.alarm, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.pressure_unit, data_direction, j, IsBigEndian)
        ' Each byte passes through the Byte local and is then widened into the Short field.
        ' Converting into the Short field directly would consume a different width from the
        ' buffer.
        disposable = CByte(main_screen.humidity And &HFF)
        DalnoMex.Utilities.ElementConverter(conv_buf, disposable, data_direction, j, IsBigEndian)
        main_screen.humidity = disposable
        disposable = CByte(main_screen.humidity_out And &HFF)
        DalnoMex.Utilities.ElementConverter(conv_buf, disposable, data_direction, j, IsBigEndian)
        main_screen.humidity_out = disposable
        disposable = CByte(main_screen.target_humidity And &HFF)
        DalnoMex.Utilities.ElementConverter(conv_buf, disposable, data_direction, j, IsBigEndian)
        main_screen.target_humidity = disposable
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.growth_day, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.static_pressure, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.target_pressure, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.inside_temp, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.target, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.heat_temp, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.cool_temp, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.temp_out, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.daily_feed, data_direction, j, IsBigEndian)
        Dim i As Integer
        For i = 0 To main_screen.weight.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.weight(i), data_direction, j, IsBigEndian)
        Next
        DalnoMex.Utilities.ElementConverter(conv_buf, main_screen.daily_water, data_direction, j, IsBigEndian)
        ' This tail, from WindChill through the CO2 fields, keeps the version 4 order. The
        ' sensor block follows it, so version 5 extends version 4 after daily_water.
        DalnoMex.Utilities.ElementConverter(conv_buf, CType(main_screen, MainScreen_StructForWindChill).WindChill, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, CType(main_screen, MainScreen_Version4).CO2Sensor, data_direction, j, IsBigEndian)
        DalnoMex.Utilities.ElementConverter(conv_buf, CType(main_screen, MainScreen_Version4).CO2Target, data_direction, j, IsBigEndian)
        ' Six Shorts, one per element of TemperatureSensorsRead, in index order.
        For i = 0 To CType(main_screen, MainScreen_Version5).TemperatureSensorsRead.Length - 1
            DalnoMex.Utilities.ElementConverter(conv_buf, CType(main_screen, MainScreen_Version5).TemperatureSensorsRead(i), data_direction, j, IsBigEndian)
        Next
    End Sub

    ''' <summary>
    ''' The field order below is the declaration order, not the transfer order. The transfer
    ''' order is set only by the CopyDataVer routines.
    ''' </summary>
    Public Class MainScreen_Struct
        Inherits Object
        Public foggers As Byte
        Public vent_level As Byte
        Public heater As Byte
        Public cooling As Byte
        Public alarm As Byte
        Public pressure_unit As Byte

        Public growth_day As Short
        Public static_pressure As Short
        Public target_pressure As Short
        Public inside_temp As Short
        Public target As Short
        Public heat_temp As Short
        Public cool_temp As Short
        Public temp_out As Short
        Public humidity As Short
        Public humidity_out As Short
        Public target_humidity As Short
        Public daily_feed As Short
        ''' <summary>
        ''' The three elements are transferred from index 0 to index 2.
        ''' </summary>
        Public weight(2) As Short 'Version 0
        Public daily_water As UShort 'Version 1
        ''' <summary>
        ''' VBFixedArray(27) describes bounds 0 to 27, which is 28 elements. No CopyData routine
        ''' transfers this array.
        ''' </summary>
        <VBFixedArray(27)> Public Outputs(27) As Byte
    End Class

    Public Class MainScreen_StructForWindChill
        Inherits MainScreen_Struct
        Public WindChill As UShort 'Added on priority changed ver3
    End Class


    Public Class MainScreen_Version4
        Inherits MainScreen_StructForWindChill
        Public CO2Sensor As Short
        Public CO2Target As Short
    End Class

    ''' <summary>
    ''' Each subclass adds only the fields that its version appends, so one field list serves
    ''' every version.
    ''' </summary>
    Public Class MainScreen_Version5 'Fresh Air Project
        Inherits MainScreen_Version4
        Public Const TOTAL_TEMP_SENSOR As Short = 6
        ''' <summary>
        ''' There are six elements, indexes 0 to 5, and the count must stay equal to
        ''' TOTAL_TEMP_SENSOR.
        ''' </summary>
        Public TemperatureSensorsRead(5) As Short 'Version7

        ''' <summary>
        ''' The property has no declared type, so it returns Object. That is a Double in degrees
        ''' for a valid reading and the String "- - -" otherwise. Callers must handle both.
        ''' </summary>
        Public ReadOnly Property TemperatureSensor_1()
            Get
                ' Raw values are hundredths of a degree, so 2350 shows as 23.5. Any value of
                ' 25500 or above is treated as no reading. Negative values pass the check and
                ' are scaled the same way.
                If TemperatureSensorsRead(0) < 25500 Then
                    Return TemperatureSensorsRead(0) / 100
                Else
                    Return "- - -"
                End If
            End Get
        End Property

        Public ReadOnly Property TemperatureSensor_2()
            Get
                If TemperatureSensorsRead(1) < 25500 Then
                    Return TemperatureSensorsRead(1) / 100
                Else
                    Return "- - -"
                End If
            End Get
        End Property

        Public ReadOnly Property TemperatureSensor_3()
            Get
                If TemperatureSensorsRead(2) < 25500 Then
                    Return TemperatureSensorsRead(2) / 100
                Else
                    Return "- - -"
                End If
            End Get
        End Property

        Public ReadOnly Property TemperatureSensor_4()
            Get
                If TemperatureSensorsRead(3) < 25500 Then
                    Return TemperatureSensorsRead(3) / 100
                Else
                    Return "- - -"
                End If
            End Get
        End Property

        Public ReadOnly Property TemperatureSensor_5()
            Get
                If TemperatureSensorsRead(4) < 25500 Then
                    Return TemperatureSensorsRead(4) / 100
                Else
                    Return "- - -"
                End If
            End Get
        End Property

        Public ReadOnly Property TemperatureSensor_6()
            Get
                If TemperatureSensorsRead(5) < 25500 Then
                    Return TemperatureSensorsRead(5) / 100
                Else
                    Return "- - -"
                End If
            End Get
        End Property

    End Class

End Class
