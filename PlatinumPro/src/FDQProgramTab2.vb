' Holds one record of egg counts, flock losses and environmental readings for a controller table,
' and moves it between a packed buffer, a two-column grid and back. CopyData exchanges the record
' with conv_buf in a fixed field sequence. ConvertDataFromStructureToDataTable puts each field
' into column 1 of its own row, 0 to 32, and converts weights and temperatures for display.
' UpdateStruct reads the same rows back and converts them for transmission. CheckValidation writes
' accepted edits into a copy of the earlier table and into help_array, so row numbers must agree
' among these methods and the 33 rows set in SetRowsAndColsNum.
Imports DalnoMex



Public Class FDQProgramTab2
    Inherits cPlatinumProTable

    Protected combo_rows As New List(Of Object)
    Protected Decimal_rows As New List(Of Object)


    ''' <summary>
    ''' The one record shared by CopyData, ConvertDataFromStructureToDataTable and UpdateStruct;
    ''' each method reads or overwrites it in place.
    ''' </summary>
    Private m_structProgram As FDQ_PROGRAM


#Region " Structures Area "

    ''' <summary>
    ''' Groups the three parts of the record. The buffer order comes from the call order in
    ''' CopyData, and the grid rows come from the row numbers in the fill and read methods, not from
    ''' this declaration.
    ''' </summary>
    Private Structure FDQ_PROGRAM
        Public EGGS_COLLECTION As Egg
        Public FLOCK_COLLECTION As Flock
        Public ENVIRONMENTAL_COLLECTION As Environmental

    End Structure
    ''' <summary>
    ''' Seven integer counts and one Single weight, shown in rows 0 to 7 in declaration order.
    ''' EggWeight in row 7 is the only field here that passes through a weight conversion.
    ''' </summary>
    Private Structure Egg
        Public FloorEggs As Integer
        Public CrackedEggs As Integer
        Public DoubleYolks As Integer
        Public UnusaableEggs As Integer
        Public Category1 As Integer
        Public Category2 As Integer
        Public Category3 As Integer
        Public EggWeight As Single


    End Structure
    ''' <summary>
    ''' Twelve integer counts, six for males and then six for females, shown in rows 8 to 19 in
    ''' declaration order.
    ''' </summary>
    Private Structure Flock
        Public DeadMales As Integer
        Public MaleCullsLeg As Integer
        Public MaleCullsOther As Integer
        Public MaleCullsSelection As Integer
        Public MaleCullsSexError As Integer
        Public MaleCullsLab As Integer
        Public DeadFemales As Integer
        Public FemaleCullsLeg As Integer
        Public FemaleCullsOther As Integer
        Public FemaleCullsSelection As Integer
        Public FemaleCullsSexError As Integer
        Public FemaleCullsLab As Integer

    End Structure
    ''' <summary>
    ''' Eleven Single readings followed by two Integer fields, shown in rows 20 to 32. With the egg
    ''' and flock fields this gives 8 + 12 + 13 = 33 rows.
    ''' </summary>
    Private Structure Environmental
        Public EggRoomTemperatureHigh As Single
        Public EggRoomTemperatureLow As Single
        Public MaleFeed As Single
        Public FemaleFeed As Single
        Public FemaleWeight As Single
        Public FemaleUniformity As Single
        Public FemaleCV As Single
        Public MaleWeight As Single
        Public MaleUniformity As Single
        Public MaleCV As Single
        Public WaterPh As Single
        Public GrowthDay As Integer
        Public FlockNumber As Integer


    End Structure

#End Region
    ''' <summary>
    ''' Sets the command ID for this table, which UpdateStruct also passes to WriteErrorToFile when
    ''' logging, and turns off column headers and send-to for the grid.
    ''' </summary>
    Public Sub New()


        m_intTableCommandID = 327
        _ShowColumnsHeader = False
        enable_send_to = False

    End Sub
    ''' <summary>
    ''' One list of calls serves both values of data_direction. Every call shares the same index
    ''' variable, which starts at 1. Because of that, adding, removing or reordering a call changes
    ''' where every later field lands in conv_buf.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1

        '[Egg]
        ElementConverterA(conv_buf, m_structProgram.EGGS_COLLECTION.FloorEggs, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.EGGS_COLLECTION.CrackedEggs, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.EGGS_COLLECTION.DoubleYolks, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.EGGS_COLLECTION.UnusaableEggs, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.EGGS_COLLECTION.Category1, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.EGGS_COLLECTION.Category2, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.EGGS_COLLECTION.Category3, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.EGGS_COLLECTION.EggWeight, data_direction, index)


        '[Flock]
        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.DeadMales, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.MaleCullsLeg, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.MaleCullsOther, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.MaleCullsSelection, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.MaleCullsSexError, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.MaleCullsLab, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.DeadFemales, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.FemaleCullsLeg, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.FemaleCullsOther, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.FemaleCullsSelection, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.FemaleCullsSexError, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.FLOCK_COLLECTION.FemaleCullsLab, data_direction, index)


        '[Environmental]
        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureHigh, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureLow, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.MaleFeed, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleFeed, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleWeight, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleUniformity, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleCV, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.MaleWeight, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.MaleUniformity, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.MaleCV, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.WaterPh, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.GrowthDay, data_direction, index)

        ElementConverterA(conv_buf, m_structProgram.ENVIRONMENTAL_COLLECTION.FlockNumber, data_direction, index)

    End Sub

    ''' <summary>
    ''' Column 0 is left to the grid, and values go in column 1. The 33 rows must match the highest
    ''' row index, 32, used by the fill and read methods.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 33
    End Sub

    ''' <summary>
    ''' Writes only column 1, one field per row, in the same order as CopyData. SelectedLanguage has
    ''' no effect on the values placed here.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)


        'Egg
        dg_table.AddData(m_structProgram.EGGS_COLLECTION.FloorEggs, 0, 1)
        dg_table.AddData(m_structProgram.EGGS_COLLECTION.CrackedEggs, 1, 1)
        dg_table.AddData(m_structProgram.EGGS_COLLECTION.DoubleYolks, 2, 1)
        dg_table.AddData(m_structProgram.EGGS_COLLECTION.UnusaableEggs, 3, 1)
        dg_table.AddData(m_structProgram.EGGS_COLLECTION.Category1, 4, 1)
        dg_table.AddData(m_structProgram.EGGS_COLLECTION.Category2, 5, 1)
        dg_table.AddData(m_structProgram.EGGS_COLLECTION.Category3, 6, 1)
        ' Egg weight is passed through WeightToView with False before display. UpdateStruct
        ' reverses this for row 7 with WeightToTransmit.
        dg_table.AddData(WeightToView(m_structProgram.EGGS_COLLECTION.EggWeight, False), 7, 1)

        'Flock
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.DeadMales, 8, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.MaleCullsLeg, 9, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.MaleCullsOther, 10, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.MaleCullsSelection, 11, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.MaleCullsSexError, 12, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.MaleCullsLab, 13, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.DeadFemales, 14, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.FemaleCullsLeg, 15, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.FemaleCullsOther, 16, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.FemaleCullsSelection, 17, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.FemaleCullsSexError, 18, 1)
        dg_table.AddData(m_structProgram.FLOCK_COLLECTION.FemaleCullsLab, 19, 1)

        'Environmental
        dg_table.AddData(TempToView(m_structProgram.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureHigh, False), 20, 1)

        dg_table.AddData(TempToView(m_structProgram.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureLow, False), 21, 1)

        ' Feed amounts and bird weights in rows 22, 23, 24 and 27 share the weight conversion used
        ' for egg weight.
        dg_table.AddData(WeightToView(m_structProgram.ENVIRONMENTAL_COLLECTION.MaleFeed, False), 22, 1)

        dg_table.AddData(WeightToView(m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleFeed, False), 23, 1)

        dg_table.AddData(WeightToView(m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleWeight, False), 24, 1)

        ' Uniformity, CV, water pH, growth day and flock number are shown exactly as stored, with
        ' no unit conversion.
        dg_table.AddData(m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleUniformity, 25, 1)
        dg_table.AddData(m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleCV, 26, 1)

        dg_table.AddData(WeightToView(m_structProgram.ENVIRONMENTAL_COLLECTION.MaleWeight, False), 27, 1)

        dg_table.AddData(m_structProgram.ENVIRONMENTAL_COLLECTION.MaleUniformity, 28, 1)
        dg_table.AddData(m_structProgram.ENVIRONMENTAL_COLLECTION.MaleCV, 29, 1)
        dg_table.AddData(m_structProgram.ENVIRONMENTAL_COLLECTION.WaterPh, 30, 1)
        dg_table.AddData(m_structProgram.ENVIRONMENTAL_COLLECTION.GrowthDay, 31, 1)
        dg_table.AddData(m_structProgram.ENVIRONMENTAL_COLLECTION.FlockNumber, 32, 1)

        ' Runs after every cell is written, so help_array is rebuilt from the complete table and
        ' not from a partly filled one.
        UpdateHelpArray(dg_table)

    End Sub


    ''' <summary>
    ''' Ignores all its arguments and gives every cell the same range of 0 to 9999 with an empty
    ''' message. It fills and returns the shared m_objNumricMinMaxValue, so each caller receives the
    ''' same object.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, _
                                             ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject


        m_objNumricMinMaxValue.MaxValue = 9999


        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Return m_objNumricMinMaxValue


    End Function

    ''' <summary>
    ''' Reads column 1 of rows 0 to 32 back into the record, using the same row mapping as
    ''' ConvertDataFromStructureToDataTable. CInt rounds half to even, so a cell holding 12.5 stores
    ''' 12 and a cell holding 13.5 stores 14.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try

            'Egg
            m_structProgram.EGGS_COLLECTION.FloorEggs = CInt(dg_table.Item(0, 1, -1))
            m_structProgram.EGGS_COLLECTION.CrackedEggs = CInt(dg_table.Item(1, 1, -1))
            m_structProgram.EGGS_COLLECTION.DoubleYolks = CInt(dg_table.Item(2, 1, -1))
            m_structProgram.EGGS_COLLECTION.UnusaableEggs = CInt(dg_table.Item(3, 1, -1))
            m_structProgram.EGGS_COLLECTION.Category1 = CInt(dg_table.Item(4, 1, -1))
            m_structProgram.EGGS_COLLECTION.Category2 = CInt(dg_table.Item(5, 1, -1))
            m_structProgram.EGGS_COLLECTION.Category3 = CInt(dg_table.Item(6, 1, -1))
            ' Display weight is turned back into the transmitted form, matching the WeightToView
            ' call used for row 7.
            m_structProgram.EGGS_COLLECTION.EggWeight = Me.WeightToTransmit(CType(dg_table.Item(7, 1, -1), Single))

            'Flock
            m_structProgram.FLOCK_COLLECTION.DeadMales = CInt(dg_table.Item(8, 1, -1))
            m_structProgram.FLOCK_COLLECTION.MaleCullsLeg = CInt(dg_table.Item(9, 1, -1))
            m_structProgram.FLOCK_COLLECTION.MaleCullsOther = CInt(dg_table.Item(10, 1, -1))
            m_structProgram.FLOCK_COLLECTION.MaleCullsSelection = CInt(dg_table.Item(11, 1, -1))
            m_structProgram.FLOCK_COLLECTION.MaleCullsSexError = CInt(dg_table.Item(12, 1, -1))
            m_structProgram.FLOCK_COLLECTION.MaleCullsLab = CInt(dg_table.Item(13, 1, -1))
            m_structProgram.FLOCK_COLLECTION.DeadFemales = CInt(dg_table.Item(14, 1, -1))
            m_structProgram.FLOCK_COLLECTION.FemaleCullsLeg = CInt(dg_table.Item(15, 1, -1))
            m_structProgram.FLOCK_COLLECTION.FemaleCullsOther = CInt(dg_table.Item(16, 1, -1))
            m_structProgram.FLOCK_COLLECTION.FemaleCullsSelection = CInt(dg_table.Item(17, 1, -1))
            m_structProgram.FLOCK_COLLECTION.FemaleCullsSexError = CInt(dg_table.Item(18, 1, -1))
            m_structProgram.FLOCK_COLLECTION.FemaleCullsLab = CInt(dg_table.Item(19, 1, -1))

            'Environmental
            m_structProgram.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureHigh = Me.TempToTransmit(CType(dg_table.Item(20, 1, -1), Single))

            m_structProgram.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureLow = Me.TempToTransmit(CType(dg_table.Item(21, 1, -1), Single))

            m_structProgram.ENVIRONMENTAL_COLLECTION.MaleFeed = Me.WeightToTransmit(CType(dg_table.Item(22, 1, -1), Single))

            m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleFeed = Me.WeightToTransmit(CType(dg_table.Item(23, 1, -1), Single))

            m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleWeight = Me.WeightToTransmit(CType(dg_table.Item(24, 1, -1), Single))

            ' Uniformity, CV and pH are read as plain Single values, the same form in which they
            ' were displayed.
            m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleUniformity = CSng(dg_table.Item(25, 1, -1))
            m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleCV = CSng(dg_table.Item(26, 1, -1))

            m_structProgram.ENVIRONMENTAL_COLLECTION.MaleWeight = Me.WeightToTransmit(CType(dg_table.Item(27, 1, -1), Single))

            m_structProgram.ENVIRONMENTAL_COLLECTION.MaleUniformity = CSng(dg_table.Item(28, 1, -1))
            m_structProgram.ENVIRONMENTAL_COLLECTION.MaleCV = CSng(dg_table.Item(29, 1, -1))
            m_structProgram.ENVIRONMENTAL_COLLECTION.WaterPh = CSng(dg_table.Item(30, 1, -1))
            m_structProgram.ENVIRONMENTAL_COLLECTION.GrowthDay = CInt(dg_table.Item(31, 1, -1))
            m_structProgram.ENVIRONMENTAL_COLLECTION.FlockNumber = CInt(dg_table.Item(32, 1, -1))

        Catch ex As Exception
            ' A cell that cannot be converted ends the read at that row. Fields assigned before it
            ' keep their new values, and later fields keep their old ones. The caller's
            ' AbortTransmit flag is set and the exception text is logged under this table's
            ' command ID.
            AbortTransmit = True
            WriteErrorToFile("FDQ", "UpdateStructCondition", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, 0, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Checks only what CheckDefaultValidation checks. The 0 to 9999 range from GetMinMaxValue is
    ''' not applied here, and max_val and min_val take no part in the result.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim max_val As Object = 0
        Dim min_val As Object = 9999

        ' DataTable.Copy produces a separate table, so writing the edit into it leaves
        ' TableDataBeforeChange unchanged.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy

        ' The result is reset on every call because m_objCheckValidationResult is a shared object
        ' that keeps values from earlier checks.
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Seccess
        m_objCheckValidationResult.ErrorMsg = ""

        ' When the default check fails, the method returns before the value reaches the copy or
        ' help_array, so neither records the edit.
        If Me.CheckDefaultValidation(value) <> CheckValidErrorCodes.Seccess Then Return m_objCheckValidationResult

        ' The edited cell is stored as the raw string it came in as. It only becomes a number
        ' later, when UpdateStruct converts it.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        ' Keeps help_array in step with the table copy at the same row and column, matching the
        ' array UpdateHelpArray builds when the grid is filled.
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult

    End Function

End Class
