' Holds six table classes, each pairing a controller command ID with a fixed binary record.
' CopyData moves the record between conv_buf and private arrays or structures, and, where it is
' overridden, ConvertDataFromStructureToDataTable lays the values out in a grid. Every field
' passes through ElementConverterA with one shared counter, so the call order in each CopyData is
' the record layout. WebWeight sizes its arrays in InitializeTable, while the heater and SSC
' tables size theirs in the constructor. HK_WaterDosing and HK_PowerMeter rebuild a list of row
' structures on each CopyData, and their grid conversion reads that list by index.
Option Explicit On
Imports DalnoMex
Imports DalnoMex.Utilities
Public Class WebWeight
    Inherits cPlatinumProTable

    Private m_structWeight As structWebWeight
    Private Const NUM_WEIGHT As Integer = 128

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 312
        ' This structure stays unsized, with its arrays Nothing, until InitializeTable replaces
        ' it. CopyData and the grid conversion therefore need InitializeTable to have run first.
        m_structWeight = New structWebWeight()
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_structWeight = New structWebWeight(NUM_WEIGHT)
        struct_size = sizeof(m_structWeight)
        m_intRecordSize = struct_size

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim counter As Integer = 1

        ' The four arrays are stored one after another, 128 values each, so these loop bounds must
        ' stay equal to NUM_WEIGHT.
        For i As Integer = 0 To 127
            ElementConverterA(conv_buf, m_structWeight.Weight1(i), data_direction, counter)
        Next i

        For i As Integer = 0 To 127
            ElementConverterA(conv_buf, m_structWeight.Weight2(i), data_direction, counter)
        Next i

        For i As Integer = 0 To 127
            ElementConverterA(conv_buf, m_structWeight.Weight3(i), data_direction, counter)
        Next i
        For i As Integer = 0 To 127
            ElementConverterA(conv_buf, m_structWeight.Weight4(i), data_direction, counter)
        Next i


    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        ' One grid row with four cells, one cell per weight array.
        m_intTableTotalColumns = 4
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        ' Each cell holds a whole array as comma-joined text, for example values 5, 7 and 9
        ' becoming 5,7,9, with 128 values per cell.
        dg_table(0, 0, -1) = String.Join(",", m_structWeight.Weight1.ToArray())
        dg_table(0, 1, -1) = String.Join(",", m_structWeight.Weight2.ToArray())
        dg_table(0, 2, -1) = String.Join(",", m_structWeight.Weight3.ToArray())
        dg_table(0, 3, -1) = String.Join(",", m_structWeight.Weight4.ToArray())

    End Sub

    Private Structure structWebWeight

        Public Weight1() As Short
        Public Weight2() As Short
        Public Weight3() As Short
        Public Weight4() As Short

        Public Sub New(NumberofWeight As Integer)

            ' ReDim takes the upper bound, so NUM_WEIGHT = 128 gives indexes 0 to 127.
            ReDim Weight1(NumberofWeight - 1)
            ReDim Weight2(NumberofWeight - 1)
            ReDim Weight3(NumberofWeight - 1)
            ReDim Weight4(NumberofWeight - 1)
        End Sub

    End Structure


End Class

Public Class HK_WaterDosing
    Inherits cPlatinumProTable

    Private m_structHK As HK_WaterDosing_Struct
    Private m_listStructHK As New List(Of HK_WaterDosing_Struct)
    ''' <summary>
    ''' Fixed row count: CopyData always builds 14 records, and the data size is 14 times one
    ''' record.
    ''' </summary>
    Private Const NumRow As Integer = 14


    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 318
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableTotalColumns = 4
        m_intTableTotalRows = NumRow
        ' The total data size covers 14 back-to-back records of five fields each.
        m_intTotalTableDataSize = m_intTableTotalRows * sizeof(m_structHK)

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim counter As Integer = 1

        ' The list is cleared and refilled, so after each call it holds one structure per row, in
        ' record order.
        m_listStructHK.Clear()
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' A new structure per row starts every field at zero before the converter fills it.
            m_structHK = New HK_WaterDosing_Struct

            ' This is the same five-field record as HK_DosingPump, but stored as one structure per
            ' row instead of interleaved arrays. Dummy takes its place in the record and is never
            ' shown.
            ElementConverterA(conv_buf, m_structHK.AdditiveNum, data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.Dummy, data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.TotalWorkingTime, data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.WaterVolume, data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.DosingVolume, data_direction, counter)
            m_listStructHK.Add(m_structHK)
        Next i

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        For RowCounter As Integer = 0 To m_intTableTotalRows - 1
            ' Reads the list CopyData built, so CopyData must have run with the same row count, or
            ' the index goes past the end of the list.
            m_structHK = CType(m_listStructHK(RowCounter), HK_WaterDosing_Struct)
            dg_table.AddData("AdditiveName" & CStr(m_structHK.AdditiveNum), RowCounter, 0)
            dg_table.AddData(Utilities.FromNumToTimesecNew(m_structHK.TotalWorkingTime), RowCounter, 1)
            dg_table.AddData(WaterToViewWithDecimal(m_structHK.WaterVolume), RowCounter, 2)
            dg_table.AddData(WaterToViewWithDecimal(m_structHK.DosingVolume), RowCounter, 3)
        Next RowCounter

    End Sub

    Private Structure HK_WaterDosing_Struct

        Public AdditiveNum As Short
        Public Dummy As Short
        Public TotalWorkingTime As Integer
        Public WaterVolume As Single
        Public DosingVolume As Single

    End Structure

