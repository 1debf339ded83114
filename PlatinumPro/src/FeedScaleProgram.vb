''' <summary>
''' Edits a twenty-line feed scale program in which each line holds a day, a feed amount per bird,
''' four percentages and a derived total; edits to the day and to the second to fourth percentages
''' rebalance the line so its percentages sum to 100. CopyData moves the lines between conv_buf and
''' a list of entries. Table versions 1 to 3 and 129 lead with a bird count; every other version
''' leads with a header holding a new bird count, a target daily feed and four auger targets. The
''' grid is filled from that list and UpdateStruct writes the grid back, so a read from the
''' controller must run first to populate the list. For memory version 23 or above, the version-4
''' grid gains a current-day row built from the header, mirrored in a one-row down grid, and
''' PrepareSecondaryMDT labels the entry rows as data and that last row as total.
''' </summary>
Public Class FeedScaleProgram
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Bird count from the head of the version 1 to 3 and 129 layouts; those layouts compute the
    ''' total column by multiplying it by the displayed per-bird feed.
    ''' </summary>
    Dim TotalBirds As Integer
    ''' <summary>
    ''' Sum that CheckValidation balances the four percentages to; a day edit gives all of it to
    ''' Percent1.
    ''' </summary>
    Const Persent As Int16 = 100
    ''' <summary>
    ''' Entry lines in the program: the row count SetRowsAndColsNum sets and the bound
    ''' UpdateStructVer4 loops over. CopyData's fixed loop of 0 to 19 covers the same twenty lines.
    ''' </summary>
    Const NumberOfLines As Integer = 20
    ''' <summary>
    ''' Entries in buffer order. A read from the controller rebuilds the list, and UpdateStruct
    ''' edits its entries in place, so it holds twenty items once a read has run.
    ''' </summary>
    Dim _feedScaleProgramStructList As New List(Of FeedScaleProgramStruct)
    ''' <summary>
    ''' Entry handled by the current CopyData loop step; it is assigned before each use.
    ''' </summary>
    Dim _feedScaleProgramStructObj As FeedScaleProgramStruct
    ''' <summary>
    ''' Header of the version-4 layout, created on a read, or on a write if no read has run yet; the
    ''' grid conversion, validation and down-grid code read it.
    ''' </summary>
    Private _FeedScaleProgram_Struct_MEM23_Obj As FeedScaleProgram_Struct_MEM23

    ''' <summary>
    ''' Sets the table command identifier and asks for the table size to be read from the
    ''' controller; the down grid starts with no columns or rows until InitializeTable adds them.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 194
        m_boolReadTableSizeFromController = True
        m_objDtForDownGrid = New DataTable
    End Sub

#Region "Structures"

    ''' <summary>
    ''' One program line. The properties wrap the public fields so values can be handed to
    ''' ElementConverterA; VB writes a property back through its setter when it is passed to a ByRef
    ''' parameter.
    ''' </summary>
    Private Class FeedScaleProgramStruct
        Public _day As Integer
        Public _percent1 As Single
        Public _percent2 As Single
        Public _percent3 As Single
        Public _percent4 As Single
        Public _feedPerBird As Single

        Public Property Day() As Integer
            Get
                Return _day
            End Get
            Set(ByVal Value As Integer)
                _day = Value
            End Set
        End Property

        Public Property Percent1() As Single
            Get
                Return _percent1
            End Get
            Set(ByVal Value As Single)
                _percent1 = Value
            End Set
        End Property

        Public Property Percent2() As Single
            Get
                Return _percent2
            End Get
            Set(ByVal Value As Single)
                _percent2 = Value
            End Set
        End Property

        Public Property Percent3() As Single
            Get
                Return _percent3
            End Get
            Set(ByVal Value As Single)
                _percent3 = Value
            End Set
        End Property

        Public Property FeedPerBird() As Single
            Get
                Return _feedPerBird
            End Get
            Set(ByVal Value As Single)
                _feedPerBird = Value
            End Set
        End Property

        Public Property Percent4() As Single
            Get
                Return _percent4
            End Get
            Set(ByVal Value As Single)
                _percent4 = Value
            End Set
        End Property

    End Class

