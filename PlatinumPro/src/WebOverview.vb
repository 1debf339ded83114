' WebOverview holds one overview status record plus per-silo inventory, capacity and low-feed
' alarm values, and turns them into display strings. CopyData walks conv_buf from position 1,
' passing each OverviewStatus field to ElementConverter in a fixed order, then hands the same
' index to ReadSiloPart so the silo records follow the status fields. ReadSiloPart rebuilds the
' three silo dictionaries, keyed 1 to N, where N comes from the devices groups manager's "Silo"
' group. The properties only read the status object and those dictionaries, scaling some values
' and showing "- - -" for sentinel readings. The constructor and InitializeTable both replace the
' status object with a fresh, all-zero one.
Imports System.Collections.Generic
Imports DalnoMex
Imports DalnoMex.Utilities
Imports DevicesGroupsManager
Partial Public Class WebOverview
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Read by every status property and filled by CopyData; replaced, not cleared, in the
    ''' constructor and InitializeTable.
    ''' </summary>
    Dim m_objOverviewStatus As OverviewStatus
    ''' <summary>
    ''' Flat record of the overview values; the byte order on the wire is set by the call order in
    ''' CopyData, not by the order of these declarations.
    ''' </summary>
    Public Class OverviewStatus
        Public m_intCurrentLevelCFM As Single        'real4
        Public m_intDailyFeed As Integer
        Public m_intDailyWater As Integer
        Public m_intFeedConsumptionRate As Integer   'uint32
        Public m_intNumOfBirdsInHouse As Integer
        Public m_intInitialBirds As Integer
        Public m_intCFMPercentage As Integer
        Public m_intCO2Level As Short
        Public m_intCO2StartTarget As Short
        Public m_intHumidityTarget As Short
        Public m_intAvgTemperature As Short
        Public m_intTargetTemperature As Short
        Public m_intPressure As Short
        Public m_intTargetPressure As Short
        Public m_intBirdWeight As Short
        Public m_intLowAlarmTemperature As Short
        Public m_intHighAlarmTemperature As Short  'int16 X 10
        Public m_intHumidityHighAlarm As Short
        Public m_intCO2HighAlarm As Short
        Public m_intPressurePREMinVentLowAlarm As Short
        Public m_intPressure_PRETunnelLowAlarm As Short
        Public m_intPressureSTDMinVentLowAlarm As Short
        Public m_intPressureSTDTunnelLowAlarm As Short
        Public m_intPressurePREMinVentHighAlarm As Short
        Public m_intPressurePRETunnelHighAlarm As Short
        Public m_intPressureSTDMinVentHighAlarm As Short
        Public m_intPressureSTDTunnelHighAlarm As Short
        Public m_intDailyHeaters As Short
        Public m_intDailyRadiantLow As Short
        Public m_intDailyRadiantHigh As Short
        Public m_intAvgHumidity As Byte           'uint8
        Public m_intVentilationLevel As Byte    'uint8
        Public m_intBirdsLivability As Short
        Public m_intCycleStatus As Byte         'uint8

        ''' <summary>
        ''' TableVersion is ignored, so the size reported is the same for every version.
        ''' </summary>
        Public Function GetSize(ByVal TableVersion As DalnoMex.TableVersion) As Integer
            Return DalnoMex.Utilities.sizeof(Me)
        End Function
    End Class

    ''' <summary>
    ''' Silo number (1-based) to current inventory; a value of -100 marks a silo whose value or max
    ''' could not be read.
    ''' </summary>
    Public m_IntSiloInventory As New System.Collections.Generic.Dictionary(Of Short, Long)
    ''' <summary>
    ''' Silo number (1-based) to maximum inventory, filled in the same loop as m_IntSiloInventory so
    ''' both hold the same keys.
    ''' </summary>
    Public m_IntSiloMaxInventory As New System.Collections.Generic.Dictionary(Of Short, Integer)
    Public Sub New()
        MyBase.new()
        ' Assigns the table's command ID before the status record is created.
        m_intTableCommandID = 260
        m_objOverviewStatus = New OverviewStatus()
    End Sub

    ''' <summary>
    ''' Returns 0 only while the dictionary is empty; once silos are loaded, a missing key throws
    ''' KeyNotFoundException, and the Long value is narrowed to Integer, which overflows past
    ''' Integer range.
    ''' </summary>
    Public ReadOnly Property Silo_Current_1() As Integer
        Get
            If (m_IntSiloInventory.Count = 0) Then Return 0
            Return m_IntSiloInventory.Item(1)
        End Get
    End Property
    ''' <summary>
    ''' Same rule as Silo_Current_1: 0 when nothing is loaded, otherwise silo 1 must exist.
    ''' </summary>
    Public ReadOnly Property Silo_Max_1() As Integer
        Get
            If m_IntSiloMaxInventory.Count = 0 Then Return 0
            Return m_IntSiloMaxInventory.Item(1)
        End Get
    End Property
    ''' <summary>
    ''' Returns 0 when no low-feed data is held, like Silo_Current and Silo_Max.
    ''' </summary>
    Public ReadOnly Property Silo_LowFeedAlarm_1() As Integer
        Get
            ' Low-feed values are Short, so this widening to Integer cannot overflow.
            If m_IntSiloLowFeedAlarm.Count = 0 Then Return 0
            Return m_IntSiloLowFeedAlarm.Item(1)
        End Get
    End Property
    ''' <summary>
    ''' If fewer than two silos are configured, this getter throws once any silo data has been
    ''' loaded.
    ''' </summary>
    Public ReadOnly Property Silo_Current_2() As Integer
        Get
            If (m_IntSiloInventory.Count = 0) Then Return 0
            Return m_IntSiloInventory.Item(2)
        End Get
    End Property
    Public ReadOnly Property Silo_Max_2() As Integer
        Get
            If m_IntSiloMaxInventory.Count = 0 Then Return 0
            Return m_IntSiloMaxInventory.Item(2)
        End Get
    End Property
    Public ReadOnly Property Silo_LowFeedAlarm_2() As Integer
        Get
            If m_IntSiloLowFeedAlarm.Count = 0 Then Return 0
            Return m_IntSiloLowFeedAlarm.Item(2)
        End Get
    End Property
    ''' <summary>
    ''' Silos 3 and 4 follow the same pattern; with a three-silo group, Silo_Current_4 throws while
    ''' Silo_Current_3 works.
    ''' </summary>
    Public ReadOnly Property Silo_Current_3() As Integer
        Get
            If (m_IntSiloInventory.Count = 0) Then Return 0
            Return m_IntSiloInventory.Item(3)
        End Get
    End Property
    Public ReadOnly Property Silo_Max_3() As Integer
        Get
            If m_IntSiloMaxInventory.Count = 0 Then Return 0
            Return m_IntSiloMaxInventory.Item(3)
        End Get
    End Property
    Public ReadOnly Property Silo_LowFeedAlarm_3() As Integer
        Get
            If m_IntSiloLowFeedAlarm.Count = 0 Then Return 0
            Return m_IntSiloLowFeedAlarm.Item(3)
        End Get
    End Property
    Public ReadOnly Property Silo_Current_4() As Integer
        Get
            If (m_IntSiloInventory.Count = 0) Then Return 0
            Return m_IntSiloInventory.Item(4)
        End Get
    End Property
    Public ReadOnly Property Silo_Max_4() As Integer
        Get
            If m_IntSiloMaxInventory.Count = 0 Then Return 0
            Return m_IntSiloMaxInventory.Item(4)
        End Get
    End Property
    Public ReadOnly Property Silo_LowFeedAlarm_4() As Integer
        Get
            If m_IntSiloLowFeedAlarm.Count = 0 Then Return 0
            Return m_IntSiloLowFeedAlarm.Item(4)
        End Get
    End Property

    ''' <summary>
    ''' Sums every stored silo, not just silos 1 to 4; e.g. readings 500, 300 and -100 give 700,
    ''' because the failure marker is added like a reading.
    ''' </summary>
    Public ReadOnly Property Silo_Current_Total() As Long
        Get
            If m_IntSiloInventory.Count = 0 Then Return 0
            Dim sum As Long = 0
            For Each reading As KeyValuePair(Of Short, Long) In m_IntSiloInventory
                sum += reading.Value
            Next
            Return sum
        End Get
    End Property
    ''' <summary>
    ''' The declared field types are what ElementConverter receives for each low-feed record, so
    ''' they must match that record's layout.
    ''' </summary>
    Protected Structure SiloLowFeed
        Dim Number As Integer
        Dim Value As Short
    End Structure
    ''' <summary>
    ''' SensorID is read from the buffer but never stored; Value and MaxValue go into the inventory
    ''' dictionaries.
    ''' </summary>
    Protected Structure SiloRec
        Dim SensorID As Integer
        Dim Value As Integer
        Dim MaxValue As Integer
    End Structure

    ''' <summary>
    ''' Silo number (1-based) to low-feed alarm value, filled by the second loop in ReadSiloPart.
    ''' </summary>
    Public m_IntSiloLowFeedAlarm As New Dictionary(Of Short, Short)

    ''' <summary>
    ''' The failed-card check comes first, so FailString wins even when the unit is InH20; otherwise
    ''' the raw pressure goes to Pressure_Convert with ZeroPressure.
    ''' </summary>
    Public ReadOnly Property StaticPressure(ByVal PressureCardFailed As Boolean, ByVal ZeroPressure As Single, ByVal FailString As String) As String
        Get
            If PressureCardFailed Then Return FailString
            If _PressureUnit = PressureUnits.InH20 Then Return "- - -"
            Return Pressure_Convert(m_objOverviewStatus.m_intPressure, ZeroPressure, 2)
        End Get
    End Property

    ''' <summary>
    ''' The pressure alarm values are returned raw through implicit Short-to-String conversion, with
    ''' no unit conversion, unlike StaticPressure.
    ''' </summary>
    Public ReadOnly Property PressurePREMinVentLowAlarm() As String
        Get
            Return m_objOverviewStatus.m_intPressurePREMinVentLowAlarm
        End Get
    End Property
    Public ReadOnly Property PressurePRETunnelLowAlarm() As String
        Get
            Return m_objOverviewStatus.m_intPressure_PRETunnelLowAlarm
        End Get
    End Property
    Public ReadOnly Property PressureSTDMinVentLowAlarm() As String
        Get
            Return m_objOverviewStatus.m_intPressureSTDMinVentLowAlarm
        End Get
    End Property
    Public ReadOnly Property PressureSTDTunnelLowAlarm() As String
        Get
            Return m_objOverviewStatus.m_intPressureSTDTunnelLowAlarm
        End Get
    End Property
    Public ReadOnly Property PressurePREMinVentHighAlarm() As String
        Get
            Return m_objOverviewStatus.m_intPressurePREMinVentHighAlarm
        End Get
    End Property
    Public ReadOnly Property PressurePRETunnelHighAlarm() As String
        Get
            Return m_objOverviewStatus.m_intPressurePRETunnelHighAlarm
        End Get
    End Property
    Public ReadOnly Property PressureSTDMinVentHighAlarm() As String
        Get
            Return m_objOverviewStatus.m_intPressureSTDMinVentHighAlarm
        End Get
    End Property
    Public ReadOnly Property PressureSTDTunnelHighAlarm() As String
        Get
            Return m_objOverviewStatus.m_intPressureSTDTunnelHighAlarm
        End Get
    End Property
    ''' <summary>
    ''' The daily heater and radiant counters are also shown as raw numbers.
    ''' </summary>
    Public ReadOnly Property DailyHeaters() As String
        Get
            Return m_objOverviewStatus.m_intDailyHeaters
        End Get
    End Property
    Public ReadOnly Property DailyRadiantLow() As String
        Get
            Return m_objOverviewStatus.m_intDailyRadiantLow
        End Get
    End Property
    Public ReadOnly Property DailyRadiantHigh() As String
        Get
            Return m_objOverviewStatus.m_intDailyRadiantHigh
        End Get
    End Property

    ''' <summary>
    ''' The Byte values for ventilation level and cycle status are converted to text as stored, with
    ''' no lookup of names.
    ''' </summary>
    Public ReadOnly Property VentilationLevel() As String
        Get
            Return m_objOverviewStatus.m_intVentilationLevel
        End Get
    End Property
    Public ReadOnly Property CycleStatus() As String
        Get
            Return m_objOverviewStatus.m_intCycleStatus
        End Get
    End Property
    Public ReadOnly Property DailyFeed() As String
        Get
            ' return in KG feed
            Return Fix(RoundNumber(WeightToViewNoFormat(m_objOverviewStatus.m_intDailyFeed / 10), 0))
        End Get
    End Property
    Public ReadOnly Property DailyWater() As String
        Get
            ' return in Liters
            Return Fix(RoundNumber(m_objOverviewStatus.m_intDailyWater / 10, 0))
        End Get
    End Property
    Public ReadOnly Property HumidityAvg() As String
        Get
            ' 255 is the sentinel for no humidity reading; any other Byte is formatted as a whole
            ' number.
            If m_objOverviewStatus.m_intAvgHumidity = 255 Then Return "- - -"
            Return String.Format("{0:0}", m_objOverviewStatus.m_intAvgHumidity)
        End Get
    End Property
    Public ReadOnly Property FeedConsumptionRate() As String
        Get
            Return m_objOverviewStatus.m_intFeedConsumptionRate
        End Get
    End Property
    Public ReadOnly Property CurrentLevelCFM() As String
        Get
            ' Single is converted with VB's implicit conversion, so the decimal separator follows
            ' the current culture.
            Return m_objOverviewStatus.m_intCurrentLevelCFM
        End Get
    End Property
    Public ReadOnly Property CFMPercentage() As String
        Get
            Return m_objOverviewStatus.m_intCFMPercentage
        End Get
    End Property
    Public ReadOnly Property BirdsLivability() As String
        Get
            Return m_objOverviewStatus.m_intBirdsLivability
        End Get
    End Property

    Public ReadOnly Property LowAlarmTemperature() As String
        Get
            ' Temperatures go through the base class TempToView_Int, so unit handling stays in one
            ' place for the low alarm, average, high alarm and target values.
            Return MyBase.TempToView_Int(m_objOverviewStatus.m_intLowAlarmTemperature, False)
        End Get
    End Property
    Public ReadOnly Property AvgTemperature() As String
        Get
            Return MyBase.TempToView_Int(m_objOverviewStatus.m_intAvgTemperature, False)
        End Get
    End Property
    Public ReadOnly Property HighAlarmTemperature() As String
        Get
            Return MyBase.TempToView_Int(m_objOverviewStatus.m_intHighAlarmTemperature, False)
        End Get
    End Property

    Public ReadOnly Property TargetTemperature() As String
        Get
            Return MyBase.TempToView_Int(m_objOverviewStatus.m_intTargetTemperature, False)
        End Get
    End Property

    Public ReadOnly Property BirdWeight() As String
        Get
            ' Raw weight is divided by 1000 before display conversion, e.g. 2450 becomes 2.45.
            Return MyBase.WeightToViewNoFormat(m_objOverviewStatus.m_intBirdWeight / 1000)
        End Get
    End Property
    Public ReadOnly Property CO2Level() As String
        Get
            ' -1 is the sentinel for a missing CO2 reading.
            If (m_objOverviewStatus.m_intCO2Level = -1) Then Return "- - -"
            Return m_objOverviewStatus.m_intCO2Level
        End Get
    End Property
    Public ReadOnly Property CO2StartTarget() As String
        Get
            If (m_objOverviewStatus.m_intCO2StartTarget = -1) Then Return "- - -"
            Return m_objOverviewStatus.m_intCO2StartTarget
        End Get
    End Property

    ''' <summary>
    ''' The CO2 high alarm is not checked for the -1 sentinel, unlike CO2Level and CO2StartTarget.
    ''' </summary>
    Public ReadOnly Property CO2HighAlarm() As String
        Get
            Return m_objOverviewStatus.m_intCO2HighAlarm
        End Get
    End Property

    Public ReadOnly Property HumidityTarget() As String
        Get
            ' m_intHumidityTarget is a Short, yet 255 is used as its no-value marker, matching
            ' HumidityAvg.
            If m_objOverviewStatus.m_intHumidityTarget = 255 Then Return "- - -"
            Return m_objOverviewStatus.m_intHumidityTarget
        End Get
    End Property
    ''' <summary>
    ''' The humidity alarm and bird counts are returned unscaled.
    ''' </summary>
    Public ReadOnly Property HumidityHighAlarm() As String
        Get
            Return m_objOverviewStatus.m_intHumidityHighAlarm
        End Get
    End Property
    Public ReadOnly Property NumOfBirdsInHouse() As String
        Get
            Return m_objOverviewStatus.m_intNumOfBirdsInHouse
        End Get
    End Property
    Public ReadOnly Property InitialBirds() As String
        Get
            Return m_objOverviewStatus.m_intInitialBirds
        End Get
    End Property
    ''' <summary>
    ''' Unlike StaticPressure, the target pressure is shown raw, with no unit check or zero offset.
    ''' </summary>
    Public ReadOnly Property OverviewTargetPressure() As String
        Get
            Return m_objOverviewStatus.m_intTargetPressure
        End Get
    End Property

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base class is initialised first, so m_objDevicesGroupsManager is used here only
        ' after MyBase.InitializeTable has run.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objDevicesGroupsManager.MaxDevicesInGroup("Silo") ' initialize the list of silos
        ' Discards any status read before re-initialisation; the silo dictionaries are left until
        ' the next ReadSiloPart clears them.
        m_objOverviewStatus = New OverviewStatus()

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Buffer positions start at 1; the same index flows through every call and then into
        ' ReadSiloPart, so inserting, removing or reordering a call shifts every field after it.
        Dim index As Integer = 1
        ElementConverter(conv_buf, m_objOverviewStatus.m_intCurrentLevelCFM, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intDailyFeed, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intDailyWater, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intFeedConsumptionRate, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intNumOfBirdsInHouse, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intInitialBirds, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intCFMPercentage, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intCO2Level, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intCO2StartTarget, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intHumidityTarget, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intAvgTemperature, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intTargetTemperature, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intPressure, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intTargetPressure, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intBirdWeight, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intLowAlarmTemperature, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intHighAlarmTemperature, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intHumidityHighAlarm, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intCO2HighAlarm, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intPressurePREMinVentLowAlarm, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intPressure_PRETunnelLowAlarm, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intPressureSTDMinVentLowAlarm, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intPressureSTDTunnelLowAlarm, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intPressurePREMinVentHighAlarm, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intPressurePRETunnelHighAlarm, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intPressureSTDMinVentHighAlarm, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intPressureSTDTunnelHighAlarm, data_direction, index, IsBigEndian)
        ' BirdsLivability is exchanged here, between the pressure alarms and DailyHeaters, even
        ' though it is declared near the end of OverviewStatus.
        ElementConverter(conv_buf, m_objOverviewStatus.m_intBirdsLivability, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intDailyHeaters, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intDailyRadiantLow, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intDailyRadiantHigh, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intAvgHumidity, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intVentilationLevel, data_direction, index, IsBigEndian)
        ElementConverter(conv_buf, m_objOverviewStatus.m_intCycleStatus, data_direction, index, IsBigEndian)
        ' The silo section starts wherever the status fields left index.
        ReadSiloPart(index)
    End Sub
    ''' <summary>
    ''' Takes index ByRef so the caller's position tracks the silo records read here.
    ''' </summary>
    Protected Sub ReadSiloPart(ByRef index As Integer)
        ' read silo inventory
        m_IntSiloInventory.Clear()
        ' All three dictionaries are cleared before reading, so a failure part way leaves only the
        ' silos read so far.
        m_IntSiloMaxInventory.Clear()
        m_IntSiloLowFeedAlarm.Clear()
        Try
            Dim i As Short
            Dim siloRec As SiloRec
            Dim lowFeedAlarm As SiloLowFeed
            ' The silo count is taken from the group at read time, so the number of records read
            ' must match how many silos the controller sends.
            Dim siloCount As Short = m_objDevicesGroupsManager.MaxDevicesInGroup("Silo") ' initialize the list of silos
            For i = 0 To siloCount - 1
                siloRec = New SiloRec
                ElementConverter(conv_buf, siloRec.SensorID, 1, index, IsBigEndian)
                Try
                    ' If Value or MaxValue fails, Value is forced to -100 and the loop goes on;
                    ' MaxValue keeps 0 or whatever was read before the failure.
                    ElementConverter(conv_buf, siloRec.Value, 1, index, IsBigEndian)
                    ElementConverter(conv_buf, siloRec.MaxValue, 1, index, IsBigEndian)
                Catch ex As Exception
                    siloRec.Value = -100
                End Try
                ' Keys are i + 1, so the first silo is key 1, which the Silo_Current_n properties
                ' rely on.
                m_IntSiloInventory.Add(i + 1, siloRec.Value)
                m_IntSiloMaxInventory.Add(i + 1, siloRec.MaxValue)
            Next
            ' Low-feed records come as a second block after all inventory records, one per silo in
            ' the same order.
            For i = 0 To siloCount - 1
                lowFeedAlarm = New SiloLowFeed
                ' Number is read but not stored; only Value is kept.
                ElementConverter(conv_buf, lowFeedAlarm.Number, 1, index, IsBigEndian)
                ElementConverter(conv_buf, lowFeedAlarm.Value, 1, index, IsBigEndian)
                m_IntSiloLowFeedAlarm.Add(i + 1, lowFeedAlarm.Value)
            Next
        Catch ex As Exception
            ' Any failure in either loop, including a failed SensorID read, is rethrown with the
            ' inner exception's text.
            Throw New Exception("Failed To Read Silo Data:" + vbCrLf + ex.ToString)
        End Try
    End Sub

End Class