End Class

Public Class HK_HeathersWorkingTime
    Inherits cPlatinumProTable

    Private m_structHeathers As structHeathers
    ''' <summary>
    ''' Sizes of the heater and radiant arrays. The CopyData loops hard-code the same bounds.
    ''' </summary>
    Private Const HeathersDuration As Integer = 16
    Private Const RadiantsDuration As Integer = 24

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 320
        ' The argument is ignored; the constructor only sizes the arrays to 16, 24 and 24, so the
        ' record is 64 UInteger values in a row.
        m_structHeathers = New structHeathers(0)
        struct_size = sizeof(m_structHeathers)
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim counter As Integer = 1

        ' Record order is all 16 heater durations, then 24 radiant low, then 24 radiant high.
        ' These bounds must match HeathersDuration and RadiantsDuration.
        For i As Integer = 0 To 15

            ElementConverterA(conv_buf, m_structHeathers.HeatDuration(i), data_direction, counter)

        Next i

        For i As Integer = 0 To 23

            ElementConverterA(conv_buf, m_structHeathers.RadiantLowDuration(i), data_direction, counter)

        Next i
        For i As Integer = 0 To 23

            ElementConverterA(conv_buf, m_structHeathers.RadiantHighDuration(i), data_direction, counter)

        Next i

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 1

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        ' One row of three cells, each holding an array joined with commas: 16, 24 and 24 values.
        dg_table(0, 0, -1) = String.Join(",", m_structHeathers.HeatDuration.ToArray())
        dg_table(0, 1, -1) = String.Join(",", m_structHeathers.RadiantLowDuration.ToArray())
        dg_table(0, 2, -1) = String.Join(",", m_structHeathers.RadiantHighDuration.ToArray())
    End Sub

    Private Structure structHeathers

        Public HeatDuration() As UInteger
        Public RadiantLowDuration() As UInteger
        Public RadiantHighDuration() As UInteger


        Public Sub New(Dummy As UInteger)
            ReDim HeatDuration(HeathersDuration - 1)
            ReDim RadiantLowDuration(RadiantsDuration - 1)
            ReDim RadiantHighDuration(RadiantsDuration - 1)
        End Sub

    End Structure


End Class

Public Class HK_SSC
    Inherits cPlatinumProTable

    Private m_structSSC As structSSC
    Private Const SSC_TOTAL_CARDS As Integer = 10

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 326
        ' The Dummy argument is ignored; it lets the structure have a constructor that sizes SSC
        ' to 10 cards.
        m_structSSC = New structSSC(0)
        struct_size = sizeof(m_structSSC)
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim counter As Integer = 1
        ' Ten UShort values, one per card, in card order.
        For i As Integer = 0 To 9
            ElementConverterA(conv_buf, m_structSSC.SSC(i), data_direction, counter)
        Next i

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = SSC_TOTAL_CARDS
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        ' Column 0 is the 1-based card number and column 1 the raw value, so card index 0 shows in
        ' row 0 with number 1.
        For RowCounter As Integer = 0 To SSC_TOTAL_CARDS - 1
            dg_table(RowCounter, 0, -1) = RowCounter + 1
            dg_table(RowCounter, 1, -1) = m_structSSC.SSC(RowCounter)
        Next RowCounter

    End Sub

    Private Structure structSSC

        Public SSC() As UShort

        Public Sub New(Dummy As UShort)
            ReDim SSC(SSC_TOTAL_CARDS - 1)
        End Sub

    End Structure


End Class

Public Class SSCPowerConsumption
    Inherits cPlatinumProTable

    Private m_structSSC As structSSC
    Private Const SSC_TOTAL_CARDS As Integer = 10

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 325
        ' Same ten-card layout as HK_SSC under command 325, but each value is a Single.
        m_structSSC = New structSSC(0)
        struct_size = sizeof(m_structSSC)
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim counter As Integer = 1
        For i As Integer = 0 To 9
            ElementConverterA(conv_buf, m_structSSC.SSC(i), data_direction, counter)
        Next i

    End Sub

    Private Structure structSSC

        Public SSC() As Single

        Public Sub New(Dummy As Single)
            ReDim SSC(SSC_TOTAL_CARDS - 1)
        End Sub

    End Structure

End Class
Public Class HK_PowerMeter
    Inherits cPlatinumProTable

    ' Consumption shows whole units with the fraction dropped, as HistoryPowerConsumption shows it.
    Private Function ConsumptionToView(ByVal Consumption As Single) As String
        ' Math.Truncate cuts toward zero, so 12.9 shows 12 and -3.7 shows -3.
        Return Math.Truncate(Consumption).ToString()
    End Function

    Private m_structHK As HK_PowerMeter_Struct
    Private Const POWER_METER_TOTAL_CARDS As Integer = 5

    ''' <summary>
    ''' Filled by CopyData with one structure per card and read by index in the grid conversion.
    ''' </summary>
    Private m_listStructHK As New List(Of HK_PowerMeter_Struct)

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 334
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableTotalColumns = 6
        m_intTableTotalRows = POWER_METER_TOTAL_CARDS
        ' The data size is forced to at least 1, so it is never zero even if sizeof reports 0 for
        ' the record.
        m_intTotalTableDataSize = m_intTableTotalRows * sizeof(m_structHK)
        If m_intTotalTableDataSize = 0 Then
            m_intTotalTableDataSize = 1
        End If

        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim counter As Integer = 1

        Dim InstantPowerCons As Single
        Dim BaseFlockEnergyCons As Single
        Dim FlockEnergyCons As Single

        Dim BaseDailyEnergyCons As Single
        Dim DailyEnergyCons As Single


        m_listStructHK.Clear()
        ' Each row is read as five Singles into locals, in record order: instant power, base
        ' flock, flock, base daily, daily. The locals are then copied into a new structure that is
        ' added to the cleared list.
        For i As Integer = 0 To m_intTableTotalRows - 1

            m_structHK = New HK_PowerMeter_Struct

            ElementConverterA(conv_buf, InstantPowerCons, data_direction, counter)
            ElementConverterA(conv_buf, BaseFlockEnergyCons, data_direction, counter)
            ElementConverterA(conv_buf, FlockEnergyCons, data_direction, counter)
            ElementConverterA(conv_buf, BaseDailyEnergyCons, data_direction, counter)
            ElementConverterA(conv_buf, DailyEnergyCons, data_direction, counter)
            m_structHK.InstantPowerCons = InstantPowerCons
            m_structHK.BaseFlockEnergyCons = BaseFlockEnergyCons
            m_structHK.FlockEnergyCons = FlockEnergyCons
            m_structHK.BaseDailyEnergyCons = BaseDailyEnergyCons
            m_structHK.DailyEnergyCons = DailyEnergyCons
            m_listStructHK.Add(m_structHK)

        Next i

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        ' Needs CopyData to have filled all five list entries. The grid columns order the values
        ' differently from the record, putting base daily and daily before base flock and flock,
        ' so a layout change must be made in both methods.
        For RowCounter As Integer = 0 To POWER_METER_TOTAL_CARDS - 1
            dg_table(RowCounter, 0, -1) = RowCounter + 1
            dg_table(RowCounter, 1, -1) = ConsumptionToView(m_listStructHK(RowCounter).InstantPowerCons)
            dg_table(RowCounter, 2, -1) = ConsumptionToView(m_listStructHK(RowCounter).BaseDailyEnergyCons)
            dg_table(RowCounter, 3, -1) = ConsumptionToView(m_listStructHK(RowCounter).DailyEnergyCons)
            dg_table(RowCounter, 4, -1) = ConsumptionToView(m_listStructHK(RowCounter).BaseFlockEnergyCons)
            dg_table(RowCounter, 5, -1) = ConsumptionToView(m_listStructHK(RowCounter).FlockEnergyCons)
        Next RowCounter

    End Sub

    Private Structure HK_PowerMeter_Struct

        Public InstantPowerCons As Single
        Public BaseFlockEnergyCons As Single
        Public FlockEnergyCons As Single
        Public BaseDailyEnergyCons As Single
        Public DailyEnergyCons As Single

    End Structure

End Class
