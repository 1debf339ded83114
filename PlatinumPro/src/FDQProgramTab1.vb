' Keeps one set of daily egg, flock and environmental figures in m_structProgram and moves it
' between a transfer buffer and a two-column grid of 33 rows. CopyData reads or writes the fields
' through conv_buf in a fixed order. ConvertDataFromStructureToDataTable puts each field in column
' 1 of rows 0 to 32 and converts weights and temperatures for display. UpdateStruct reads the same
' cells back and converts those fields for transmission, restoring the old values if any cell
' cannot be cast. The field order in CopyData, the row indexes in both grid methods and the row
' count in SetRowsAndColsNum must all stay in step.
Imports DalnoMex
Imports DalnoMex.Utilities


Public Class FDQProgramTab1
    Inherits cPlatinumProTable

    Protected combo_rows As New List(Of Object)
    Protected Decimal_rows As New List(Of Object)
    ''' <summary>
    ''' Holds the values shared by every method below: CopyData moves them to and from the buffer,
    ''' the grid methods show and refill them, and UpdateStruct snapshots and restores them.
    ''' </summary>
    Private m_structProgram As FDQ_PROGRAM

    ''' <summary>
    ''' Fills grid rows 0 to 7, in field order; EggWeight is held in transmit units and passes
    ''' through WeightToView on display and WeightToTransmit on the way back.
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
    ''' Fills grid rows 8 to 19; all twelve are whole counts read back with CInt.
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
    ''' Fills grid rows 20 to 32. Temperatures, feeds and weights are held in transmit units and
    ''' converted for display; uniformity, CV, pH, growth day and flock number go to and from the
    ''' grid unconverted.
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
    ''' <summary>
    ''' Because this and its three members are structures, assigning an FDQ_PROGRAM copies all
    ''' nested fields by value, which is what lets UpdateStruct take and restore a snapshot with
    ''' plain assignments.
    ''' </summary>
    Private Structure FDQ_PROGRAM
        Public EGGS_COLLECTION As Egg
        Public FLOCK_COLLECTION As Flock
        Public ENVIRONMENTAL_COLLECTION As Environmental
    End Structure

    ''' <summary>
    ''' The table command ID set here is also passed to WriteErrorToFile when UpdateStruct logs a
    ''' failed cast.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 315
        _ShowColumnsHeader = False
        enable_send_to = False

    End Sub

    ''' <summary>
    ''' The call order is the buffer layout: egg fields, then flock, then environmental, the same
    ''' sequence as grid rows 0 to 32. Inserting or reordering a call shifts every later field in
    ''' the buffer, so a new field must be added here and at the matching row in both grid methods.
    ''' The same row variable, starting at 1, is handed to each call.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim row As Integer = 1
        With m_structProgram
            ElementConverterA(conv_buf, .EGGS_COLLECTION.FloorEggs, data_direction, row)
            ElementConverterA(conv_buf, .EGGS_COLLECTION.CrackedEggs, data_direction, row)
            ElementConverterA(conv_buf, .EGGS_COLLECTION.DoubleYolks, data_direction, row)
            ElementConverterA(conv_buf, .EGGS_COLLECTION.UnusaableEggs, data_direction, row)
            ElementConverterA(conv_buf, .EGGS_COLLECTION.Category1, data_direction, row)
            ElementConverterA(conv_buf, .EGGS_COLLECTION.Category2, data_direction, row)
            ElementConverterA(conv_buf, .EGGS_COLLECTION.Category3, data_direction, row)
            ElementConverterA(conv_buf, .EGGS_COLLECTION.EggWeight, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.DeadMales, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.MaleCullsLeg, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.MaleCullsOther, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.MaleCullsSelection, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.MaleCullsSexError, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.MaleCullsLab, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.DeadFemales, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.FemaleCullsLeg, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.FemaleCullsOther, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.FemaleCullsSelection, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.FemaleCullsSexError, data_direction, row)
            ElementConverterA(conv_buf, .FLOCK_COLLECTION.FemaleCullsLab, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.EggRoomTemperatureHigh, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.EggRoomTemperatureLow, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.MaleFeed, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.FemaleFeed, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.FemaleWeight, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.FemaleUniformity, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.FemaleCV, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.MaleWeight, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.MaleUniformity, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.MaleCV, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.WaterPh, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.GrowthDay, data_direction, row)
            ElementConverterA(conv_buf, .ENVIRONMENTAL_COLLECTION.FlockNumber, data_direction, row)

        End With
    End Sub

    ''' <summary>
    ''' The 33 rows match the 33 fields (rows 0 to 32); values sit only in column 1.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 33
    End Sub

    ''' <summary>
    ''' Each field goes to column 1 at a fixed row index that UpdateStruct reads back from. Weight
    ''' and temperature rows are converted with the second argument False; the other rows are shown
    ''' as stored.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As Lang)
        With m_structProgram
            dg_table.AddData(.EGGS_COLLECTION.FloorEggs, 0, 1)
            dg_table.AddData(.EGGS_COLLECTION.CrackedEggs, 1, 1)
            dg_table.AddData(.EGGS_COLLECTION.DoubleYolks, 2, 1)
            dg_table.AddData(.EGGS_COLLECTION.UnusaableEggs, 3, 1)
            dg_table.AddData(.EGGS_COLLECTION.Category1, 4, 1)
            dg_table.AddData(.EGGS_COLLECTION.Category2, 5, 1)
            dg_table.AddData(.EGGS_COLLECTION.Category3, 6, 1)
            ' Row 7 is the only converted egg field; rows 0 to 6 are raw counts.
            dg_table.AddData(WeightToView(.EGGS_COLLECTION.EggWeight, False), 7, 1)
            dg_table.AddData(.FLOCK_COLLECTION.DeadMales, 8, 1)
            dg_table.AddData(.FLOCK_COLLECTION.MaleCullsLeg, 9, 1)
            dg_table.AddData(.FLOCK_COLLECTION.MaleCullsOther, 10, 1)
            dg_table.AddData(.FLOCK_COLLECTION.MaleCullsSelection, 11, 1)
            dg_table.AddData(.FLOCK_COLLECTION.MaleCullsSexError, 12, 1)
            dg_table.AddData(.FLOCK_COLLECTION.MaleCullsLab, 13, 1)
            dg_table.AddData(.FLOCK_COLLECTION.DeadFemales, 14, 1)
            dg_table.AddData(.FLOCK_COLLECTION.FemaleCullsLeg, 15, 1)
            dg_table.AddData(.FLOCK_COLLECTION.FemaleCullsOther, 16, 1)
            dg_table.AddData(.FLOCK_COLLECTION.FemaleCullsSelection, 17, 1)
            dg_table.AddData(.FLOCK_COLLECTION.FemaleCullsSexError, 18, 1)
            dg_table.AddData(.FLOCK_COLLECTION.FemaleCullsLab, 19, 1)
            ' Rows 20 and 21 are the only temperature rows; UpdateStruct reads them back through
            ' TempToTransmit.
            dg_table.AddData(TempToView(.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureHigh, False), 20, 1)
            dg_table.AddData(TempToView(.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureLow, False), 21, 1)
            dg_table.AddData(WeightToView(.ENVIRONMENTAL_COLLECTION.MaleFeed, False), 22, 1)
            dg_table.AddData(WeightToView(.ENVIRONMENTAL_COLLECTION.FemaleFeed, False), 23, 1)
            dg_table.AddData(WeightToView(.ENVIRONMENTAL_COLLECTION.FemaleWeight, False), 24, 1)
            ' Uniformity and CV rows sit between the weight rows and are not converted, so rows
            ' 25, 26, 28 and 29 show the stored number directly.
            dg_table.AddData(.ENVIRONMENTAL_COLLECTION.FemaleUniformity, 25, 1)
            dg_table.AddData(.ENVIRONMENTAL_COLLECTION.FemaleCV, 26, 1)
            dg_table.AddData(WeightToView(.ENVIRONMENTAL_COLLECTION.MaleWeight, False), 27, 1)
            dg_table.AddData(.ENVIRONMENTAL_COLLECTION.MaleUniformity, 28, 1)
            dg_table.AddData(.ENVIRONMENTAL_COLLECTION.MaleCV, 29, 1)
            dg_table.AddData(.ENVIRONMENTAL_COLLECTION.WaterPh, 30, 1)
            dg_table.AddData(.ENVIRONMENTAL_COLLECTION.GrowthDay, 31, 1)
            dg_table.AddData(.ENVIRONMENTAL_COLLECTION.FlockNumber, 32, 1)

        End With
        ' Refreshes help_array from the filled grid, so it matches the displayed values before
        ' CheckValidation starts writing accepted edits into it.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Every row and column gets the same bounds, 0 to 9999, with no message; none of the arguments
    ''' is looked at.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 9999
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Return (m_objNumricMinMaxValue)
    End Function

    ''' <summary>
    ''' Reads column 1 of rows 0 to 32 back into the structure, using the same row indexes as
    ''' ConvertDataFromStructureToDataTable and undoing the display conversions with the matching
    ''' transmit conversions.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' A by-value copy of the whole structure, taken before any field is overwritten.
        Dim previousProgram As FDQ_PROGRAM = m_structProgram
        Try
            With m_structProgram
                ' If a cast fails partway, every field is restored to its previous value, the
                ' error is logged and AbortTransmit is set.
                .EGGS_COLLECTION.FloorEggs = CInt(dg_table(0, 1))
                ' CInt rounds half to even, so a cell holding 2.5 stores 2 and one holding 3.5
                ' stores 4; a cell that is empty or not numeric throws and goes to the Catch.
                .EGGS_COLLECTION.CrackedEggs = CInt(dg_table(1, 1))
                .EGGS_COLLECTION.DoubleYolks = CInt(dg_table(2, 1))
                .EGGS_COLLECTION.UnusaableEggs = CInt(dg_table(3, 1))
                .EGGS_COLLECTION.Category1 = CInt(dg_table(4, 1))
                .EGGS_COLLECTION.Category2 = CInt(dg_table(5, 1))
                .EGGS_COLLECTION.Category3 = CInt(dg_table(6, 1))
                ' The cell is cast to Single first and then converted, so a cell showing 62.5
                ' becomes 62.5 before WeightToTransmit turns it into the stored unit.
                .EGGS_COLLECTION.EggWeight = Me.WeightToTransmit(CSng(dg_table(7, 1)))
                .FLOCK_COLLECTION.DeadMales = CInt(dg_table(8, 1))
                .FLOCK_COLLECTION.MaleCullsLeg = CInt(dg_table(9, 1))
                .FLOCK_COLLECTION.MaleCullsOther = CInt(dg_table(10, 1))
                .FLOCK_COLLECTION.MaleCullsSelection = CInt(dg_table(11, 1))
                .FLOCK_COLLECTION.MaleCullsSexError = CInt(dg_table(12, 1))
                .FLOCK_COLLECTION.MaleCullsLab = CInt(dg_table(13, 1))
                .FLOCK_COLLECTION.DeadFemales = CInt(dg_table(14, 1))
                .FLOCK_COLLECTION.FemaleCullsLeg = CInt(dg_table(15, 1))
                .FLOCK_COLLECTION.FemaleCullsOther = CInt(dg_table(16, 1))
                .FLOCK_COLLECTION.FemaleCullsSelection = CInt(dg_table(17, 1))
                .FLOCK_COLLECTION.FemaleCullsSexError = CInt(dg_table(18, 1))
                .FLOCK_COLLECTION.FemaleCullsLab = CInt(dg_table(19, 1))
                .ENVIRONMENTAL_COLLECTION.EggRoomTemperatureHigh = Me.TempToTransmit(CSng(dg_table(20, 1)))
                .ENVIRONMENTAL_COLLECTION.EggRoomTemperatureLow = Me.TempToTransmit(CSng(dg_table(21, 1)))
                .ENVIRONMENTAL_COLLECTION.MaleFeed = Me.WeightToTransmit(CSng(dg_table(22, 1)))
                .ENVIRONMENTAL_COLLECTION.FemaleFeed = Me.WeightToTransmit(CSng(dg_table(23, 1)))
                .ENVIRONMENTAL_COLLECTION.FemaleWeight = Me.WeightToTransmit(CSng(dg_table(24, 1)))
                ' Percent-like and pH values are stored exactly as typed, after the cast to
                ' Single.
                .ENVIRONMENTAL_COLLECTION.FemaleUniformity = CSng(dg_table(25, 1))
                .ENVIRONMENTAL_COLLECTION.FemaleCV = CSng(dg_table(26, 1))
                .ENVIRONMENTAL_COLLECTION.MaleWeight = Me.WeightToTransmit(CSng(dg_table(27, 1)))
                .ENVIRONMENTAL_COLLECTION.MaleUniformity = CSng(dg_table(28, 1))
                .ENVIRONMENTAL_COLLECTION.MaleCV = CSng(dg_table(29, 1))
                .ENVIRONMENTAL_COLLECTION.WaterPh = CSng(dg_table(30, 1))
                ' Growth day and flock number are whole numbers, so fractional input is rounded by
                ' CInt as above.
                .ENVIRONMENTAL_COLLECTION.GrowthDay = CInt(dg_table(31, 1))
                .ENVIRONMENTAL_COLLECTION.FlockNumber = CInt(dg_table(32, 1))

            End With


        Catch ex As Exception
            ' Without this, fields assigned before the failing cell would keep their new values
            ' while later ones kept the old ones.
            m_structProgram = previousProgram
            ' AbortTransmit is ByRef, so the caller sees this and can skip sending the half-read
            ' table.
            AbortTransmit = True
            ' The log entry carries the controller ID and the table command ID set in the
            ' constructor, plus the full exception text.
            WriteErrorToFile("FDQ", "UpdateStructCondition", CByte(m_intControllerID), m_intTableCommandID, ex.ToString, 0, False)
        End Try
    End Sub

    ''' <summary>
    ''' Works on a copy of the table as it was before the edit: the copy gets the new value only
    ''' when the default check passes, and the copy is returned to the caller.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim minValue As Object = 0
        Dim maxValue As Object = 9999

        ' DataTable.Copy copies both schema and rows, so writing the new value below does not
        ' touch the caller's table.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""

        ' When the default check fails, the result goes back holding the unchanged copy, and
        ' neither the copy nor help_array gets the new value.
        Dim retVal = CheckDefaultValidation(value)
        If retVal <> CheckValidErrorCodes.NoError Then
            Return (m_objCheckValidationResult)
        End If

        ' The accepted value is written at the same cell in both the returned copy and help_array,
        ' keeping help_array in step with what the grid will show.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return (m_objCheckValidationResult)

    End Function
End Class
