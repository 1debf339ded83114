''' <summary>
''' Holds a four-row table of paired nest entries, each a time and a duration, for controller table
''' command 75, and moves it between the controller buffer, the datagrid and the struct array.
''' CopyData serializes the array in a fixed order through one running index.
''' ConvertDataFromStructureToDataTable fills the grid and records its values with UpdateHelpArray,
''' and UpdateStruct reads edited cells back into the array. CheckValidation tests each cell edit
''' against the other entry in the same row, and rejects it by restoring the value kept in
''' help_array. TableMenuCanBeDisplay and the row count both depend on connected "NestOpen" devices.
''' </summary>
Public Class Nests
    Inherits cPlatinumProTable

    '#Region "Private Members"
    Private NEST1_COLUMN As Byte = 1
    ''' <summary>
    ''' These are the datagrid column indexes read by CheckValidation. Column 0 holds only the row
    ''' number, so columns 1-2 are the first entry's time and duration and columns 3-4 are the
    ''' second entry's.
    ''' </summary>
    Private NEST2_COLUMN As Byte = 2
    Private NEST3_COLUMN As Byte = 3
    Private NEST4_COLUMN As Byte = 4
    '#End Region

    Public Structure Nest_Struct
        ''' <summary>
        ''' The time is stored as a number and passes through FromNumToTime and FromTimeToNum on its
        ''' way to and from the grid.
        ''' </summary>
        Dim nest_time As Integer
        Dim nest_duration As Short
    End Structure

    ''' <summary>
    ''' The first index is the grid row (0 to 3) and the second selects one of the two entries shown
    ''' side by side in that row, giving eight elements.
    ''' </summary>
    Dim Nest(3, 1) As Nest_Struct
    ''' <summary>
    ''' This is set from the connected "NestOpen" device count, while the grid row count stays fixed
    ''' at m_intTableTotalRows = 4.
    ''' </summary>
    Private NumberOfLines As Integer = 0

    Sub New()
        MyBase.New()

        ' The table's size is read from the controller rather than fixed here.
        m_intTableCommandID = 75
        m_boolReadTableSizeFromController = True

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        ' The same Ndx, starting at 1, is handed to all sixteen calls, so their order defines the
        ' buffer layout.
        Dim Ndx As Integer = 1

        'Nest open time
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(0, 0).nest_time, data_direction, Ndx)
        ' All eight times come first, row by row, with entry 0 before entry 1 in each row.
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(0, 1).nest_time, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(1, 0).nest_time, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(1, 1).nest_time, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(2, 0).nest_time, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(2, 1).nest_time, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(3, 0).nest_time, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(3, 1).nest_time, data_direction, Ndx)

        'Nest duration
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(0, 0).nest_duration, data_direction, Ndx)
        ' The durations follow in the same row and entry order.
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(0, 1).nest_duration, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(1, 0).nest_duration, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(1, 1).nest_duration, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(2, 0).nest_duration, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(2, 1).nest_duration, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(3, 0).nest_duration, data_direction, Ndx)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Nest(3, 1).nest_duration, data_direction, Ndx)

    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        NumberOfLines = CInt(m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("NestOpen", CType(1, DalnoMex.TypeOfIO)))
        ' The five columns are the row number plus a time and a duration for each of the two
        ' entries.
        m_intTableTotalColumns = 5 'Columns displayed in datagrid.
        m_intTableTotalRows = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)

        For rows_counter As Integer = 0 To m_intTableTotalRows - 1
            ' The row label is 1-based even though rows_counter starts at 0.
            dg_table.AddData(rows_counter + 1, rows_counter, 0)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(Nest(rows_counter, 0).nest_time), rows_counter, 1)
            dg_table.AddData(Nest(rows_counter, 0).nest_duration, rows_counter, 2)
            dg_table.AddData(DalnoMex.Utilities.FromNumToTime(Nest(rows_counter, 1).nest_time), rows_counter, 3)
            dg_table.AddData(Nest(rows_counter, 1).nest_duration, rows_counter, 4)

        Next

        ' This snapshot of the grid values is what CheckValidation restores a rejected cell from.
        MyBase.UpdateHelpArray(dg_table)

    End Sub



    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        For rows_counter As Integer = 0 To m_intTableTotalRows - 1
            ' The column mapping mirrors ConvertDataFromStructureToDataTable, and FromTimeToNum
            ' undoes the display conversion.
            Nest(rows_counter, 0).nest_time = CInt(DalnoMex.Utilities.FromTimeToNum(dg_table.Item(rows_counter, 1, -1)))
            Nest(rows_counter, 0).nest_duration = dg_table.Item(rows_counter, 2, -1)
            Nest(rows_counter, 1).nest_time = CInt(DalnoMex.Utilities.FromTimeToNum(dg_table.Item(rows_counter, 3, -1)))
            Nest(rows_counter, 1).nest_duration = dg_table.Item(rows_counter, 4, -1)

        Next

    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        ' Every cell gets zero limits and an empty message, whatever the row and column.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim NextDateTime, NestDateTime, CurrDateTime As DateTime
        Dim NextDuration, NestDuration As Integer
        Dim SendError As Boolean = False
        'if the change has involve nest out , need to check the current date and time
        'beacuse this 2 components are depenedent on others
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.None
        m_objCheckValidationResult.ErrorMsg = ""

        'converting to int value
        NextDateTime = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(NEST1_COLUMN)
        NextDuration = CShort(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(NEST2_COLUMN))


        ' The current values are read from a copy of the pre-edit table, so the original table is
        ' untouched until the result is applied.
        NestDateTime = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(NEST3_COLUMN)
        NestDuration = CShort(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(NEST4_COLUMN))

        CurrDateTime = Date.Now()

        'clearing milliseconds of date time
        Dim Temp As DateTime = New DateTime(CurrDateTime.Year, CurrDateTime.Month, CurrDateTime.Day, NestDateTime.Hour, NestDateTime.Minute, NestDateTime.Second, 0)
        ' Both times are rebased onto today's date with milliseconds cleared, so the overlap test
        ' compares only times of day.
        NextDateTime = New DateTime(CurrDateTime.Year, CurrDateTime.Month, CurrDateTime.Day, NextDateTime.Hour, NextDateTime.Minute, NextDateTime.Second, 0)
        NestDateTime = Temp


        'updating the relevant values
        Select Case col_num
            ' Only the edited column is replaced by the parsed new value, and the other three keep
            ' their pre-edit values.
            Case NEST1_COLUMN
                NextDateTime = DateTime.Parse(value)
            Case NEST2_COLUMN
                NextDuration = Int32.Parse(value)
            Case NEST3_COLUMN
                NestDateTime = DateTime.Parse(value)
            Case NEST4_COLUMN
                NestDuration = Int32.Parse(value)
        End Select

        'checking when seting the next value. the nest out values and the next in value cannot be puting time between each other

        If NextDateTime.AddSeconds(NextDuration) > NestDateTime AndAlso NextDateTime < NestDateTime.AddSeconds(NestDuration) Then
            ' Two intervals overlap when each starts before the other ends. For example, 08:00 for
            ' 600 s and 08:05 for 300 s give 08:10 > 08:05 and 08:00 < 08:10, so the edit is
            ' flagged.
            SendError = True
        End If




        ' If either duration is zero or less, the edit is accepted even when the start times
        ' clash.
        If SendError AndAlso NextDuration > 0 AndAlso NestDuration > 0 Then
            m_objCheckValidationResult.ErrorMsg = "LangKey_NestErrMessage"
            m_objCheckValidationResult.ErrorCode = CType(DalnoMex.CheckValidErrorCodes.Nest, DalnoMex.CheckValidErrorCodes) '-9997
            ' On rejection the cell reverts to its last accepted value and the Nest error code is
            ' returned with a language key as the message.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            ' An accepted value also updates help_array, so a later rejection reverts to this
            ' value.
            help_array(row_num, col_num) = value
        End If

        Return m_objCheckValidationResult

    End Function

    Public Overrides Function TableMenuCanBeDisplay() As String
        ' An empty string allows the menu to show, and otherwise the message key explains why it
        ' cannot.
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestOpen", CType(1, DalnoMex.TypeOfIO)) = True Then
            Return String.Empty
        Else
            Return "PP_Message_Nest"
        End If
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        Dim result As Integer

        'Setting the Table Preferences
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        'Calculating the Needed rows number
        result = CInt(m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("NestOpen", CType(1, DalnoMex.TypeOfIO)))
        ' This recomputes the device count after base initialization, the same way
        ' SetRowsAndColsNum does.
        NumberOfLines = result

    End Sub

End Class
