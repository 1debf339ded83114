' Moves a controller's water and feed settings between a device byte buffer, an in-memory
' structure and an editable two-column grid. CopyDataForReceive decodes the buffer into the
' structure, works out the cycle length, the mode and the per-day selection list, and keeps
' snapshots of them. SetRowsAndColsNum and ConvertDataFromStructureToDataTable restore those
' snapshots and lay out the rows: the timing rows, the optional auger rows, the feed cycle row,
' one row per cycle day, then four water-window rows. CheckValidation records each edit and keeps
' the day list current. UpdateStruct reads the grid back by position and rebuilds the day bitmask,
' and CopyDataForTransmit encodes the structure in the same field order. PrepareMDT trims the
' metadata rows to match the mode, and AdvanceFeed leaves out the two auger rows, which moves
' every later row up by two.
Imports DalnoMex
Imports ControllerConfiguration
Imports System.Math
Imports System.Runtime.InteropServices
Public Class Sys_WaterAndFeedMemVer23
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds the values exchanged with the device; CopyDataForReceive fills it, the grid methods
    ''' read and write it, and CopyDataForTransmit encodes it.
    ''' </summary>
    Protected m_structWaterAndFeed As Sys_WaterAndFeed_Struct
    ''' <summary>
    ''' Indexed by the FeedCycleModes value: slot 0 (week cycle) is loaded from FeedWeek and slot 1
    ''' (day cycle) from FeedDays, so m_intSelectedFeedDays(m_enumCycleMode) picks the mask for the
    ''' current mode.
    ''' </summary>
    Protected m_intSelectedFeedDays(1) As Byte '0 select feed day, 1 select feed week
    Protected m_enumCycleMode As FeedCycleModes
    ''' <summary>
    ''' Number of days in the feed cycle, set to FeedCycle + 1 on receive and on transmit; the
    ''' per-day loops run from 1 to this value.
    ''' </summary>
    Protected m_enumCycleDays As CycleDays
    ''' <summary>
    ''' Snapshot of m_enumCycleDays from the last receive, restored by
    ''' ConvertDataFromStructureToDataTable so that a rebuilt grid shows the device values rather
    ''' than pending edits.
    ''' </summary>
    Protected m_enumCopyCycleDays As CycleDays
    ''' <summary>
    ''' One 0 or 1 entry per cycle day, in day order; CheckValidation replaces entries as day rows
    ''' are edited, and UpdateStruct turns them back into a bitmask.
    ''' </summary>
    Protected m_intSelectedDays As New List(Of Integer)
    ''' <summary>
    ''' Snapshot of m_intSelectedDays from the last receive; SetRowsAndColsNum copies it back before
    ''' counting rows.
    ''' </summary>
    Protected m_intCopySelectedDays As New List(Of Integer)
    Protected m_objDownGridProperties As New GridProperties
    Protected m_objMoreGridData As New List(Of GridProperties)
    ''' <summary>
    ''' FeedCycle as last received, written back into the structure when the grid is rebuilt.
    ''' </summary>
    Protected m_intCopyFeedCycle As Byte

    ''' <summary>
    ''' Sets the table command ID to 302 and hides the column headers; the structure and the
    ''' down-grid table stay empty until the first receive.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 302
        _ShowColumnsHeader = False
        m_structWaterAndFeed = New Sys_WaterAndFeed_Struct
        m_objDtForDownGrid = New DataTable

    End Sub
    ''' <summary>
    ''' Fields are declared in the order in which CopyDataForReceive and CopyDataForTransmit walk
    ''' the buffer. The grid uses a different order, showing LineDown1, LineUp1, LineDown2, LineUp2.
    ''' </summary>
    Protected Class Sys_WaterAndFeed_Struct
        Public TargetOffset As Single
        Public TargetFrom As Short
        Public TargetTo As Short
        Public LineDown1 As Short
        Public LineDown2 As Short
        Public LineUp1 As Short
        Public LineUp2 As Short
        Public WaterCycleOn As Short
        Public WaterCycleOff As Short
        Public FeederCycleOn As Short
        Public FeederCycleOff As Short
        Public AugerCycleOn As Short
        Public AugerCycleOff As Short
        ''' <summary>
        ''' SetSelectedCycleMode maps this value to a mode: 0 is daily, 6 is the week cycle, and any
        ''' other value is the day cycle.
        ''' </summary>
        Public FeedCycle As Byte

        Public FeedDays As Byte
        Public FeedWeek As Byte
        ''' <summary>
        ''' Two water windows, index 0 and 1, each with a start in WaterFrom and an end in WaterTo;
        ''' they fill the last four grid rows whenever the mode is not daily.
        ''' </summary>
        Public WaterFrom(1) As Single
        Public WaterTo(1) As Single

    End Class

    ''' <summary>
    ''' Each value is the day count of the cycle and serves as the upper bound of the per-day loops;
    ''' for example, _3_Days gives three day rows.
    ''' </summary>
    Protected Enum CycleDays As Integer
        Daily = 0
        _2_Days = 2
        _3_Days = 3
        _4_Days = 4
        _5_Days = 5
        _6_Days = 6
        Week = 7
    End Enum

    ''' <summary>
    ''' The value also indexes m_intSelectedFeedDays, so WEEK_CYCLE and DAY_CYCLE must stay 0 and 1.
    ''' </summary>
    Protected Enum FeedCycleModes As Integer
        WEEK_CYCLE = 0
        DAY_CYCLE = 1
        DAILY = 2
    End Enum

    Public Property FeedCycle As Byte
        Get
            Return m_structWaterAndFeed.FeedCycle
        End Get
        Set(value As Byte)
            m_structWaterAndFeed.FeedCycle = value
        End Set
    End Property
    Private m_boolIsOtherTableSource As Boolean
    ''' <summary>
    ''' Exposed as Byte over a Boolean field. While it is set, CheckValidation accepts values
    ''' without its range handling, and ConvertDataFromStructureToDataTable clears it.
    ''' </summary>
    Public Property IsOtherTableSource As Byte
        Get
            Return m_boolIsOtherTableSource
        End Get
        Set(value As Byte)
            m_boolIsOtherTableSource = value
        End Set
    End Property
    ''' <summary>
    ''' Refreshes the down-grid properties from m_objDtForDownGrid only when m_enumCycleDays is
    ''' nonzero; while it is 0, as it is before any receive, the object is returned as last filled.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties() As GridProperties
        Get
            If m_enumCycleDays <> CycleDays.Daily Then
                m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
                m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
                m_objDownGridProperties.Data = m_objDtForDownGrid
                m_objDownGridProperties.IsReadOnly = False
                m_objDownGridProperties.MoreGridData = m_objMoreGridData
            End If
            Return m_objDownGridProperties
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub

    ''' <summary>
    ''' Decodes the buffer starting at offset 1. Every call shares startLocation, so the order of
    ''' the calls fixes the buffer layout and must match CopyDataForTransmit field for field.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()

        Dim startLocation As Integer = 1
        ElementConverter(conv_buf, m_structWaterAndFeed.TargetOffset, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.TargetFrom, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.TargetTo, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.LineDown1, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.LineDown2, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.LineUp1, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.LineUp2, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.WaterCycleOn, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.WaterCycleOff, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeederCycleOn, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeederCycleOff, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.AugerCycleOn, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.AugerCycleOff, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedCycle, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedDays, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedWeek, DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)

        ' The two windows are read as both WaterFrom values followed by both WaterTo values, not
        ' as From/To pairs.
        For i = 0 To m_structWaterAndFeed.WaterFrom.Length - 1
            ElementConverter(conv_buf, m_structWaterAndFeed.WaterFrom(i), DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        Next
        For i = 0 To m_structWaterAndFeed.WaterTo.Length - 1
            ElementConverter(conv_buf, m_structWaterAndFeed.WaterTo(i), DataDirection.FromDeviceToGrid, startLocation, IsBigEndian)
        Next

        ' Works out the cycle length from FeedCycle; for example, FeedCycle 2 gives 3 (_3_Days)
        ' and FeedCycle 6 gives 7 (Week).
        m_enumCycleDays = CType(m_structWaterAndFeed.FeedCycle + 1, CycleDays)
        m_enumCopyCycleDays = m_enumCycleDays
        m_boolFeedCycleInCycle = False
        ' Any nonzero FeedCycle marks the feed cycle as active in the shared flag.
        If (m_structWaterAndFeed.FeedCycle > 0) Then
            m_boolFeedCycleInCycle = True
        End If
        ' Loads both masks so SetSelectedCycleMode can pick the one for the mode. It must run
        ' after m_enumCycleDays is set above, because it loops over that many days.
        m_intSelectedFeedDays(0) = m_structWaterAndFeed.FeedWeek
        m_intSelectedFeedDays(1) = m_structWaterAndFeed.FeedDays
        SetSelectedCycleMode()

        ' The snapshots are taken after SetSelectedCycleMode, so they hold the device state and
        ' survive later grid edits.
        m_intCopyFeedCycle = m_structWaterAndFeed.FeedCycle
        m_intCopySelectedDays.Clear()
        m_intCopySelectedDays.AddRange(m_intSelectedDays)

    End Sub

    ''' <summary>
    ''' Encodes the structure in the same order and from the same offset as CopyDataForReceive, so a
    ''' field added to one must be added to the other at the same position.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim startLocation As Integer = 1
        ElementConverter(conv_buf, m_structWaterAndFeed.TargetOffset, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.TargetFrom, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.TargetTo, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.LineDown1, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.LineDown2, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.LineUp1, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.LineUp2, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.WaterCycleOn, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.WaterCycleOff, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeederCycleOn, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeederCycleOff, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.AugerCycleOn, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.AugerCycleOff, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedCycle, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedDays, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedWeek, DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        For i = 0 To m_structWaterAndFeed.WaterFrom.Length - 1
            ElementConverter(conv_buf, m_structWaterAndFeed.WaterFrom(i), DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        Next
        For i = 0 To m_structWaterAndFeed.WaterTo.Length - 1
            ElementConverter(conv_buf, m_structWaterAndFeed.WaterTo(i), DataDirection.FromGridToDevice, startLocation, IsBigEndian)
        Next
        ' Works out the cycle length again from the FeedCycle about to be sent; the snapshot
        ' m_enumCopyCycleDays is left as it was.
        m_enumCycleDays = CType(m_structWaterAndFeed.FeedCycle + 1, CycleDays)


        m_boolFeedCycleInCycle = False
        If (m_structWaterAndFeed.FeedCycle > 0) Then
            m_boolFeedCycleInCycle = True
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the mask for the current mode from the day rows of the last validated table. For
    ''' each day it clears that day's bit and then sets it when the row's value is nonzero, so a
    ''' value of 3 counts as selected. The result goes both to the mode slot and to FeedDays, and
    ''' nothing is done in daily mode.
    ''' </summary>
    Private Sub UpdateCycleFeedDays()

        If m_enumCycleMode <> FeedCycleModes.Daily Then
            Dim daySelected As Integer
            Dim FeedDays As Byte = m_intSelectedFeedDays(m_enumCycleMode)
            ' For these two platinum type values the day rows are read from row 1 onward;
            ' otherwise they are read from row 14 onward.
            If CInt(m_enumPlatinumType) = 1103 Or CInt(m_enumPlatinumType) = 1117 Then

                ' With a 3-day cycle whose rows 1 to 3 hold 1, 0, 1, bits 0 and 2 end up set,
                ' which gives 5 when the mask starts at 0.
                For i As Integer = 1 To m_enumCycleDays
                    daySelected = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(i).Item(1))
                    If daySelected <> 0 Then daySelected = 1
                    FeedDays = FeedDays And Not (1 << (i - 1))
                    FeedDays = FeedDays Or (daySelected << (i - 1))

                Next
            Else
                For i As Integer = 1 To m_enumCycleDays
                    daySelected = CInt(m_objCheckValidationResult.CheckValidationChanges.Rows(i + 13).Item(1))
                    If daySelected <> 0 Then daySelected = 1
                    FeedDays = FeedDays And Not (1 << (i + 13))
                    FeedDays = FeedDays Or (daySelected << (i + 13))
                Next
            End If
            m_intSelectedFeedDays(m_enumCycleMode) = FeedDays
            m_structWaterAndFeed.FeedDays = m_intSelectedFeedDays(m_enumCycleMode)
        End If

    End Sub
    ''' <summary>
    ''' Chooses the mode from FeedCycle, then expands that mode's mask into m_intSelectedDays; in
    ''' daily mode the list stays empty.
    ''' </summary>
    Protected Sub SetSelectedCycleMode()
        Select Case m_structWaterAndFeed.FeedCycle
            Case 0
                m_enumCycleMode = FeedCycleModes.Daily
            Case 6
                m_enumCycleMode = FeedCycleModes.Week_Cycle
            Case Else
                m_enumCycleMode = FeedCycleModes.Day_Cycle

        End Select

        m_intSelectedDays.Clear()
        If m_enumCycleMode <> FeedCycleModes.Daily Then

            Dim daySelected As Integer
            For i As Integer = 1 To m_enumCycleDays
                ' Bit i - 1 of the mask is day i. For example, a mask of 5 (binary 101) on a 3-day
                ' cycle gives 1, 0, 1. The list is cleared above and then filled in day order.
                daySelected = (m_intSelectedFeedDays(m_enumCycleMode) >> (i - 1)) And 1
                m_intSelectedDays.Add(daySelected)
            Next
        End If
    End Sub

    ''' <summary>
    ''' The row count is 14 fixed rows (11 timing rows, 2 auger rows and the feed cycle row), plus
    ''' one row per day entry, plus 4 water-window rows. For example, a 3-day cycle gives 21 rows,
    ''' or 19 when AdvanceFeed drops the auger rows.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        ' Discards any day edits made since the last receive by restoring the snapshot before
        ' counting.
        m_intSelectedDays.Clear()
        m_intSelectedDays.AddRange(m_intCopySelectedDays)
        If m_enumCycleMode <> FeedCycleModes.Daily Then
            m_intTableTotalRows = 14 + m_intSelectedDays.Count + 4
            If AdvanceFeed Then m_intTableTotalRows = m_intTableTotalRows - 2
        Else
            If AdvanceFeed Then
                m_intTableTotalRows = 12
            Else
                m_intTableTotalRows = 14
            End If
        End If
        ' Two columns: the field name in column 0 and the value in column 1.
        m_intTableTotalColumns = 2

    End Sub

    ''' <summary>
    ''' Copies the table into the validation result, resets the result to OK, and takes the field
    ''' name from column 0 of the row, using the part before the first dot. Only the target offset
    ''' gets a range, DiffToView(-10) to DiffToView(0); every other row reports "0" for both limits.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim value As Object = 0
        Dim MaxVal, MinVal As Object
        MaxVal = 0
        MinVal = 0
        m_objNumricMinMaxValue.MaxValue = CStr(MaxVal)
        m_objNumricMinMaxValue.MinValue = CStr(MinVal)
        m_objNumricMinMaxValue.Message = ""
        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Changed_OK
        m_objCheckValidationResult.ErrorMsg = ""
        Dim short_name As String = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)).Split("."c)(0)

        Select Case short_name
            Case "WaterAndFeed_TargetOffset"
                m_objNumricMinMaxValue.MaxValue = DiffToView(0)
                m_objNumricMinMaxValue.MinValue = DiffToView(-10)
        End Select

        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Restores FeedCycle and the cycle length from the receive snapshots, then writes the
    ''' structure into column 1 by row position.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        IsOtherTableSource = False 'Reset so copy is allowed agen
        m_structWaterAndFeed.FeedCycle = m_intCopyFeedCycle
        m_enumCycleDays = m_enumCopyCycleDays
        ' Row that holds the feed cycle value; AdvanceFeed moves it from 13 to 11 because the
        ' auger rows are left out.
        Dim CycleDaysIndex As Integer = 13

        dg_table.set_Item(0, 1, -1, FromNumToTime(m_structWaterAndFeed.TargetFrom))
        dg_table.set_Item(1, 1, -1, FromNumToTime(m_structWaterAndFeed.TargetTo))
        dg_table.set_Item(2, 1, -1, DiffToView(m_structWaterAndFeed.TargetOffset))
        dg_table.set_Item(3, 1, -1, FromNumToTime(m_structWaterAndFeed.LineDown1))
        dg_table.set_Item(4, 1, -1, FromNumToTime(m_structWaterAndFeed.LineUp1))
        dg_table.set_Item(5, 1, -1, FromNumToTime(m_structWaterAndFeed.LineDown2))
        dg_table.set_Item(6, 1, -1, FromNumToTime(m_structWaterAndFeed.LineUp2))
        dg_table.set_Item(7, 1, -1, m_structWaterAndFeed.WaterCycleOn)
        dg_table.set_Item(8, 1, -1, m_structWaterAndFeed.WaterCycleOff)
        dg_table.set_Item(9, 1, -1, m_structWaterAndFeed.FeederCycleOn)
        dg_table.set_Item(10, 1, -1, m_structWaterAndFeed.FeederCycleOff)
        If AdvanceFeed = False Then
            dg_table.set_Item(11, 1, -1, m_structWaterAndFeed.AugerCycleOn)
            dg_table.set_Item(12, 1, -1, m_structWaterAndFeed.AugerCycleOff)
        Else
            CycleDaysIndex -= 2

        End If
        dg_table.set_Item(CycleDaysIndex, 1, -1, m_structWaterAndFeed.FeedCycle)

        ' Day rows follow the feed cycle row. For a 3-day cycle without AdvanceFeed they land at
        ' rows 14, 15 and 16, and CycleDaysIndex ends at 16.
        Select Case m_enumCycleMode
            Case FeedCycleModes.Week_Cycle, FeedCycleModes.Day_Cycle
                For i As Integer = 1 To m_intSelectedDays.Count
                    dg_table.set_Item(CycleDaysIndex + 1, 1, -1, m_intSelectedDays.Item(i - 1))
                    CycleDaysIndex += 1
                Next

            Case FeedCycleModes.Daily

        End Select

        ' The water windows take the next four rows, rows 17 to 20 in that example, which matches
        ' the 21 rows counted by SetRowsAndColsNum.
        If m_enumCycleMode <> FeedCycleModes.Daily Then
            dg_table.set_Item(CycleDaysIndex + 1, 1, -1, String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(0))))
            dg_table.set_Item(CycleDaysIndex + 2, 1, -1, String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(0))))
            dg_table.set_Item(CycleDaysIndex + 3, 1, -1, String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(1))))
            dg_table.set_Item(CycleDaysIndex + 4, 1, -1, String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(1))))
        End If

        ' Runs last so the helper array reflects the table as filled.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Reads by field name rather than by row position, so the AdvanceFeed shift does not affect
    ''' it; the day masks and water windows are not read here.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        m_structWaterAndFeed.TargetFrom = FromTimeToNum(dg_table.GetValueFromGridByName("WaterAndFeed_TargetFrom", 0))
        m_structWaterAndFeed.TargetTo = FromTimeToNum(dg_table.GetValueFromGridByName("WaterAndFeed_TargetTo", 0))
        m_structWaterAndFeed.TargetOffset = DiffToTransmit(dg_table.GetValueFromGridByName("WaterAndFeed_TargetOffset", 0))
        m_structWaterAndFeed.LineDown1 = FromTimeToNum(dg_table.GetValueFromGridByName("WaterAndFeed_Line_1_Down", 0))
        m_structWaterAndFeed.LineUp1 = FromTimeToNum(dg_table.GetValueFromGridByName("WaterAndFeed_Line_1_Up", 0))
        m_structWaterAndFeed.LineDown2 = FromTimeToNum(dg_table.GetValueFromGridByName("WaterAndFeed_Line_2_Down", 0))
        m_structWaterAndFeed.LineUp2 = FromTimeToNum(dg_table.GetValueFromGridByName("WaterAndFeed_Line_2_Up", 0))
        m_structWaterAndFeed.WaterCycleOn = dg_table.GetValueFromGridByName("WaterAndFeed_Water_Cycle_On", 0)
        m_structWaterAndFeed.WaterCycleOff = dg_table.GetValueFromGridByName("WaterAndFeed_Water_Cycle_Off", 0)
        m_structWaterAndFeed.FeederCycleOn = dg_table.GetValueFromGridByName("WaterAndFeed_Feeder_Cycle_On", 0)
        m_structWaterAndFeed.FeederCycleOff = dg_table.GetValueFromGridByName("WaterAndFeed_Feeder_Cycle_Off", 0)
        If AdvanceFeed = False Then
            m_structWaterAndFeed.AugerCycleOn = dg_table.GetValueFromGridByName("WaterAndFeed_Auger_Cycle_On", 0)
            m_structWaterAndFeed.AugerCycleOff = dg_table.GetValueFromGridByName("WaterAndFeed_Auger_Cycle_Off", 0)
        End If
        m_structWaterAndFeed.FeedCycle = dg_table.GetValueFromGridByName("SysPar_WaterFeed_DayCycle", 0)


    End Sub
    ''' <summary>
    ''' Adds a row for each value and writes the value into column 1. Only the timing rows, the
    ''' auger rows when AdvanceFeed is off and the feed cycle row are added; no day or water-window
    ''' rows are added.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
        With dg_table
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, FromNumToTime(m_structWaterAndFeed.TargetFrom))
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, FromNumToTime(m_structWaterAndFeed.TargetTo))
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, DiffToView(m_structWaterAndFeed.TargetOffset))
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, FromNumToTime(m_structWaterAndFeed.LineDown1))
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, FromNumToTime(m_structWaterAndFeed.LineUp1))
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, FromNumToTime(m_structWaterAndFeed.LineDown2))
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, FromNumToTime(m_structWaterAndFeed.LineUp2))
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, m_structWaterAndFeed.WaterCycleOn)
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, m_structWaterAndFeed.WaterCycleOff)
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, m_structWaterAndFeed.FeederCycleOn)
            dg_table.AddRow()
            .set_Item(row_num.increase, 1, -1, m_structWaterAndFeed.FeederCycleOff)

            If AdvanceFeed = False Then
                dg_table.AddRow()
                .set_Item(row_num.increase, 1, -1, m_structWaterAndFeed.AugerCycleOn)
                dg_table.AddRow()
                .set_Item(row_num.increase, 1, -1, m_structWaterAndFeed.AugerCycleOff)
            End If
            dg_table.AddRow()
            ' The FeedCycle property reads the structure, so this row shows whatever FeedCycle the
            ' structure currently holds.
            .set_Item(row_num.increase, 1, -1, FeedCycle)


        End With

    End Sub

    ''' <summary>
    ''' Removes the metadata rows that do not apply to the current mode, so the metadata matches the
    ''' rows the grid lays out; any exception is logged and the function returns False.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try


            If m_enumCycleMode <> FeedCycleModes.Daily Then

                If m_enumCycleMode = FeedCycleModes.Week_Cycle Then
                    ' The "_Day" match also catches SysPar_WaterFeed_DayCycle, so that row is kept
                    ' explicitly; the week rows stay.
                    Dim MdtDayCycleRows = MetadataTable.Select(String.Format("{0} Like '%{1}%'", "FieldName", "_Day")).ToList

                    For Each R In MdtDayCycleRows
                        If R.Item("FieldName") <> "SysPar_WaterFeed_DayCycle" Then MetadataTable.Rows.Remove(R)
                    Next
                Else
                    ' Keeps Day1 to DayN for an N-day cycle; for example, a 3-day cycle removes
                    ' Day4, Day5 and Day6.
                    For i As Integer = m_intSelectedDays.Count + 1 To 6
                        Dim RowToRemove = MetadataTable.Select(String.Format("{0} Like '%{1}%'", "FieldName", "_Day" & i)).FirstOrDefault
                        MetadataTable.Rows.Remove(RowToRemove)
                    Next


                    Dim MdtWeekCycleRows = MetadataTable.Select(String.Format("{0} Like '%{1}%'", "FieldName", "_Week")).ToList
                    For Each R In MdtWeekCycleRows
                        MetadataTable.Rows.Remove(R)
                    Next
                End If

            Else
                ' Daily mode keeps none of the day, week, start or stop rows except the cycle row,
                ' which leaves the 14 or 12 fixed rows counted by SetRowsAndColsNum.
                Dim MdtDayCycleRows = MetadataTable.Select(String.Format("{0} Like '%{1}%'", "FieldName", "_Day")).ToList

                For Each R In MdtDayCycleRows
                    If R.Item("FieldName") <> "SysPar_WaterFeed_DayCycle" Then MetadataTable.Rows.Remove(R)
                Next

                Dim MdtWeekCycleRows = MetadataTable.Select(String.Format("{0} Like '%{1}%'", "FieldName", "_Week")).ToList
                For Each R In MdtWeekCycleRows
                    MetadataTable.Rows.Remove(R)
                Next

                Dim MdtStartRows = MetadataTable.Select(String.Format("{0} Like '%{1}%'", "FieldName", "_Start")).ToList
                For Each R In MdtStartRows
                    MetadataTable.Rows.Remove(R)
                Next

                Dim MdtStopRows = MetadataTable.Select(String.Format("{0} Like '%{1}%'", "FieldName", "_Stop")).ToList
                For Each R In MdtStopRows
                    MetadataTable.Rows.Remove(R)
                Next
            End If


            Return True
        Catch ex As Exception
            WriteErrorToFile("SysWater&Feed", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Rebuilds help_array to the shape of the given table with m_intTableTotalColumns columns, so
    ''' SetRowsAndColsNum must have set the column count first.
    ''' </summary>
    Public Sub RemoveElementFromArray(checkValChanges As DataTable)
        Dim rows, cols As Integer
        ReDim help_array(checkValChanges.Rows.Count - 1, m_intTableTotalColumns - 1)
        For rows = 0 To checkValChanges.Rows.Count - 1
            For cols = 0 To m_intTableTotalColumns - 1
                help_array(rows, cols) = checkValChanges(rows).Item(cols)
            Next
        Next

    End Sub

    ''' <summary>
    ''' Reads the grid back by row position, the reverse of ConvertDataFromStructureToDataTable, so
    ''' both must use the same row layout.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim cycleDay, CycleDayIndex As Integer
        Dim myByte As Byte
        m_structWaterAndFeed.TargetFrom = FromTimeToNum(dg_table(0, 1))
        m_structWaterAndFeed.TargetTo = FromTimeToNum(dg_table(1, 1))
        m_structWaterAndFeed.TargetOffset = DiffToTransmit(dg_table(2, 1))
        m_structWaterAndFeed.LineDown1 = FromTimeToNum(dg_table(3, 1))
        m_structWaterAndFeed.LineUp1 = FromTimeToNum(dg_table(4, 1))
        m_structWaterAndFeed.LineDown2 = FromTimeToNum(dg_table(5, 1))
        m_structWaterAndFeed.LineUp2 = FromTimeToNum(dg_table(6, 1))
        m_structWaterAndFeed.WaterCycleOn = dg_table(7, 1)
        m_structWaterAndFeed.WaterCycleOff = dg_table(8, 1)
        m_structWaterAndFeed.FeederCycleOn = dg_table(9, 1)
        m_structWaterAndFeed.FeederCycleOff = dg_table(10, 1)
        CycleDayIndex = 13
        If AdvanceFeed = False Then
            m_structWaterAndFeed.AugerCycleOn = dg_table(11, 1)
            m_structWaterAndFeed.AugerCycleOff = dg_table(12, 1)
        Else
            CycleDayIndex -= 2

        End If
        m_structWaterAndFeed.FeedCycle = dg_table(CycleDayIndex, 1)

        ' The mode here is the one set at the last receive, not one worked out from the FeedCycle
        ' just read. The mask comes from m_intSelectedDays, which CheckValidation keeps current,
        ' rather than from the day cells.
        Select Case m_enumCycleMode
            Case FeedCycleModes.Week_Cycle
                ' Each selected day adds 2^(day-1) to myByte, which starts at 0; for example,
                ' selections 1, 0, 1 give 1 + 4 = 5.
                For cycleDay = 1 To m_enumCycleDays
                    If m_intSelectedDays(cycleDay - 1) = 1 Then
                        Dim i As Integer = CInt(2 ^ (cycleDay - 1))
                        myByte = myByte + i
                    End If
                Next

                m_structWaterAndFeed.FeedWeek = myByte
                m_intSelectedFeedDays(0) = m_structWaterAndFeed.FeedWeek

            Case FeedCycleModes.Day_Cycle
                For cycleDay = 1 To m_enumCycleDays
                    If m_intSelectedDays(cycleDay - 1) = 1 Then
                        Dim i As Integer = CInt(2 ^ (cycleDay - 1))
                        myByte = myByte + i
                    End If
                Next
                m_structWaterAndFeed.FeedDays = myByte
                m_intSelectedFeedDays(1) = m_structWaterAndFeed.FeedDays

            Case FeedCycleModes.Daily

        End Select

        ' The water windows are always read from the last four rows, whatever the number of day
        ' rows before them.
        If m_enumCycleMode <> FeedCycleModes.Daily Then
            m_structWaterAndFeed.WaterFrom(0) = FromTimeToNum(dg_table(dg_table.TheDataTable.Rows.Count - 4, 1))
            m_structWaterAndFeed.WaterTo(0) = FromTimeToNum(dg_table(dg_table.TheDataTable.Rows.Count - 3, 1))
            m_structWaterAndFeed.WaterFrom(1) = FromTimeToNum(dg_table(dg_table.TheDataTable.Rows.Count - 2, 1))
            m_structWaterAndFeed.WaterTo(1) = FromTimeToNum(dg_table(dg_table.TheDataTable.Rows.Count - 1, 1))
        End If

    End Sub
    ''' <summary>
    ''' Returns a copy of the table as it was before the change, with the new value placed in the
    ''' edited row. The range values set below are only stored in m_objNumricMinMaxValue.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Changed_OK
        m_objCheckValidationResult.ErrorMsg = ""
        ' When the default check fails, the cell is restored from help_array and the copy is
        ' returned.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.Changed_OK Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If
        ' While IsOtherTableSource is set, the value is taken as it is and mirrored into
        ' help_array.
        If IsOtherTableSource Then
            If help_array IsNot Nothing Then
                help_array(row_num, col_num) = value
            End If
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            Return m_objCheckValidationResult
        End If
        Dim short_name As String = CStr(TableDataBeforeChange.Rows(row_num).Item(0)).Split("."c)(0)
        Select Case short_name
            Case "WaterAndFeed_TargetOffset"

                m_objNumricMinMaxValue.MaxValue = DiffToView(0)
                m_objNumricMinMaxValue.MinValue = DiffToView(-10)


            Case "WaterAndFeed_Water_Cycle_On", "WaterAndFeed_Water_Cycle_Off", "WaterAndFeed_Feeder_Cycle_On", "WaterAndFeed_Feeder_Cycle_Off", "WaterAndFeed_Auger_Cycle_On",
                 "WaterAndFeed_Auger_Cycle_Off"
                m_objNumricMinMaxValue.MaxValue = 999
                m_objNumricMinMaxValue.MinValue = 0

                If help_array IsNot Nothing Then
                    help_array(row_num, 1) = value
                End If


            Case "WaterAndFeed_TargetFrom", "WaterAndFeed_TargetTo", "WaterAndFeed_Line_1_Down", "WaterAndFeed_Line_1_Up", "WaterAndFeed_Line_2_Down",
         "WaterAndFeed_Line_2_Up"

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1) = value
            Case "WaterAndFeed_Start1", "WaterAndFeed_Stop1", "WaterAndFeed_Start2", "WaterAndFeed_Stop2"

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1) = value

            Case "WaterAndFeed_Week1", "WaterAndFeed_Week2", "WaterAndFeed_Week3", "WaterAndFeed_Week4", "WaterAndFeed_Week5", "WaterAndFeed_Week6",
                "WaterAndFeed_Week7", "WaterAndFeed_Day1", "WaterAndFeed_Day2", "WaterAndFeed_Day3", "WaterAndFeed_Day4", "WaterAndFeed_Day5",
                "WaterAndFeed_Day6"

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1) = value
                ' Day and week rows start after the 14 fixed rows, or 12 with AdvanceFeed, so row
                ' 15 without AdvanceFeed updates list index 1. The value must convert to Integer.
                Dim numrowsbeforeUpdateFeedDays As Integer = 14
                If AdvanceFeed Then numrowsbeforeUpdateFeedDays -= 2
                m_intSelectedDays.RemoveAt((row_num - numrowsbeforeUpdateFeedDays))
                m_intSelectedDays.Insert((row_num - numrowsbeforeUpdateFeedDays), CInt(value))

            Case Else
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1) = value

        End Select
        ' Runs for every case, so every branch above ends with the value in column 1.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1) = value
        Return m_objCheckValidationResult
    End Function

End Class
