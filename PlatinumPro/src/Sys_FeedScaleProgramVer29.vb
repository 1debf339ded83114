' Holds one feed-scale program as a fixed set of 17 numeric set points and moves them between the
' controller buffer, a two-column editing grid and per-row limits. The inner record class is
' created in InitializeTable, and every property reads or writes that record, so InitializeTable
' must run before any property, CopyData or grid method is used. CopyData walks the fields in wire
' order over conv_buf. The grid methods use a separate display order, either by fixed row index or
' by the string key in column 0. UpdateStruct, UpdateStructFromDataTable and CopyData write the
' grid values back into the same record.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class Sys_FeedScaleProgramVer29
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Field order here matches the order CopyData uses, and the field widths sum to 47 bytes (nine
    ''' Single at 4, two Short and one UShort at 2, five Byte at 1). Reordering or retyping a field
    ''' changes both the buffer layout and the size computed in InitializeTable.
    ''' </summary>
    Private Class FeedScaleProgramSetPoint
        Public _maxPortion As Single
        Public _notEmptyTime As Short
        Public _feed_Tare As UShort
        Public _time As Short
        Public _valveCloseTime As Byte
        Public _maxAugerTime As Byte
        Public _optimize As Byte
        Public _OperatingMode As Byte
        Public _FeedRateUpdateMode As Byte
        Public _stopDiff1 As Single
        Public _stopDiff2 As Single
        Public _stopDiff3 As Single
        Public _stopDiff4 As Single
        Public _FeedRate1 As Single
        Public _FeedRate2 As Single
        Public _FeedRate3 As Single
        Public _FeedRate4 As Single
    End Class
    ''' <summary>
    ''' Stays Nothing until InitializeTable runs. Before that, any property access throws a
    ''' NullReferenceException because each property dereferences this record.
    ''' </summary>
    Private m_FeedScaleProgram As FeedScaleProgramSetPoint

    Public Sub New()
        ' The table ID used for this table; the size comes from the controller rather than being
        ' fixed.
        m_intTableCommandID = &H11E
        m_boolReadTableSizeFromController = True
    End Sub

    'Weight
    Public Property MaxPortion As Single
        Get
            Return m_FeedScaleProgram._maxPortion
        End Get
        Set(value As Single)
            m_FeedScaleProgram._maxPortion = value
        End Set
    End Property

    Public Property NotEmptyTime As Short
        Get
            Return m_FeedScaleProgram._notEmptyTime
        End Get
        Set(value As Short)
            m_FeedScaleProgram._notEmptyTime = value
        End Set
    End Property

    Public Property Feed_Tare As UShort
        Get
            Return m_FeedScaleProgram._feed_Tare
        End Get
        Set(value As UShort)
            m_FeedScaleProgram._feed_Tare = value
        End Set
    End Property

    Public Property Time As Short
        Get
            Return m_FeedScaleProgram._time
        End Get
        Set(value As Short)
            m_FeedScaleProgram._time = value
        End Set
    End Property

    Public Property MaxAugerTime As Byte
        Get
            Return m_FeedScaleProgram._maxAugerTime
        End Get
        Set(value As Byte)
            m_FeedScaleProgram._maxAugerTime = value
        End Set
    End Property


    Public Property Optimize As Byte
        Get
            Return m_FeedScaleProgram._optimize
        End Get
        Set(value As Byte)
            m_FeedScaleProgram._optimize = value
        End Set
    End Property

    Public Property ValveCloseTime As Byte
        Get
            Return m_FeedScaleProgram._valveCloseTime
        End Get
        Set(value As Byte)
            m_FeedScaleProgram._valveCloseTime = value
        End Set
    End Property

    Public Property StopDiff1 As Single
        Get
            Return m_FeedScaleProgram._stopDiff1
        End Get
        Set(value As Single)
            m_FeedScaleProgram._stopDiff1 = value
        End Set
    End Property

    Public Property StopDiff2 As Single
        Get
            Return m_FeedScaleProgram._stopDiff2
        End Get
        Set(value As Single)
            m_FeedScaleProgram._stopDiff2 = value
        End Set
    End Property

    Public Property StopDiff3 As Single
        Get
            Return m_FeedScaleProgram._stopDiff3
        End Get
        Set(value As Single)
            m_FeedScaleProgram._stopDiff3 = value
        End Set
    End Property

    Public Property StopDiff4 As Single
        Get
            Return m_FeedScaleProgram._stopDiff4
        End Get
        Set(value As Single)
            m_FeedScaleProgram._stopDiff4 = value
        End Set
    End Property

    Public Property FeedRate1 As Single
        Get
            Return m_FeedScaleProgram._FeedRate1
        End Get
        Set(value As Single)
            m_FeedScaleProgram._FeedRate1 = value
        End Set
    End Property

    Public Property FeedRate2 As Single
        Get
            Return m_FeedScaleProgram._FeedRate2
        End Get
        Set(value As Single)
            m_FeedScaleProgram._FeedRate2 = value
        End Set
    End Property

    Public Property FeedRate3 As Single
        Get
            Return m_FeedScaleProgram._FeedRate3
        End Get
        Set(value As Single)
            m_FeedScaleProgram._FeedRate3 = value
        End Set
    End Property

    Public Property FeedRate4 As Single
        Get
            Return m_FeedScaleProgram._FeedRate4
        End Get
        Set(value As Single)
            m_FeedScaleProgram._FeedRate4 = value
        End Set
    End Property

    Public Property OperatingMode As Byte
        Get
            Return m_FeedScaleProgram._OperatingMode
        End Get
        Set(value As Byte)
            m_FeedScaleProgram._OperatingMode = value
        End Set
    End Property

    Public Property FeedRateUpdateMode As Byte
        Get
            Return m_FeedScaleProgram._FeedRateUpdateMode
        End Get
        Set(value As Byte)
            m_FeedScaleProgram._FeedRateUpdateMode = value
        End Set
    End Property


    ''' <summary>
    ''' The base initialization runs first, then a fresh record replaces any earlier one. All set
    ''' points therefore start at zero after each call. The total data size is then taken from the
    ''' new record.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_FeedScaleProgram = New FeedScaleProgramSetPoint
        m_intTotalTableDataSize = Utilities.sizeof(m_FeedScaleProgram)
    End Sub

    ''' <summary>
    ''' One pass serves both directions: the same call sequence either reads from or writes to
    ''' conv_buf, depending on data_direction. int_pos starts at 1 and is passed along to each call.
    ''' When a ByRef parameter receives a property, VB copies the result back through the setter
    ''' after the call, which is how reads land in the record. Call order must match the field order
    ''' of FeedScaleProgramSetPoint: MaxPortion, NotEmptyTime, Feed_Tare, Time, the five Byte
    ''' fields, then the four StopDiff and four FeedRate values.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim int_pos As Integer = 1
        ElementConverterA(conv_buf, MaxPortion, data_direction, int_pos)
        ElementConverterA(conv_buf, NotEmptyTime, data_direction, int_pos)
        ElementConverterA(conv_buf, Feed_Tare, data_direction, int_pos)
        ElementConverterA(conv_buf, Time, data_direction, int_pos)
        ElementConverterA(conv_buf, ValveCloseTime, data_direction, int_pos)
        ElementConverterA(conv_buf, MaxAugerTime, data_direction, int_pos)
        ElementConverterA(conv_buf, Optimize, data_direction, int_pos)
        ElementConverterA(conv_buf, OperatingMode, data_direction, int_pos)
        ElementConverterA(conv_buf, FeedRateUpdateMode, data_direction, int_pos)
        ElementConverterA(conv_buf, StopDiff1, data_direction, int_pos)
        ElementConverterA(conv_buf, StopDiff2, data_direction, int_pos)
        ElementConverterA(conv_buf, StopDiff3, data_direction, int_pos)
        ElementConverterA(conv_buf, StopDiff4, data_direction, int_pos)
        ElementConverterA(conv_buf, FeedRate1, data_direction, int_pos)
        ElementConverterA(conv_buf, FeedRate2, data_direction, int_pos)
        ElementConverterA(conv_buf, FeedRate3, data_direction, int_pos)
        ElementConverterA(conv_buf, FeedRate4, data_direction, int_pos)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 holds the row label and column 1 the value. The 17 rows are one per set point.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 17
    End Sub

    ''' <summary>
    ''' Row order here is the display order, not the buffer order: Time is row 0 and MaxPortion row
    ''' 1, while CopyData starts with MaxPortion. UpdateStruct reads back using these same indices,
    ''' so moving a row means changing both methods.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Time is shown through FromNumToTime and read back with FromTimeToNum, so the grid holds
        ' a time form rather than the raw Short.
        dg_table(0, 1) = FromNumToTime(Time)
        ' Only MaxPortion passes True as the second argument to WeightToView. The StopDiff and
        ' FeedRate rows use the call without it.
        dg_table(1, 1) = WeightToView(MaxPortion, True)
        dg_table(2, 1) = MaxAugerTime
        dg_table(3, 1) = NotEmptyTime
        dg_table(4, 1) = WeightToView(StopDiff1)
        dg_table(5, 1) = WeightToView(StopDiff2)
        dg_table(6, 1) = WeightToView(StopDiff3)
        dg_table(7, 1) = WeightToView(StopDiff4)
        dg_table(8, 1) = Optimize
        dg_table(9, 1) = ValveCloseTime
        dg_table(10, 1) = Feed_Tare
        dg_table(11, 1) = OperatingMode
        dg_table(12, 1) = FeedRateUpdateMode
        dg_table(13, 1) = WeightToView(FeedRate1)
        dg_table(14, 1) = WeightToView(FeedRate2)
        dg_table(15, 1) = WeightToView(FeedRate3)
        dg_table(16, 1) = WeightToView(FeedRate4)
        ' Runs after all 17 cells are filled, so it sees the finished values.
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Adds this table's TableDelayTime to the call and hands off to the three-argument overload.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal primary As Byte, ByVal offset As UInt16) As Boolean
        Return TransmitData(primary, offset, TableDelayTime)
    End Function

    ''' <summary>
    ''' The inverse of ConvertDataFromStructureToDataTable, by fixed row index. Plain cells are
    ''' assigned through implicit conversion to Byte, Short or UShort. AbortTransmit is never set
    ''' here, so it keeps whatever the caller passed.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Time = FromTimeToNum(dg_table(0, 1))
        MaxPortion = WeightToTransmit(dg_table(1, 1))
        MaxAugerTime = dg_table(2, 1)
        NotEmptyTime = dg_table(3, 1)
        StopDiff1 = WeightToTransmit(dg_table(4, 1))
        StopDiff2 = WeightToTransmit(dg_table(5, 1))
        StopDiff3 = WeightToTransmit(dg_table(6, 1))
        StopDiff4 = WeightToTransmit(dg_table(7, 1))
        Optimize = dg_table(8, 1)
        ValveCloseTime = dg_table(9, 1)
        Feed_Tare = dg_table(10, 1)
        OperatingMode = dg_table(11, 1)
        FeedRateUpdateMode = dg_table(12, 1)
        FeedRate1 = WeightToTransmit(dg_table(13, 1))
        FeedRate2 = WeightToTransmit(dg_table(14, 1))
        FeedRate3 = WeightToTransmit(dg_table(15, 1))
        FeedRate4 = WeightToTransmit(dg_table(16, 1))
    End Sub

    ''' <summary>
    ''' Builds the same 17 rows as the index-based view, but labels each one with a string key in
    ''' column 0. The keys written here are the ones that UpdateStructFromDataTable and
    ''' GetMinMaxValue match on, so a renamed key must be changed in all three places. Each block
    ''' adds a row, writes the key at row_num, then calls increase(row_num) for the value cell,
    ''' which is the only place row_num is advanced here.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
        With dg_table
            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_Time"
            dg_table(increase(row_num), 1) = FromNumToTime(Time)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_MaxPortionWeight"
            dg_table(increase(row_num), 1) = WeightToView(MaxPortion, True)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_MaxAugerTime"
            dg_table(increase(row_num), 1) = MaxAugerTime

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_NotEmptyTime"
            dg_table(increase(row_num), 1) = NotEmptyTime

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_StopDiff1Weight"
            dg_table(increase(row_num), 1) = WeightToView(StopDiff1)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_StopDiff2Weight"
            dg_table(increase(row_num), 1) = WeightToView(StopDiff2)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_StopDiff3Weight"
            dg_table(increase(row_num), 1) = WeightToView(StopDiff3)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_StopDiff4Weight"
            dg_table(increase(row_num), 1) = WeightToView(StopDiff4)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_Optimizer"
            dg_table(increase(row_num), 1) = Optimize

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_ValveCloseTime"
            dg_table(increase(row_num), 1) = ValveCloseTime

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_FeedTare"
            dg_table(increase(row_num), 1) = Feed_Tare

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_OperatingMode"
            dg_table(increase(row_num), 1) = OperatingMode

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_FeedRateUpdateMode"
            dg_table(increase(row_num), 1) = FeedRateUpdateMode

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_FeedRate1"
            dg_table(increase(row_num), 1) = WeightToView(FeedRate1)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_FeedRate2"
            dg_table(increase(row_num), 1) = WeightToView(FeedRate2)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_FeedRate3"
            dg_table(increase(row_num), 1) = WeightToView(FeedRate3)

            .AddRow()
            dg_table(row_num, 0) = "SysPar_FeedScaleProgram_FeedRate4"
            dg_table(increase(row_num), 1) = WeightToView(FeedRate4)
        End With
    End Sub

    ''' <summary>
    ''' Looks up each value by its key rather than its position, so the result does not depend on
    ''' row order. Weights go through WeightToTransmit and Time through FromTimeToNum, undoing the
    ''' conversions applied when the rows were inserted.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        Time = FromTimeToNum(GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_Time"))
        MaxPortion = WeightToTransmit(GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_MaxPortionWeight"))
        MaxAugerTime = GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_MaxAugerTime")
        NotEmptyTime = GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_NotEmptyTime")
        StopDiff1 = WeightToTransmit(GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_StopDiff1Weight"))
        StopDiff2 = WeightToTransmit(GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_StopDiff2Weight"))
        StopDiff3 = WeightToTransmit(GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_StopDiff3Weight"))
        StopDiff4 = WeightToTransmit(GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_StopDiff4Weight"))
        Optimize = GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_Optimizer")
        ValveCloseTime = GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_ValveCloseTime")
        Feed_Tare = GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_FeedTare")
        OperatingMode = GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_OperatingMode")
        FeedRateUpdateMode = GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_FeedRateUpdateMode")
        FeedRate1 = WeightToTransmit(GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_FeedRate1"))
        FeedRate2 = WeightToTransmit(GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_FeedRate2"))
        FeedRate3 = WeightToTransmit(GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_FeedRate3"))
        FeedRate4 = WeightToTransmit(GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_FeedRate4"))
    End Sub

    ''' <summary>
    ''' Performs no checks: it copies the pre-change table, writes the new value into that copy at
    ''' row_num and col_num, and reports No_Errors. The same member object is filled and returned on
    ''' every call, so a caller keeping an earlier result sees it overwritten.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.No_Errors
        m_objCheckValidationResult.ErrorMsg = ""
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        Return m_objCheckValidationResult
    End Function

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        ' Resets the shared result first, so any row not matched below reports 0 to 0 with an
        ' empty message.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        ' The key is the text of column 0 up to the first period, so a label such as
        ' "SysPar_FeedScaleProgram_FeedRate1.x" still matches the FeedRate1 case.
        Select Case CStr(dt_table.Rows(row_num)(0)).Split(".")(0)
            ' Limits are written in transmit units and converted with WeightToView(..., False), so
            ' the grid bounds follow the same display conversion as the weight cells. For example,
            ' MaxPortion ranges from WeightToView(0) to WeightToView(9999).
            Case "SysPar_FeedScaleProgram_MaxPortionWeight"

                m_objNumricMinMaxValue.MinValue = WeightToView(0, False)
                m_objNumricMinMaxValue.MaxValue = WeightToView(9999, False)
            ' All four StopDiff rows share one range, 0 to 8 before conversion.
            Case "SysPar_FeedScaleProgram_StopDiff1Weight", "SysPar_FeedScaleProgram_StopDiff2Weight", "SysPar_FeedScaleProgram_StopDiff3Weight", "SysPar_FeedScaleProgram_StopDiff4Weight"
                m_objNumricMinMaxValue.MinValue = WeightToView(0, False)
                m_objNumricMinMaxValue.MaxValue = WeightToView(8, False)
            ' All four FeedRate rows share one range, 0 to 999 before conversion. Time, the Byte
            ' rows, NotEmptyTime and Feed_Tare fall through with no case and keep 0 to 0.
            Case "SysPar_FeedScaleProgram_FeedRate1", "SysPar_FeedScaleProgram_FeedRate2", "SysPar_FeedScaleProgram_FeedRate3", "SysPar_FeedScaleProgram_FeedRate4"
                m_objNumricMinMaxValue.MinValue = WeightToView(0, False)
                m_objNumricMinMaxValue.MaxValue = WeightToView(999, False)

        End Select
        Return m_objNumricMinMaxValue
    End Function

End Class
