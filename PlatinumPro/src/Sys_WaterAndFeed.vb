' Moves one water-and-feed record for a controller between a byte buffer, a struct and a
' two-column grid. CopyDataForReceive unpacks the buffer and derives the cycle length and mode
' from FeedCycle. It then expands the active day mask into per-day 0/1 flags and snapshots them.
' SetRowsAndColsNum, PrepareMDT and ConvertDataFromStructureToDataTable size, filter and fill the
' grid from those snapshots. CheckValidation handles each cell edit, rebuilding the day rows when
' the cycle length changes and repacking the flags into the mask through UpdateCycleFeedDays.
' UpdateStruct reads the grid back before CopyDataForTransmit writes the struct out in the order
' it was read.
Imports DalnoMex
Public Class Sys_WaterAndFeed
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Declared as Object, so every field access below is late bound and resolved at run time
    ''' against the Sys_WaterAndFeed_Struct instance created in the constructor.
    ''' </summary>
    Protected m_structWaterAndFeed As Object
    ''' <summary>
    ''' Two day masks, one bit per cycle day: slot 0 holds FeedWeek and slot 1 holds FeedDays. The
    ''' slots are indexed by the numeric value of m_enumCycleMode, so WEEK_CYCLE (0) selects the
    ''' week mask and DAY_CYCLE (1) the day mask; DAILY (2) is always guarded out before indexing.
    ''' </summary>
    Protected m_intSelectedFeedDays As Byte() = New Byte(1) {}
    Protected m_enumCycleMode As FeedCycleModes
    ''' <summary>
    ''' Number of days in the current cycle, always set as FeedCycle + 1, so FeedCycle 2 gives 3
    ''' days and FeedCycle 6 gives 7.
    ''' </summary>
    Protected m_enumCycleDays As CycleDays
    ''' <summary>
    ''' Snapshot of the cycle length taken at receive time; ConvertDataFromStructureToDataTable
    ''' restores m_enumCycleDays from it, discarding lengths set by unsaved edits.
    ''' </summary>
    Protected m_enumCopyCycleDays As CycleDays
    ''' <summary>
    ''' One 0/1 entry per cycle day, unpacked from the active mask, with bit 0 first.
    ''' </summary>
    Protected m_intSelectedDays As List(Of Integer)
    ''' <summary>
    ''' Receive-time copy of m_intSelectedDays that SetRowsAndColsNum restores before sizing the
    ''' grid.
    ''' </summary>
    Protected m_intCopySelectedDays As List(Of Integer)
    Protected m_objDownGridProperties As GridProperties
    Protected m_objMoreGridData As List(Of GridProperties)
    Protected m_intCopyFeedCycle As Byte
    ''' <summary>
    ''' Set through IsOtherTableSource; when true, CheckValidation accepts edits as typed without
    ''' day-cycle handling.
    ''' </summary>
    Private m_boolIsOtherTableSource As Boolean
    ''' <summary>
    ''' Values are day counts to compare with m_enumCycleDays; CheckValidation subtracts 1 from them
    ''' to compare with the raw FeedCycle text.
    ''' </summary>
    Protected Enum CycleDays
        Daily = 0
        _2_Days = 2
        _3_Days = 3
        _4_Days = 4
        _5_Days = 5
        _6_Days = 6
        Week = 7
    End Enum
    ''' <summary>
    ''' WEEK_CYCLE and DAY_CYCLE double as indexes into m_intSelectedFeedDays, so their values 0 and
    ''' 1 must not change.
    ''' </summary>
    Protected Enum FeedCycleModes
        WEEK_CYCLE = 0
        DAY_CYCLE = 1
        DAILY = 2
    End Enum
    ''' <summary>
    ''' Field declaration order matches the order the two Copy methods read and write the buffer:
    ''' four bytes, then WaterFrom(0..1), then WaterTo(0..1).
    ''' </summary>
    Protected Class Sys_WaterAndFeed_Struct
        Public FeedCycle As Byte
        Public FeedDays As Byte
        Public FeedWeek As Byte
        Public Quantity As Byte
        Public WaterFrom() As Single = New Single(1) {}
        Public WaterTo() As Single = New Single(1) {}
    End Class
    Public Sub New()
        MyBase.New()
        ' Command identifier of this table, passed on through the inherited field.
        Me.m_intTableCommandID = 135
        Me._ShowColumnsHeader = False ' For Display Option when create the grid
        m_structWaterAndFeed = New Sys_WaterAndFeed_Struct
        m_objDtForDownGrid = New DataTable
        m_intSelectedDays = New List(Of Integer)
        m_intCopySelectedDays = New List(Of Integer)
        m_objDownGridProperties = New GridProperties
        m_objMoreGridData = New List(Of GridProperties)
    End Sub

    Public Property FeedCycle() As Byte
        Get
            Return m_structWaterAndFeed.FeedCycle
        End Get
        Set(value As Byte)
            m_structWaterAndFeed.FeedCycle = value
        End Set
    End Property
    Public Property Quantity() As Byte
        Get
            Return m_structWaterAndFeed.Quantity
        End Get
        Set(value As Byte)
            m_structWaterAndFeed.Quantity = value
        End Set
    End Property
    ''' <summary>
    ''' Exposed as Byte but stored as Boolean, so any nonzero value set here reads back as set and
    ''' passes the If test in CheckValidation.
    ''' </summary>
    Public Property IsOtherTableSource() As Byte
        Get
            Return m_boolIsOtherTableSource
        End Get
        Set(value As Byte)
            m_boolIsOtherTableSource = value
        End Set
    End Property
    Public Overrides ReadOnly Property DownGridProperties As GridProperties
        Get
            ' After CopyDataForReceive m_enumCycleDays is at least 1, so it equals Daily (0) only
            ' before the first receive; the properties are then returned without being refreshed
            ' from the down-grid table.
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


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub


    Protected Overrides Sub CopyDataForReceive()
        ' Reading starts at buffer offset 1, and the same index variable is handed to each
        ' ElementConverter call in turn. The field order here is therefore the record layout, and
        ' it must stay identical to CopyDataForTransmit.
        Dim index As Integer = 1
        Dim x As Object
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedCycle, DataDirection.FromByteArrayToElement, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedDays, DataDirection.FromByteArrayToElement, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedWeek, DataDirection.FromByteArrayToElement, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.Quantity, DataDirection.FromByteArrayToElement, index, MyBase.IsBigEndian)

        For x = 0 To m_structWaterAndFeed.WaterFrom.Length - 1
            ElementConverter(conv_buf, m_structWaterAndFeed.WaterFrom(x), DataDirection.FromByteArrayToElement, index, MyBase.IsBigEndian)
        Next
        For x = 0 To m_structWaterAndFeed.WaterTo.Length - 1
            ElementConverter(conv_buf, m_structWaterAndFeed.WaterTo(x), DataDirection.FromByteArrayToElement, index, MyBase.IsBigEndian)
        Next

        ' Cycle length is one more than FeedCycle: 0 gives 1 day, 1 to 5 give 2 to 6 days, and 6
        ' gives 7.
        m_enumCycleDays = m_structWaterAndFeed.FeedCycle + 1
        m_enumCopyCycleDays = m_enumCycleDays
        ' The in-cycle flag is set for any nonzero FeedCycle, since Daily is 0.
        m_boolFeedCycleInCycle = False
        If m_structWaterAndFeed.FeedCycle > CycleDays.Daily Then
            m_boolFeedCycleInCycle = True
        End If
        ' Both masks are kept so switching between week and day cycles during editing can show
        ' each mode's own saved bits.
        m_intSelectedFeedDays(0) = m_structWaterAndFeed.FeedWeek
        m_intSelectedFeedDays(1) = m_structWaterAndFeed.FeedDays
        ' Cleared first because SetSelectedCycleMode appends rather than replaces.
        m_intSelectedDays.Clear()
        SetSelectedCycleMode()
        ' These snapshots are what display and grid sizing return to, so they must be taken after
        ' SetSelectedCycleMode has filled m_intSelectedDays.
        m_intCopyFeedCycle = m_structWaterAndFeed.FeedCycle
        m_intCopySelectedDays.Clear()
        m_intCopySelectedDays.AddRange(m_intSelectedDays)

    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        ' Same start offset and field order as CopyDataForReceive so a received record round-trips
        ' unchanged.
        Dim index As Integer = 1
        Dim x As Object

        ElementConverter(conv_buf, m_structWaterAndFeed.FeedCycle, DataDirection.FromElementToByteArray, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedDays, DataDirection.FromElementToByteArray, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.FeedWeek, DataDirection.FromElementToByteArray, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structWaterAndFeed.Quantity, DataDirection.FromElementToByteArray, index, MyBase.IsBigEndian)
        For x = 0 To m_structWaterAndFeed.WaterFrom.Length - 1
            ElementConverter(conv_buf, m_structWaterAndFeed.WaterFrom(x), DataDirection.FromElementToByteArray, index, MyBase.IsBigEndian)
        Next
        For x = 0 To m_structWaterAndFeed.WaterTo.Length - 1
            ElementConverter(conv_buf, m_structWaterAndFeed.WaterTo(x), DataDirection.FromElementToByteArray, index, MyBase.IsBigEndian)
        Next
        ' Recomputed from the struct so the derived state matches what is sent, but the
        ' receive-time snapshots are left as they were.
        m_enumCycleDays = m_structWaterAndFeed.FeedCycle + 1
        m_boolFeedCycleInCycle = False
        If m_structWaterAndFeed.FeedCycle > CycleDays.Daily Then
            m_boolFeedCycleInCycle = True
        End If

    End Sub
    ''' <summary>
    ''' Packs the day rows of the edited grid back into the mask for the current mode. Each row's
    ''' column 1 becomes one bit, with any nonzero value counting as 1. Bits above the cycle length
    ''' keep their old values. Example: 3 days with values 1, 0, 5 set bits 0 to 2 to 101, turning a
    ''' mask of 8 into 13.
    ''' </summary>
    Private Sub UpdateCycleFeedDays(ByVal IsChanged As Boolean)
        Dim val As Integer
        If m_enumCycleMode <> FeedCycleModes.DAILY Then
            If IsChanged Then
                Dim d As Byte = m_intSelectedFeedDays(CInt(m_enumCycleMode))
                ' For these three controller types the first day is read from row 1; for all
                ' others it is read from row 2, where row 1 holds Quantity.
                If m_enumPlatinumType = ControllerType.PAR_16842752 Or m_enumPlatinumType = ControllerType.PAR_33619969 Or m_enumPlatinumType = ControllerType.PAR_16842754 Then
                    For n As Integer = 1 To m_enumCycleDays
                        val = m_objCheckValidationResult.CheckValidationChanges.Rows(n).Item(1)
                        If val <> 0 Then val = 1
                        ' Each bit is cleared and then ORed with the row's value, so a 0 in the
                        ' grid turns a set bit off.
                        d = d And Not (1 << n - 1)
                        d = d Or (val << n - 1)
                    Next
                Else
                    For n As Integer = 2 To m_enumCycleDays + 1
                        val = m_objCheckValidationResult.CheckValidationChanges.Rows(n).Item(1)
                        If val <> 0 Then val = 1

                        d = d And Not (1 << n - 2)
                        d = d Or (val << n - 2)
                    Next
                End If


                m_intSelectedFeedDays(m_enumCycleMode) = d
                ' The packed mask is copied into FeedDays whichever mode is active; UpdateStruct
                ' later rebuilds both FeedDays and FeedWeek from m_intSelectedFeedDays.
                m_structWaterAndFeed.FeedDays = m_intSelectedFeedDays(m_enumCycleMode)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Maps FeedCycle to a mode (0 is DAILY, 6 is WEEK_CYCLE, anything else is DAY_CYCLE) and
    ''' appends one 0/1 flag per cycle day from that mode's mask. Example: FeedCycle 2 with FeedDays
    ''' 5 (binary 101) gives 3 days and appends 1, 0, 1. It needs m_enumCycleDays already set and
    ''' the list already cleared by the caller.
    ''' </summary>
    Protected Sub SetSelectedCycleMode()
        Dim res As Integer
        Select Case m_structWaterAndFeed.FeedCycle
            Case 0 : m_enumCycleMode = FeedCycleModes.DAILY
            Case 6 : m_enumCycleMode = FeedCycleModes.WEEK_CYCLE
            Case Else : m_enumCycleMode = FeedCycleModes.DAY_CYCLE
        End Select

        If m_enumCycleMode <> FeedCycleModes.DAILY Then
            For i As Integer = 1 To CInt(m_enumCycleDays)
                ' The And 7 keeps the shift within a byte's eight bits.
                res = (m_intSelectedFeedDays(m_enumCycleMode) >> ((i - 1) And 7)) And 1
                m_intSelectedDays.Add(res)
            Next
        End If
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        ' Sizing uses the receive-time day list rather than one changed by edits.
        m_intSelectedDays.Clear()
        m_intSelectedDays.AddRange(m_intCopySelectedDays)

        Select Case m_enumPlatinumType
            Case ControllerType.PAR_16842752, ControllerType.PAR_16842754
                If m_enumCycleMode <> FeedCycleModes.DAILY Then
                    ' Six fixed rows plus one per day: the cycle row, the row after it, and four
                    ' start/stop time rows. Example: a week cycle gives 6 + 7 = 13 rows.
                    m_intTableTotalRows = 6 + m_intSelectedDays.Count
                Else
                    m_intTableTotalRows = 1
                End If
            Case Else
                If m_enumCycleMode <> FeedCycleModes.DAILY Then
                    m_intTableTotalRows = 6 + m_intSelectedDays.Count
                Else
                    m_intTableTotalRows = 2
                End If

        End Select

        m_intTableTotalColumns = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Dim rowIdx As Integer
        ' Editing from this grid starts with the other-source flag cleared, so CheckValidation
        ' applies day-cycle handling.
        IsOtherTableSource = 0
        ' Display is rebuilt from the receive-time cycle, undoing cycle changes made by edits that
        ' were not sent.
        m_structWaterAndFeed.FeedCycle = m_intCopyFeedCycle
        m_enumCycleDays = m_enumCopyCycleDays
        Dim k As Integer
        rowIdx = 1
        Select Case m_enumPlatinumType
            Case ControllerType.PAR_16842752, ControllerType.PAR_33619969, ControllerType.PAR_16842754

                dg_table(0, 0) = "SysPar_WaterFeed_DayCycle"
                dg_table(0, 1) = m_structWaterAndFeed.FeedCycle
                If m_enumCycleMode <> FeedCycleModes.DAILY Then
                    k = 0
                    ' Day rows fill grid rows 2 onward, leaving row 1 alone. Week cycles label
                    ' them with the language keys for the days of the week; other cycles use
                    ' numbered day labels starting at 0.
                    For rowIdx = 1 To m_intSelectedDays.Count
                        If m_enumCycleMode = FeedCycleModes.WEEK_CYCLE Then
                            dg_table(rowIdx + 1, 0) = LANG_KEY_NAME_OF_DAYS_OF_WEEK(k)
                            dg_table(rowIdx + 1, 1) = m_intSelectedDays(rowIdx - 1)
                            k += 1

                        Else
                            dg_table(rowIdx + 1, 0) = "WaterAndFeed_Day " & rowIdx - 1
                            dg_table(rowIdx + 1, 1) = m_intSelectedDays(rowIdx - 1)

                        End If

                    Next
                    ' When the For loop ends, rowIdx is one past the last day, count + 1. The four
                    ' time rows therefore land at count + 2 to count + 5. Example: 3 days fill
                    ' rows 2 to 4, so the times go to rows 5 to 8, which matches the 9 rows
                    ' SetRowsAndColsNum gives.
                    dg_table(rowIdx + 1, 1) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(0)))
                    dg_table(rowIdx + 2, 1) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(0)))
                    dg_table(rowIdx + 3, 1) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(1)))
                    dg_table(rowIdx + 4, 1) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(1)))
                End If
            Case Else

                dg_table(0, 1) = m_structWaterAndFeed.FeedCycle
                ' In this branch row 1 carries Quantity, which is why UpdateCycleFeedDays and
                ' UpdateStruct read it from row 1 for these controllers.
                dg_table.AddData(m_structWaterAndFeed.Quantity, 1, 1)
                If m_enumCycleMode <> FeedCycleModes.DAILY Then
                    k = 0
                    For rowIdx = 1 To m_intSelectedDays.Count
                        If m_enumCycleMode = FeedCycleModes.WEEK_CYCLE Then
                            dg_table(rowIdx + 1, 0) = LANG_KEY_NAME_OF_DAYS_OF_WEEK(k)
                            dg_table(rowIdx + 1, 1) = m_intSelectedDays(rowIdx - 1)
                            k += 1

                        Else
                            dg_table(rowIdx + 1, 0) = "WaterAndFeed_Day " & rowIdx - 1
                            dg_table(rowIdx + 1, 1) = m_intSelectedDays(rowIdx - 1)

                        End If

                    Next
                    dg_table(rowIdx + 1, 1) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(0)))
                    dg_table(rowIdx + 2, 1) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(0)))
                    dg_table(rowIdx + 3, 1) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(1)))
                    dg_table(rowIdx + 4, 1) = String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(1)))


                End If
        End Select

        ' The finished grid is passed to UpdateHelpArray only after every cell, including the time
        ' rows, has been written.
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Removes metadata rows for fields the current mode does not show, matching rows by substrings
    ''' of FieldName. Any exception is logged and reported as False instead of being raised.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang,
                                Optional ByVal isWeb As Boolean = False) As Boolean
        Try


            If m_enumCycleMode <> FeedCycleModes.DAILY Then
                If m_enumCycleMode = FeedCycleModes.WEEK_CYCLE Then
                    ' The match on _Day also catches SysPar_WaterFeed_DayCycle itself, so that row
                    ' is explicitly kept. The matches are collected into a list first so rows are
                    ' removed outside the query.
                    Dim dayList As List(Of DataRow) = MetadataTable.Select($"{"FieldName"} Like '%{"_Day"}%'").ToList
                    For Each dayRow As DataRow In dayList
                        If dayRow("FieldName") <> "SysPar_WaterFeed_DayCycle" Then
                            MetadataTable.Rows.Remove(dayRow)
                        End If
                    Next
                Else
                    ' Only the numbered day rows beyond the cycle length are dropped. Example: 3
                    ' days removes the rows matching _Day4, _Day5 and _Day6.
                    For x As Integer = m_intSelectedDays.Count + 1 To 6
                        Dim dayRow As DataRow = MetadataTable.Select($"{"FieldName"} Like '%{"_Day" & x}%'").FirstOrDefault()
                        MetadataTable.Rows.Remove(dayRow)
                    Next
                    Dim weekList As List(Of DataRow) = MetadataTable.Select($"{"FieldName"} Like '%{"_Week"}%'").ToList
                    For Each weekRow As DataRow In weekList
                        MetadataTable.Rows.Remove(weekRow)
                    Next
                End If

            Else
                ' Daily mode shows no day, week, start or stop fields, so all of them are removed
                ' apart from the cycle row.
                Dim dayList As List(Of DataRow) = MetadataTable.Select($"{"FieldName"} Like '%{"_Day"}%'").ToList
                For Each dayRow As DataRow In dayList
                    If dayRow("FieldName") <> "SysPar_WaterFeed_DayCycle" Then
                        MetadataTable.Rows.Remove(dayRow)
                    End If
                Next
                Dim weekList As List(Of DataRow) = MetadataTable.Select($"{"FieldName"} Like '%{"_Week"}%'").ToList
                For Each weekRow As DataRow In weekList
                    MetadataTable.Rows.Remove(weekRow)
                Next
                Dim startList As List(Of DataRow) = MetadataTable.Select($"{"FieldName"} Like '%{"_Start"}%'").ToList
                For Each startRow As DataRow In startList
                    MetadataTable.Rows.Remove(startRow)
                Next
                Dim stopList As List(Of DataRow) = MetadataTable.Select($"{"FieldName"} Like '%{"_Stop"}%'").ToList
                For Each stopRow As DataRow In stopList
                    MetadataTable.Rows.Remove(stopRow)
                Next
            End If
            Return True
        Catch ex As Exception
            WriteErrorToFile("SysWater&Feed", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Resizes help_array to match the given table and copies every cell. This keeps help_array
    ''' aligned with a rebuilt row layout, so a later rejected edit restores the right cell. The
    ''' column count comes from m_intTableTotalColumns, not from the table.
    ''' </summary>
    Public Sub RemoveElementFromArray(ByVal checkValChanges As DataTable)

        Dim k, r As Integer
        ReDim help_array(checkValChanges.Rows.Count - 1, m_intTableTotalColumns - 1)
        For k = 0 To checkValChanges.Rows.Count - 1
            For r = 0 To m_intTableTotalColumns - 1
                help_array(k, r) = checkValChanges.AsEnumerable().ElementAtOrDefault(k).Item(r)

            Next
        Next

    End Sub

    Public Overrides Function CheckValidation(ByVal value As String,
                                ByVal row_num As Integer,
                                ByVal col_num As Integer,
                                ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        ' Works on a copy of the grid, so rows can be removed and inserted freely and returned as
        ' the proposed new contents.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""

        If MyBase.CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR Then
            ' A value that fails the base validation is replaced with the previous value held in
            ' help_array at the same cell.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)

            Return m_objCheckValidationResult
        ElseIf IsOtherTableSource Then
            If Not help_array Is Nothing Then help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            Return m_objCheckValidationResult
        End If
        If row_num = -1 Then
            m_objCheckValidationResult.ErrorMsg = "Day Not Define"
            Return m_objCheckValidationResult
        End If
        Dim tmpday As CycleDays = m_enumCycleDays
        Dim haschanged As Boolean = False
        ' The field name is the text in column 0 before the first dot, so suffixed keys still
        ' match.
        Dim field_name As String = CType(TableDataBeforeChange.Rows(row_num)(0), String).Split(".")(0)
        If field_name = "SysPar_WaterFeed_DayCycle" Then
            ' The edited value is the raw FeedCycle, so the cycle length is one more. Example:
            ' choosing 6 gives 7 days, a week.
            m_enumCycleDays = CDbl(value) + 1
            m_structWaterAndFeed.FeedCycle = CDbl(value)
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = value
            Select Case value
                Case CStr(CycleDays.Daily)
                    haschanged = True
                    m_enumCycleMode = FeedCycleModes.DAILY
                    ' The row count is read once when the loop starts, so this removes Count - 2
                    ' rows at index 2 and leaves rows 0 and 1. The following loop then has an
                    ' empty range.
                    For i As Integer = 0 To m_objCheckValidationResult.CheckValidationChanges.Rows.Count - 3
                        m_objCheckValidationResult.CheckValidationChanges.Rows.RemoveAt(2)
                    Next
                    For i As Integer = 2 To m_objCheckValidationResult.CheckValidationChanges.Rows.Count - 1
                        m_objCheckValidationResult.CheckValidationChanges.Rows.RemoveAt(i)
                    Next
                Case CStr(CycleDays._2_Days - 1), CStr(CycleDays._3_Days - 1), CStr(CycleDays._4_Days - 1),
                     CStr(CycleDays._5_Days - 1), CStr(CycleDays._6_Days - 1)
                    ' Rows are rebuilt only when the new day count differs from the count held
                    ' before this edit.
                    If tmpday <> m_enumCycleDays Then
                        haschanged = True
                        m_enumCycleMode = FeedCycleModes.DAY_CYCLE
                        m_intSelectedDays.Clear()
                        Dim res As Integer
                        Dim cnt As Integer
                        ' Unpacks the day mask for the new length, so days that were set keep
                        ' their flags and added days show the mask's higher bits.
                        For i As Integer = 1 To m_enumCycleDays
                            res = (m_intSelectedFeedDays(m_enumCycleMode) >> ((i - 1) And 7)) And 1
                            m_intSelectedDays.Add(res)
                        Next
                        If Not help_array Is Nothing Then help_array(row_num, 1) = value
                        ' Removes every row after row 1 of the original table, leaving the cycle
                        ' row and row 1.
                        For cnt = 3 To TableDataBeforeChange.Rows.Count
                            m_objCheckValidationResult.CheckValidationChanges.Rows.RemoveAt(2)
                        Next
                        ' Inserts value + 1 day rows starting at index 2; the loop leaves cnt at
                        ' value + 3, where the first time row goes. Example: value 2 gives days at
                        ' rows 2 to 4 and times at rows 5 to 8.
                        For cnt = 2 To CDbl(value) + 2
                            Dim r As DataRow = m_objCheckValidationResult.CheckValidationChanges.NewRow
                            r.ItemArray = {"WaterAndFeed_Day" & cnt - 1, m_intSelectedDays(cnt - 2)}
                            m_objCheckValidationResult.CheckValidationChanges.Rows.InsertAt(r, cnt)
                        Next
                        Dim r3 As DataRow
                        r3 = m_objCheckValidationResult.CheckValidationChanges.NewRow
                        ' The four time rows are appended in the order start 1, stop 1, start 2,
                        ' stop 2. UpdateStruct relies on this, reading the times from the last
                        ' four rows.
                        r3.ItemArray = {"LangKey_Start", String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(0)))}
                        m_objCheckValidationResult.CheckValidationChanges.Rows.InsertAt(r3, cnt)
                        cnt += 1

                        r3 = m_objCheckValidationResult.CheckValidationChanges.NewRow
                        r3.ItemArray = {"LangKey_Stop", String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(0)))}
                        m_objCheckValidationResult.CheckValidationChanges.Rows.InsertAt(r3, cnt)
                        cnt += 1


                        r3 = m_objCheckValidationResult.CheckValidationChanges.NewRow
                        r3.ItemArray = {"LangKey_Start", String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(1)))}
                        m_objCheckValidationResult.CheckValidationChanges.Rows.InsertAt(r3, cnt)
                        cnt += 1
                        r3 = m_objCheckValidationResult.CheckValidationChanges.NewRow
                        r3.ItemArray = {"LangKey_Stop", String.Format("{0: 00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(1)))}
                        m_objCheckValidationResult.CheckValidationChanges.Rows.InsertAt(r3, cnt)
                        cnt += 1


                    End If
                Case CStr(CycleDays.Week - 1)
                    ' Week rebuild mirrors the day-cycle rebuild but unpacks the week mask (mode
                    ' 0) and labels the seven rows with the language keys for the days of the
                    ' week.
                    If tmpday <> m_enumCycleDays Then
                        m_enumCycleMode = FeedCycleModes.WEEK_CYCLE
                        haschanged = True
                        m_intSelectedDays.Clear()
                        Dim res As Integer
                        Dim cnt As Integer
                        For i As Integer = 1 To m_enumCycleDays
                            res = (m_intSelectedFeedDays(m_enumCycleMode) >> ((i - 1) And 7)) And 1
                            m_intSelectedDays.Add(res)
                        Next
                        For cnt = 3 To TableDataBeforeChange.Rows.Count
                            m_objCheckValidationResult.CheckValidationChanges.Rows.RemoveAt(2)
                        Next

                        For cnt = 2 To CDbl(value) + 2

                            Dim r As DataRow = m_objCheckValidationResult.CheckValidationChanges.NewRow
                            r.ItemArray = {LANG_KEY_NAME_OF_DAYS_OF_WEEK(cnt - 2), m_intSelectedDays(cnt - 2)}
                            m_objCheckValidationResult.CheckValidationChanges.Rows.InsertAt(r, cnt)
                        Next
                        Dim r2 As DataRow
                        r2 = m_objCheckValidationResult.CheckValidationChanges.NewRow
                        r2.ItemArray = {"LangKey_Start", String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(0)))}
                        m_objCheckValidationResult.CheckValidationChanges.Rows.InsertAt(r2, cnt)
                        cnt += 1

                        r2 = m_objCheckValidationResult.CheckValidationChanges.NewRow
                        r2.ItemArray = {"LangKey_Stop", String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(0)))}
                        m_objCheckValidationResult.CheckValidationChanges.Rows.InsertAt(r2, cnt)
                        cnt += 1


                        r2 = m_objCheckValidationResult.CheckValidationChanges.NewRow
                        r2.ItemArray = {"LangKey_Start", String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterFrom(1)))}
                        m_objCheckValidationResult.CheckValidationChanges.Rows.InsertAt(r2, cnt)
                        cnt += 1
                        r2 = m_objCheckValidationResult.CheckValidationChanges.NewRow
                        r2.ItemArray = {"LangKey_Stop", String.Format("{0:00:00}", FromNumToTime(m_structWaterAndFeed.WaterTo(1)))}
                        m_objCheckValidationResult.CheckValidationChanges.Rows.InsertAt(r2, cnt)
                        cnt += 1

                    End If
            End Select

            ' Runs for every cycle edit, including unchanged lengths and values outside 0 to 6. In
            ' those cases only the struct and the cell have changed.
            RemoveElementFromArray(m_objCheckValidationResult.CheckValidationChanges)

        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = value
            haschanged = True
        End If
        ' Repacks the day rows into the mask only when a change was flagged; an unchanged cycle
        ' length skips it, which leaves the mask as it was.
        UpdateCycleFeedDays(haschanged)
        Return m_objCheckValidationResult

    End Function
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Struct values are taken from fixed grid cells. CByte raises an exception on text that is
        ' not numeric or not in the 0 to 255 range.
        m_structWaterAndFeed.FeedCycle = CByte(dg_table(0, 1))
        If m_enumPlatinumType <> ControllerType.PAR_16842752 AndAlso m_enumPlatinumType <> ControllerType.PAR_33619969 Then
            m_structWaterAndFeed.Quantity = CByte(dg_table(1, 1))
        End If
        ' Day masks come from m_intSelectedFeedDays, which CheckValidation keeps current, not from
        ' the grid's day rows.
        m_structWaterAndFeed.FeedDays = m_intSelectedFeedDays(1)
        m_structWaterAndFeed.FeedWeek = m_intSelectedFeedDays(0)
        If m_enumCycleMode <> FeedCycleModes.DAILY Then
            ' Times are located from the bottom of the table, so they are found however many day
            ' rows sit above them.
            m_structWaterAndFeed.WaterFrom(0) = FromTimeToNum(dg_table(dg_table.TheDataTable.Rows.Count - 4, 1))
            m_structWaterAndFeed.WaterTo(0) = FromTimeToNum(dg_table(dg_table.TheDataTable.Rows.Count - 3, 1))

            m_structWaterAndFeed.WaterFrom(1) = FromTimeToNum(dg_table(dg_table.TheDataTable.Rows.Count - 2, 1))
            m_structWaterAndFeed.WaterTo(1) = FromTimeToNum(dg_table(dg_table.TheDataTable.Rows.Count - 1, 1))
        End If

    End Sub
    ''' <summary>
    ''' Appends the cycle row and, for controllers other than the two listed, the Quantity row. The
    ''' label goes into row_num and the value into the row returned by increase(row_num), so row_num
    ''' is left where that call puts it for the caller's next row.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable _
                                      , ByRef row_num As Integer _
                                      , ByRef combo_row_index As Integer _
                                      , ByRef header_row_index As Integer _
                                      , ByRef Decimal_row_index As Integer _
                                      , Optional ByVal combo_strings As List(Of String) = Nothing)
        With dg_table
            dg_table.AddRow()
            .Item(row_num, 0) = "SysPar_WaterFeed_DayCycle"
            .Item(increase(row_num), 1) = FeedCycle
            If m_enumPlatinumType <> ControllerType.PAR_16842752 AndAlso m_enumPlatinumType <> ControllerType.PAR_33619969 Then

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_WaterFeed_Quantity"
                .Item(increase(row_num), 1) = Quantity
            End If
        End With
    End Sub
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        ' Looks values up by field name rather than by position, so the grid's row order does not
        ' matter here.
        m_structWaterAndFeed.FeedCycle = CByte(GetValueFromGridByName(dg_table, "SysPar_WaterFeed_DayCycle", 0, 0, Nothing))
        If m_enumPlatinumType <> ControllerType.PAR_16842752 AndAlso m_enumPlatinumType <> ControllerType.PAR_33619969 AndAlso m_enumPlatinumType <> ControllerType.PAR_33619969 Then
            m_structWaterAndFeed.Quantity = CByte(GetValueFromGridByName(dg_table, "SysPar_WaterFeed_Quantity", 0, 0, Nothing))
        End If
    End Sub

End Class