#End Region

#Region "Mem 23"

    ''' <summary>
    ''' Leading fields of the version-4 buffer, in buffer order. The auger targets are whole Int16
    ''' percents, unlike the Single percentages of each line; they and TargetDailyFeed fill the down
    ''' grid and the current-day row, and TotalBirdNew takes the place of TotalBirds when totals are
    ''' computed.
    ''' </summary>
    Private Class FeedScaleProgram_Struct_MEM23
        Public TotalBirdNew As Integer
        Public TargetDailyFeed As Single
        Public TargetPercentAuger1 As Int16
        Public TargetPercentAuger2 As Int16
        Public TargetPercentAuger3 As Int16
        Public TargetPercentAuger4 As Int16
    End Class

    ''' <summary>
    ''' Builds the description afresh from the down-grid DataTable on each read: seven columns and
    ''' one row after InitializeTable has run with memory version 23 or above, otherwise none. Only
    ''' one alignment entry, MiddleCenter, is supplied.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties() As DalnoMex.GridProperties
        Get
            Dim _GridProperties As New DalnoMex.GridProperties
            _GridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            _GridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            _GridProperties.ColumnsAlignment = New List(Of DataGridViewContentAlignment)
            _GridProperties.ColumnsAlignment.Add(DataGridViewContentAlignment.MiddleCenter)
            _GridProperties.Data = m_objDtForDownGrid
            Return _GridProperties
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Grid column positions. They differ from buffer order, where the four percentages come before
    ''' the per-bird feed and no total is stored; the down grid uses the same indexes.
    ''' </summary>
    Dim DAY_COLUMN As Byte = 0
    Dim FeedPerBird_COLUMN As Byte = 1
    Dim PERSENT1_COLUMN As Byte = 2
    Dim PERSENT2_COLUMN As Byte = 3
    Dim PERSENT3_COLUMN As Byte = 4
    Dim PERSENT4_COLUMN As Byte = 5
    Dim TOTAL_COLUMN As Byte = 6

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        If m_intMemoryVersion >= 23 Then
            ' 0 To 6 adds seven columns so row 0 of the down grid can be indexed with the same
            ' constants as the main grid, up to TOTAL_COLUMN.
            For Tx As Integer = 0 To 6
                m_objDtForDownGrid.Columns.Add()
            Next
            ' This single row is the one UpdateDownGrid fills and the current-day row copies from.
            m_objDtForDownGrid.Rows.Add()

        End If
    End Sub

    ''' <summary>
    ''' Versions 1 to 3 and 129 use the short layout; any other value, including 0, takes the
    ''' version-4 layout. The grid conversion, UpdateStruct and CheckValidation split versions the
    ''' same way.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 1 To 3, 129
                CopyDataVer1(data_direction)
            Case Else
                CopyDataVer4(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Short layout: a bird count followed by twenty lines.
    ''' </summary>
    Public Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' Every ElementConverterA call here shares this counter, starting at 1, so the call order
        ' is the buffer layout; moving a call shifts every later field.
        Dim counter As Integer = 1
        DalnoMex.Utilities.ElementConverterA(conv_buf, TotalBirds, data_direction, counter)
        ' A read empties the list and rebuilds it with twenty new entries; a write takes the
        ' entries by index, so the list must already hold twenty or Item throws.
        If data_direction = DalnoMex.DataDirection.FromControlToWindows Then _feedScaleProgramStructList.Clear()
        For Tx As Integer = 0 To 19
            If data_direction = DalnoMex.DataDirection.FromControlToWindows Then
                _feedScaleProgramStructObj = New FeedScaleProgramStruct()
            Else
                _feedScaleProgramStructObj = _feedScaleProgramStructList.Item(Tx)
            End If
            ' Each line is laid out as day, the four percentages, then the per-bird feed, which is
            ' not the grid's column order.
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.Day, data_direction, counter)
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.Percent1, data_direction, counter)
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.Percent2, data_direction, counter)
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.Percent3, data_direction, counter)
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.Percent4, data_direction, counter)
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.FeedPerBird, data_direction, counter)
            If data_direction = DalnoMex.DataDirection.FromControlToWindows Then _feedScaleProgramStructList.Add(_feedScaleProgramStructObj)
        Next
    End Sub

    ''' <summary>
    ''' Version-4 layout: a six-field header, then the same twenty lines as the short layout.
    ''' </summary>
    Public Sub CopyDataVer4(ByVal data_direction As DalnoMex.DataDirection)
        Dim counter As Integer = 1
        ' When this runs on a write before any read has created the header, all six header fields
        ' are sent as zero.
        If data_direction = DalnoMex.DataDirection.FromControlToWindows OrElse _FeedScaleProgram_Struct_MEM23_Obj Is Nothing Then _FeedScaleProgram_Struct_MEM23_Obj = New FeedScaleProgram_Struct_MEM23
        DalnoMex.Utilities.ElementConverterA(conv_buf, _FeedScaleProgram_Struct_MEM23_Obj.TotalBirdNew, data_direction, counter)
        DalnoMex.Utilities.ElementConverterA(conv_buf, _FeedScaleProgram_Struct_MEM23_Obj.TargetDailyFeed, data_direction, counter)
        DalnoMex.Utilities.ElementConverterA(conv_buf, _FeedScaleProgram_Struct_MEM23_Obj.TargetPercentAuger1, data_direction, counter)
        DalnoMex.Utilities.ElementConverterA(conv_buf, _FeedScaleProgram_Struct_MEM23_Obj.TargetPercentAuger2, data_direction, counter)
        DalnoMex.Utilities.ElementConverterA(conv_buf, _FeedScaleProgram_Struct_MEM23_Obj.TargetPercentAuger3, data_direction, counter)
        DalnoMex.Utilities.ElementConverterA(conv_buf, _FeedScaleProgram_Struct_MEM23_Obj.TargetPercentAuger4, data_direction, counter)

        ' The lines follow the header exactly as in CopyDataVer1, so the two layouts differ only
        ' in their leading fields.
        If data_direction = DalnoMex.DataDirection.FromControlToWindows Then _feedScaleProgramStructList.Clear()
        For Tx As Integer = 0 To 19
            If data_direction = DalnoMex.DataDirection.FromControlToWindows Then
                _feedScaleProgramStructObj = New FeedScaleProgramStruct()
            Else
                _feedScaleProgramStructObj = _feedScaleProgramStructList.Item(Tx)
            End If
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.Day, data_direction, counter)
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.Percent1, data_direction, counter)
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.Percent2, data_direction, counter)
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.Percent3, data_direction, counter)
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.Percent4, data_direction, counter)
            DalnoMex.Utilities.ElementConverterA(conv_buf, _feedScaleProgramStructObj.FeedPerBird, data_direction, counter)
            If data_direction = DalnoMex.DataDirection.FromControlToWindows Then _feedScaleProgramStructList.Add(_feedScaleProgramStructObj)
        Next
    End Sub

    ''' <summary>
    ''' Seven columns: Day, FeedPerBird, four percentages and Total. The row count is set to twenty
    ''' here, and ConvertDataFromStructureToDataTableVer4 may raise it by one.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 7
        m_intTableTotalRows = NumberOfLines
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Select Case Table_Version
            Case 1 To 3, 129
                ConvertDataFromStructureToDataTableVer1(dg_table)
            Case Else
                ConvertDataFromStructureToDataTableVer4(dg_table)
        End Select

    End Sub

    ''' <summary>
    ''' Fills one grid row per entry up to m_intTableTotalRows, which must not exceed the list's
    ''' twenty entries. Total is the bird count times the displayed feed; 1000 birds and a displayed
    ''' 0.12 give 120.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As DalnoMex.datagridTable)
        For Tx As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(_feedScaleProgramStructList.Item(Tx).Day, Tx, DAY_COLUMN)
            dg_table.AddData(WeightToView(_feedScaleProgramStructList.Item(Tx).FeedPerBird), Tx, FeedPerBird_COLUMN)
            dg_table.AddData(_feedScaleProgramStructList.Item(Tx).Percent1, Tx, PERSENT1_COLUMN)
            dg_table.AddData(_feedScaleProgramStructList.Item(Tx).Percent2, Tx, PERSENT2_COLUMN)
            dg_table.AddData(_feedScaleProgramStructList.Item(Tx).Percent3, Tx, PERSENT3_COLUMN)
            dg_table.AddData(_feedScaleProgramStructList.Item(Tx).Percent4, Tx, PERSENT4_COLUMN)
            dg_table.AddData(TotalBirds * WeightToView(_feedScaleProgramStructList.Item(Tx).FeedPerBird), Tx, TOTAL_COLUMN)
        Next
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Fills the same twenty rows as the short layout, then for memory version 23 or above appends
    ''' a current-day row built from the header.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer4(ByRef dg_table As DalnoMex.datagridTable)
        For Tx As Integer = 0 To m_intTableTotalRows - 1
            dg_table.AddData(_feedScaleProgramStructList.Item(Tx).Day, Tx, DAY_COLUMN)
            dg_table.AddData(WeightToView(_feedScaleProgramStructList.Item(Tx).FeedPerBird), Tx, FeedPerBird_COLUMN)
            dg_table.AddData(_feedScaleProgramStructList.Item(Tx).Percent1, Tx, PERSENT1_COLUMN)
            dg_table.AddData(_feedScaleProgramStructList.Item(Tx).Percent2, Tx, PERSENT2_COLUMN)
            dg_table.AddData(_feedScaleProgramStructList.Item(Tx).Percent3, Tx, PERSENT3_COLUMN)
            dg_table.AddData(_feedScaleProgramStructList.Item(Tx).Percent4, Tx, PERSENT4_COLUMN)
            ' The stored feed is multiplied by TotalBirdNew before WeightToView, whereas the short
            ' layout converts the feed first.
            dg_table.AddData(WeightToView(_FeedScaleProgram_Struct_MEM23_Obj.TotalBirdNew * _feedScaleProgramStructList.Item(Tx).FeedPerBird), Tx, TOTAL_COLUMN)
        Next
        ' Same condition under which InitializeTable gave the down grid its columns and row, which
        ' UpdateDownGrid and the lines below index.
        If m_intMemoryVersion >= 23 Then
            UpdateDownGrid(dg_table.TheDataTable)
            dg_table.AddRow()
            ' The count becomes 21, which PrepareSecondaryMDT relies on to label rows 0 to 19 as
            ' data and row 20 as total. The loop above also reads this count, so it must be back
            ' at twenty before this method runs again.
            m_intTableTotalRows += 1
            ' The day cell holds a language key rather than a number, and the per-bird feed cell
            ' of this row is not written.
            dg_table.AddData("LangKey_CurrentDay", m_intTableTotalRows - 1, DAY_COLUMN)
            dg_table.AddData(m_objDtForDownGrid.Rows(0).Item(PERSENT1_COLUMN), m_intTableTotalRows - 1, PERSENT1_COLUMN)
            dg_table.AddData(m_objDtForDownGrid.Rows(0).Item(PERSENT2_COLUMN), m_intTableTotalRows - 1, PERSENT2_COLUMN)
            dg_table.AddData(m_objDtForDownGrid.Rows(0).Item(PERSENT3_COLUMN), m_intTableTotalRows - 1, PERSENT3_COLUMN)
            dg_table.AddData(m_objDtForDownGrid.Rows(0).Item(PERSENT4_COLUMN), m_intTableTotalRows - 1, PERSENT4_COLUMN)
            dg_table.AddData(m_objDtForDownGrid.Rows(0).Item(TOTAL_COLUMN), m_intTableTotalRows - 1, TOTAL_COLUMN)
        End If
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' AbortTransmit is not passed on to either version method.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1 To 3, 129
                UpdateStructVer1(dg_table)
            Case Else
                UpdateStructVer4(dg_table)
        End Select
    End Sub

    ''' <summary>
    ''' Copies each grid row into the matching entry, turning the displayed feed back with
    ''' WeightToTransmit; Total is derived and not stored.
    ''' </summary>
    Public Sub UpdateStructVer1(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        For Tx As Integer = 0 To m_intTableTotalRows - 1
            _feedScaleProgramStructList.Item(Tx).Day = dg_table.Item(Tx, DAY_COLUMN)
            _feedScaleProgramStructList.Item(Tx).FeedPerBird = WeightToTransmit(dg_table.Item(Tx, FeedPerBird_COLUMN))
            _feedScaleProgramStructList.Item(Tx).Percent1 = dg_table.Item(Tx, PERSENT1_COLUMN)
            _feedScaleProgramStructList.Item(Tx).Percent2 = dg_table.Item(Tx, PERSENT2_COLUMN)
            _feedScaleProgramStructList.Item(Tx).Percent3 = dg_table.Item(Tx, PERSENT3_COLUMN)
            _feedScaleProgramStructList.Item(Tx).Percent4 = dg_table.Item(Tx, PERSENT4_COLUMN)
        Next
    End Sub

    ''' <summary>
    ''' The bound is fixed at NumberOfLines because m_intTableTotalRows can be 21 after the
    ''' version-4 conversion.
    ''' </summary>
    Public Sub UpdateStructVer4(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Only the twenty entry rows are read, so the current-day row is never written back into
        ' the entries.
        For Tx As Integer = 0 To NumberOfLines - 1
            _feedScaleProgramStructList.Item(Tx).Day = dg_table.Item(Tx, DAY_COLUMN)
            _feedScaleProgramStructList.Item(Tx).FeedPerBird = WeightToTransmit(dg_table.Item(Tx, FeedPerBird_COLUMN))
            _feedScaleProgramStructList.Item(Tx).Percent1 = dg_table.Item(Tx, PERSENT1_COLUMN)
            _feedScaleProgramStructList.Item(Tx).Percent2 = dg_table.Item(Tx, PERSENT2_COLUMN)
            _feedScaleProgramStructList.Item(Tx).Percent3 = dg_table.Item(Tx, PERSENT3_COLUMN)
            _feedScaleProgramStructList.Item(Tx).Percent4 = dg_table.Item(Tx, PERSENT4_COLUMN)
        Next
    End Sub
    ''' <summary>
    ''' Limits start at 0 to 0 with no message on every call, so Percent1 and Total keep those
    ''' defaults.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)
        m_objNumricMinMaxValue.Message = ""
        Select Case col_num
            Case DAY_COLUMN
                ' From memory version 22 the day may go down to -7; earlier versions start at 0.
                ' The upper limit is 999 either way.
                If m_intMemoryVersion >= 22 Then
                    m_objNumricMinMaxValue.MinValue = CStr(-7)
                Else
                    m_objNumricMinMaxValue.MinValue = CStr(0)
                End If
                m_objNumricMinMaxValue.MaxValue = CStr(999)
            Case FeedPerBird_COLUMN
                ' Feed per bird ranges from 0 to 9.999, with no unit conversion of the limits.
                m_objNumricMinMaxValue.IsPreventUnitConversion = True
                m_objNumricMinMaxValue.MaxValue = CStr(9.999)
            Case PERSENT2_COLUMN, PERSENT3_COLUMN, PERSENT4_COLUMN
                ' The upper limit is whichever is larger, Percent1 or the cell's current value:
                ' Percent1 at 60 and Percent2 at 20 give a maximum of 60, while Percent1 at 10 and
                ' Percent2 at 30 keep it at 30.
                If dt_table.Rows(row_num).Item(PERSENT1_COLUMN) > dt_table.Rows(row_num).Item(col_num) Then
                    m_objNumricMinMaxValue.MaxValue = CStr(dt_table.Rows(row_num).Item(PERSENT1_COLUMN))
                Else
                    m_objNumricMinMaxValue.MaxValue = CStr(dt_table.Rows(row_num).Item(col_num))
                End If
        End Select
        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Returns the pre-edit table with the edit and its dependent cells applied, leaving acceptance
    ''' to the caller through Need_To_be_accepted.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim TotalPercent As Integer = 0
        ' Changes go onto a copy of the pre-edit table, and each changed cell is mirrored into
        ' help_array at the same row and column.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.Need_To_be_accepted
        m_objCheckValidationResult.ErrorMsg = ""
        Select Case col_num
            ' A day change resets the line's split: Percent1 gets 100 and the other three get 0.
            ' col_num is 0 here, so col_num + 2 is PERSENT1_COLUMN and col_num + 3 to + 5 are the
            ' other three percentage columns.
            Case DAY_COLUMN
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT1_COLUMN) = Persent
                help_array(row_num, col_num + 2) = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT1_COLUMN))
                For Tx As Integer = 3 To 5
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + Tx) = 0
                    help_array(row_num, col_num + Tx) = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + Tx))
                Next
            Case FeedPerBird_COLUMN
                ' With VB precedence this reads (A AndAlso B) OrElse C, the same version split as
                ' CopyData. The total uses the value as entered, without WeightToView.
                If Table_Version >= 1 AndAlso Table_Version <= 3 OrElse Table_Version = 129 Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(TOTAL_COLUMN) = value * TotalBirds
                Else
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(TOTAL_COLUMN) = value * _FeedScaleProgram_Struct_MEM23_Obj.TotalBirdNew
                End If
                help_array(row_num, TOTAL_COLUMN) = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(TOTAL_COLUMN))
            Case PERSENT2_COLUMN
                ' TotalPercent is an Integer, so the Val sum is rounded to a whole number when
                ' assigned.
                TotalPercent = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT3_COLUMN)) + Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT4_COLUMN))
                ' Percent1 takes the remainder: with Percent3 at 10, Percent4 at 5 and a new
                ' Percent2 of 30, Percent1 becomes 100 - 30 - 15 = 55.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT1_COLUMN) = Persent - value - TotalPercent
                help_array(row_num, PERSENT1_COLUMN) = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT1_COLUMN))
            Case PERSENT3_COLUMN
                TotalPercent = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT2_COLUMN)) + Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT4_COLUMN))
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT1_COLUMN) = Persent - value - TotalPercent
                help_array(row_num, PERSENT1_COLUMN) = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT1_COLUMN))
            Case PERSENT4_COLUMN
                TotalPercent = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT2_COLUMN)) + Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT3_COLUMN))
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT1_COLUMN) = Persent - value - TotalPercent
                help_array(row_num, PERSENT1_COLUMN) = Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(PERSENT1_COLUMN))
        End Select
        ' The edited cell is written last, after the cells that depend on it.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Copies the header targets into row 0 of the down grid, in the same columns as the main
    ''' grid's percentages and total, showing TargetDailyFeed through WeightToView. It reads the
    ''' header object, so a read from the controller must have created it.
    ''' </summary>
    Private Sub UpdateDownGrid(ByVal TheGridDt As DataTable)

        m_objDtForDownGrid.Rows(0).Item(PERSENT1_COLUMN) = _FeedScaleProgram_Struct_MEM23_Obj.TargetPercentAuger1
        m_objDtForDownGrid.Rows(0).Item(PERSENT2_COLUMN) = _FeedScaleProgram_Struct_MEM23_Obj.TargetPercentAuger2
        m_objDtForDownGrid.Rows(0).Item(PERSENT3_COLUMN) = _FeedScaleProgram_Struct_MEM23_Obj.TargetPercentAuger3
        m_objDtForDownGrid.Rows(0).Item(PERSENT4_COLUMN) = _FeedScaleProgram_Struct_MEM23_Obj.TargetPercentAuger4
        m_objDtForDownGrid.Rows(0).Item(TOTAL_COLUMN) = WeightToView(_FeedScaleProgram_Struct_MEM23_Obj.TargetDailyFeed)

    End Sub

    ''' <summary>
    ''' Below memory version 23 the table is only cleared. Any exception makes the method return
    ''' False instead of propagating.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            CleanSecondaryMDTTable()
            If m_intMemoryVersion >= 23 Then
                ' Rows 0 to count - 2 form the data range and the last row the total range; these
                ' match the grid only after the version-4 conversion has appended the current-day
                ' row, so 21 rows give 0 to 19 and 20.
                AddRowToSecondaryMDTTable(0, m_intTableTotalRows - 2, String.Empty, String.Empty, "Data", "", "", "", False)
                AddRowToSecondaryMDTTable(m_intTableTotalRows - 1, m_intTableTotalRows - 1, String.Empty, String.Empty, "Total", "", "", "", False)

            End If
            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function

End Class
