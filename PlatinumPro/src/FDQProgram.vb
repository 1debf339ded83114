' Holds one record of flock data as a nested structure: egg counts, male and female death and cull
' counts, and house, feed, water and body-weight readings. CopyData moves that record to or from
' conv_buf, one field at a time in a fixed order. ConvertDataFromStructureToDataTable shows each
' field in column 1 of its own grid row, from row 0 to row 34, in that same order. Edits are
' checked by CheckValidation and read back into the record by UpdateStruct. Field k of CopyData,
' grid row k and the k-th assignment in UpdateStruct must all refer to the same value, so any
' field added or moved has to be changed in all three places together.
Imports DalnoMex

Public Class FDQProgram
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Only groups the fields; the buffer layout comes from the order of the calls in CopyData, not
    ''' from the order of these declarations.
    ''' </summary>
    Private Structure FDQ_PROGRAM
        Dim EGGS_COLLECTION As Egg
        Dim FLOCK_COLLECTION As Flock
        Dim ENVIRONMENTAL_COLLECTION As Environmental
    End Structure
    ''' <summary>
    ''' The single record that every method here reads or writes: CopyData fills or sends it, the
    ''' grid is built from it, and UpdateStruct overwrites it from the grid.
    ''' </summary>
    Private m_structProgram As FDQ_PROGRAM

    ''' <summary>
    ''' Grid rows 0–7: seven Integer counts followed by the one Single, EggWeight, which is kept in
    ''' grams and converted for display.
    ''' </summary>
    Private Structure Egg
        Dim FloorEggs As Integer
        Dim CrackedEggs As Integer
        Dim DoubleYolks As Integer
        Dim UnusaableEggs As Integer
        Dim Category1 As Integer
        Dim Category2 As Integer
        Dim Category3 As Integer
        Dim EggWeight As Single                'gram
    End Structure

    ''' <summary>
    ''' Grid rows 8–19: twelve Integer counts, six for males and then six for females, each half in
    ''' the same sub-order (dead, leg, other, selection, sex error, lab).
    ''' </summary>
    Private Structure Flock
        Dim DeadMales As Integer
        Dim MaleCullsLeg As Integer
        Dim MaleCullsOther As Integer
        Dim MaleCullsSelection As Integer
        Dim MaleCullsSexError As Integer
        Dim MaleCullsLab As Integer
        Dim DeadFemales As Integer
        Dim FemaleCullsLeg As Integer
        Dim FemaleCullsOther As Integer
        Dim FemaleCullsSelection As Integer
        Dim FemaleCullsSexError As Integer
        Dim FemaleCullsLab As Integer
    End Structure

    ''' <summary>
    ''' Grid rows 20–34: fourteen Single readings followed by the Integer GrowthDay. Temperatures
    ''' (rows 20–23) and the feed and weight fields (rows 25, 26, 27, 30) go through unit
    ''' conversion; the other fields are shown and stored as they are.
    ''' </summary>
    Private Structure Environmental
        Dim HouseTemperatureHigh As Single
        Dim HouseTemperatureLow As Single
        Dim EggRoomTemperatureHigh As Single
        Dim EggRoomTemperatureLow As Single
        Dim WaterConsGallons As Single
        Dim MaleFeed As Single
        Dim FemaleFeed As Single
        Dim FemaleWeight As Single
        Dim FemaleUniformity As Single
        Dim FemaleCV As Single
        Dim MaleWeight As Single
        Dim MaleUniformity As Single
        Dim MaleCV As Single
        Dim WaterPh As Single
        Dim GrowthDay As Integer
    End Structure

    Protected combo_rows As New System.Collections.Generic.List(Of Object)
    Protected Decimal_rows As New System.Collections.Generic.List(Of Object)
    ''' <summary>
    ''' Sets table command 315, which UpdateStruct also writes into its error log, hides the column
    ''' header and turns off send-to for this table.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 315
        _ShowColumnsHeader = False
        enable_send_to = False
    End Sub

    ''' <summary>
    ''' The same sequence of calls serves both directions, so reading and writing always use the
    ''' same layout. One index, starting at 1, is handed to every call in turn, so each field's
    ''' place in conv_buf depends on all the calls before it. Inserting, removing or reordering a
    ''' line, or changing a field's declared type, shifts every later field.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.EGGS_COLLECTION.FloorEggs, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.EGGS_COLLECTION.CrackedEggs, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.EGGS_COLLECTION.DoubleYolks, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.EGGS_COLLECTION.UnusaableEggs, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.EGGS_COLLECTION.Category1, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.EGGS_COLLECTION.Category2, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.EGGS_COLLECTION.Category3, data_direction, index)       'integer 
        ' EggWeight is the only Single among the egg fields, placed between the Integer egg counts
        ' and the Integer flock counts.
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.EGGS_COLLECTION.EggWeight, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.DeadMales, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.MaleCullsLeg, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.MaleCullsOther, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.MaleCullsSelection, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.MaleCullsSexError, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.MaleCullsLab, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.DeadFemales, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.FemaleCullsLeg, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.FemaleCullsOther, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.FemaleCullsSelection, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.FemaleCullsSexError, data_direction, index)       'integer 
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.FLOCK_COLLECTION.FemaleCullsLab, data_direction, index)       'integer 
        ' The environmental block starts here; all fields up to WaterPh are Single, and GrowthDay,
        ' the last field, is Integer.
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.HouseTemperatureHigh, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.HouseTemperatureLow, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureHigh, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureLow, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.WaterConsGallons, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.MaleFeed, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleFeed, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleWeight, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleUniformity, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleCV, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.MaleWeight, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.MaleUniformity, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.MaleCV, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.WaterPh, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(Me.conv_buf, Me.m_structProgram.ENVIRONMENTAL_COLLECTION.GrowthDay, data_direction, index)       'integer 
    End Sub

    ''' <summary>
    ''' The 35 rows are the 8 egg, 12 flock and 15 environmental fields, matching rows 0–34 used by
    ''' both grid methods. Values sit in column 1 of the two columns.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 35
    End Sub

    ''' <summary>
    ''' Writes each field to column 1 of its row; this method never writes column 0. Egg weight,
    ''' feeds, body weights and temperatures are shown through WeightToView or TempToView. The other
    ''' fields are shown as stored.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        dg_table.AddData(Me.m_structProgram.EGGS_COLLECTION.FloorEggs, 0, 1)
        dg_table.AddData(Me.m_structProgram.EGGS_COLLECTION.CrackedEggs, 1, 1)
        dg_table.AddData(Me.m_structProgram.EGGS_COLLECTION.DoubleYolks, 2, 1)
        dg_table.AddData(Me.m_structProgram.EGGS_COLLECTION.UnusaableEggs, 3, 1)
        dg_table.AddData(Me.m_structProgram.EGGS_COLLECTION.Category1, 4, 1)
        dg_table.AddData(Me.m_structProgram.EGGS_COLLECTION.Category2, 5, 1)
        dg_table.AddData(Me.m_structProgram.EGGS_COLLECTION.Category3, 6, 1)
        dg_table.AddData(Me.WeightToView(Me.m_structProgram.EGGS_COLLECTION.EggWeight, False), 7, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.DeadMales, 8, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.MaleCullsLeg, 9, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.MaleCullsOther, 10, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.MaleCullsSelection, 11, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.MaleCullsSexError, 12, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.MaleCullsLab, 13, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.DeadFemales, 14, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.FemaleCullsLeg, 15, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.FemaleCullsOther, 16, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.FemaleCullsSelection, 17, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.FemaleCullsSexError, 18, 1)
        dg_table.AddData(Me.m_structProgram.FLOCK_COLLECTION.FemaleCullsLab, 19, 1)
        ' Rows 20–23 hold the four temperatures, high before low, first for the house and then for
        ' the egg room.
        dg_table.AddData(Me.TempToView(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.HouseTemperatureHigh, False), 20, 1)
        dg_table.AddData(Me.TempToView(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.HouseTemperatureLow, False), 21, 1)
        dg_table.AddData(Me.TempToView(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureHigh, False), 22, 1)
        dg_table.AddData(Me.TempToView(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.EggRoomTemperatureLow, False), 23, 1)
        ' Water consumption, uniformity, CV and pH are shown without conversion, unlike the feed
        ' and weight rows next to them.
        dg_table.AddData(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.WaterConsGallons, 24, 1)
        dg_table.AddData(Me.WeightToView(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.MaleFeed, False), 25, 1)
        dg_table.AddData(Me.WeightToView(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleFeed, False), 26, 1)
        dg_table.AddData(Me.WeightToView(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleWeight, False), 27, 1)
        dg_table.AddData(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleUniformity, 28, 1)
        dg_table.AddData(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.FemaleCV, 29, 1)
        dg_table.AddData(Me.WeightToView(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.MaleWeight, False), 30, 1)
        dg_table.AddData(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.MaleUniformity, 31, 1)
        dg_table.AddData(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.MaleCV, 32, 1)
        dg_table.AddData(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.WaterPh, 33, 1)
        dg_table.AddData(Me.m_structProgram.ENVIRONMENTAL_COLLECTION.GrowthDay, 34, 1)
        ' Called only after all 35 cells are filled, so the help array copies the finished table.
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Returns the same bounds, 0 to 9999, with an empty message, whatever the row or column. Row 7
    ''' (egg weight) and row 34 (growth day) therefore get the same limits. The same
    ''' m_objNumricMinMaxValue instance is returned on each call.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Me.m_objNumricMinMaxValue.MaxValue = 9999
        Me.m_objNumricMinMaxValue.MinValue = 0
        Me.m_objNumricMinMaxValue.Message = ""
        Return Me.m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' If a cell cannot be converted, the exception is logged and the loop stops there. Fields
    ''' assigned before the failing row keep their new values, and the rest keep their old ones.
    ''' AbortTransmit is then set, so the half-updated record is not sent. CInt rounds halves to
    ''' even, so 2.5 becomes 2 and 3.5 becomes 4.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Reads column 1 in the same row order as ConvertDataFromStructureToDataTable. Each weight
        ' or temperature row goes through WeightToTransmit or TempToTransmit, the counterpart of
        ' the view call used for that row. Integer rows use CInt and reading rows use CSng.
        Try
            With Me.m_structProgram
                .EGGS_COLLECTION.FloorEggs = CInt(dg_table.Item(0, 1))
                .EGGS_COLLECTION.CrackedEggs = CInt(dg_table.Item(1, 1))
                .EGGS_COLLECTION.DoubleYolks = CInt(dg_table.Item(2, 1))
                .EGGS_COLLECTION.UnusaableEggs = CInt(dg_table.Item(3, 1))
                .EGGS_COLLECTION.Category1 = CInt(dg_table.Item(4, 1))
                .EGGS_COLLECTION.Category2 = CInt(dg_table.Item(5, 1))
                .EGGS_COLLECTION.Category3 = CInt(dg_table.Item(6, 1))
                ' Egg weight is read with CSng rather than CInt, so a fractional value entered in
                ' row 7 is kept before WeightToTransmit converts it back to grams.
                .EGGS_COLLECTION.EggWeight = Me.WeightToTransmit(CSng(dg_table.Item(7, 1)))
                .FLOCK_COLLECTION.DeadMales = CInt(dg_table.Item(8, 1))
                .FLOCK_COLLECTION.MaleCullsLeg = CInt(dg_table.Item(9, 1))
                .FLOCK_COLLECTION.MaleCullsOther = CInt(dg_table.Item(10, 1))
                .FLOCK_COLLECTION.MaleCullsSelection = CInt(dg_table.Item(11, 1))
                .FLOCK_COLLECTION.MaleCullsSexError = CInt(dg_table.Item(12, 1))
                .FLOCK_COLLECTION.MaleCullsLab = CInt(dg_table.Item(13, 1))
                .FLOCK_COLLECTION.DeadFemales = CInt(dg_table.Item(14, 1))
                .FLOCK_COLLECTION.FemaleCullsLeg = CInt(dg_table.Item(15, 1))
                .FLOCK_COLLECTION.FemaleCullsOther = CInt(dg_table.Item(16, 1))
                .FLOCK_COLLECTION.FemaleCullsSelection = CInt(dg_table.Item(17, 1))
                .FLOCK_COLLECTION.FemaleCullsSexError = CInt(dg_table.Item(18, 1))
                .FLOCK_COLLECTION.FemaleCullsLab = CInt(dg_table.Item(19, 1))
                .ENVIRONMENTAL_COLLECTION.HouseTemperatureHigh = Me.TempToTransmit(CSng(dg_table.Item(20, 1)))
                .ENVIRONMENTAL_COLLECTION.HouseTemperatureLow = Me.TempToTransmit(CSng(dg_table.Item(21, 1)))
                .ENVIRONMENTAL_COLLECTION.EggRoomTemperatureHigh = Me.TempToTransmit(CSng(dg_table.Item(22, 1)))
                .ENVIRONMENTAL_COLLECTION.EggRoomTemperatureLow = Me.TempToTransmit(CSng(dg_table.Item(23, 1)))
                .ENVIRONMENTAL_COLLECTION.WaterConsGallons = CSng(dg_table.Item(24, 1))
                .ENVIRONMENTAL_COLLECTION.MaleFeed = Me.WeightToTransmit(CSng(dg_table.Item(25, 1)))
                .ENVIRONMENTAL_COLLECTION.FemaleFeed = Me.WeightToTransmit(CSng(dg_table.Item(26, 1)))
                .ENVIRONMENTAL_COLLECTION.FemaleWeight = Me.WeightToTransmit(CSng(dg_table.Item(27, 1)))
                .ENVIRONMENTAL_COLLECTION.FemaleUniformity = CSng(dg_table.Item(28, 1))
                .ENVIRONMENTAL_COLLECTION.FemaleCV = CSng(dg_table.Item(29, 1))
                .ENVIRONMENTAL_COLLECTION.MaleWeight = Me.WeightToTransmit(CSng(dg_table.Item(30, 1)))
                .ENVIRONMENTAL_COLLECTION.MaleUniformity = CSng(dg_table.Item(31, 1))
                .ENVIRONMENTAL_COLLECTION.MaleCV = CSng(dg_table.Item(32, 1))
                .ENVIRONMENTAL_COLLECTION.WaterPh = CSng(dg_table.Item(33, 1))
                ' GrowthDay is the only environmental field converted with CInt, so a fraction
                ' typed in row 34 is rounded as the summary above describes.
                .ENVIRONMENTAL_COLLECTION.GrowthDay = CInt(dg_table.Item(34, 1))
            End With
        Catch ex As Exception
            ' AbortTransmit is set only here; on success it is left as the caller passed it, so a
            ' True passed in stays True.
            AbortTransmit = True
            ' Logs under the tag FDQ with the controller ID, this table's command ID and the full
            ' exception text.
            DalnoMex.Utilities.WriteErrorToFile("FDQ", "UpdateStructCondition", CByte(Me.m_intControllerID), Me.m_intTableCommandID, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Works on a copy of the table as it was before the edit, puts the new value into the copy and
    ''' returns it. The caller's own table is not changed here.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult
        Dim min As Object = 0
        Dim max As Object = 9999
        ' DataTable.Copy duplicates both structure and rows, so changes made through
        ' CheckValidationChanges do not reach TableDataBeforeChange.
        Me.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        Me.m_objCheckValidationResult.ErrorCode = 0
        Me.m_objCheckValidationResult.ErrorMsg = ""
        ' When the default check reports an error, the result is returned with the copy still
        ' holding the old value and help_array untouched.
        If Me.CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then Return Me.m_objCheckValidationResult
        ' Stores the raw string as entered; it is turned into a number only later, by
        ' UpdateStruct.
        Me.m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = value
        ' Keeps help_array in step with the accepted edit at the same row and column.
        Me.help_array(row_num, col_num) = value
        Return Me.m_objCheckValidationResult
    End Function
End Class
