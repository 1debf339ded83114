' Keeps one water-heating record: two temperature-sensor bytes, a from/to time window and water
' and difference temperatures. CopyData moves the record to or from conv_buf.
' ConvertDataFromStructureToDataTable shows it as six rows in column 1, and UpdateStruct reads it
' back, converting times and temperatures between their shown and stored forms. CheckValidation
' screens each edited cell and keeps the last accepted value in help_array. InitializeTable must
' run first, because it creates the sensor array the other methods index.
Imports DalnoMex
Imports SolnoLio


Public Class ProgWaterHeating
    Inherits cIrrigationTable

    ''' <summary>
    ''' Field order here follows the buffer, which differs from the grid row order given by the
    ''' index constants below.
    ''' </summary>
    Private Structure ProgWaterHeatingData
        Dim temp_sensor() As Byte
        Dim from_time As UInt32
        Dim to_time As UInt32
        Dim water_temp As Single
        Dim diff_temp As Single

        ''' <summary>
        ''' Sizes the sensor array to Qty; InitializeTable passes TEMP_SENSOR_QTY, so the array
        ''' holds two bytes.
        ''' </summary>
        Sub New(ByVal Qty As Byte)
            ReDim temp_sensor(Qty - 1)
        End Sub

    End Structure

    ''' <summary>
    ''' Grid row of each value in column 1: rows 0 and 1 are the times, 2 and 3 the temperatures,
    ''' and 4 and 5 the sensor bytes.
    ''' </summary>
    Const FROM_TIME_INDEX As Integer = 0
    Const TO_TIME_INDEX As Integer = 1
    Const WATER_TEMP_INDEX As Integer = 2
    Const DIFF_INDEX As Integer = 3
    Const TEMP_SENS_1_INDEX As Integer = 4
    Const TEMP_SENS_2_INDEX As Integer = 5

    Protected Const TEMP_SENSOR_QTY As Byte = 2
    Dim m_objStructData As ProgWaterHeatingData

    Public Sub New()
        m_intTableCommandID = 26
        m_enumTableVersion = TableVersion.Version_1
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Without this the sensor array would be Nothing, and indexing it in CopyData or
        ' UpdateStruct would throw.
        m_objStructData = New ProgWaterHeatingData(TEMP_SENSOR_QTY)


        struct_size = Utilities.sizeof(m_objStructData)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' The buffer order is both sensors, then from, to, water temperature and difference, all
        ' against one shared start_index that starts at 1.
        Dim start_index As Integer = 1
        For tt As Integer = 0 To TEMP_SENSOR_QTY - 1
            Utilities.ElementConverter(conv_buf, m_objStructData.temp_sensor(tt), data_direction, start_index, IsBigEndian)
        Next

        Utilities.ElementConverter(conv_buf, m_objStructData.from_time, data_direction, start_index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objStructData.to_time, data_direction, start_index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objStructData.water_temp, data_direction, start_index, IsBigEndian)
        Utilities.ElementConverter(conv_buf, m_objStructData.diff_temp, data_direction, start_index, IsBigEndian)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        m_intTableTotalRows = 6

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As [Lang])

        Try
            Dim idx As Integer = 0
            ' Each value goes to column 1 in the same sequence the index constants number the
            ' rows, which is also the order in which UpdateStruct reads them back.
            dg_table.AddData(Utilities.FromSecondsToHHMM(m_objStructData.from_time), Utilities.GetIncrementValue(idx), 1)
            dg_table.AddData(Utilities.FromSecondsToHHMM(m_objStructData.to_time), Utilities.GetIncrementValue(idx), 1)
            ' Temperatures are shown through TempToView_Int; UpdateStruct takes the opposite path
            ' by scaling the entry by 100 before TempToTransmit.
            dg_table.AddData(TempToView_Int(m_objStructData.water_temp, False), Utilities.GetIncrementValue(idx), 1)
            dg_table.AddData(TempToView_Int(m_objStructData.diff_temp, False), Utilities.GetIncrementValue(idx), 1)

            For tt As Integer = 0 To TEMP_SENSOR_QTY - 1
                dg_table.AddData(m_objStructData.temp_sensor(tt), Utilities.GetIncrementValue(idx), 1)
            Next
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            Utilities.WriteErrorToFile("Water Heating", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
        End Try

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Try
            ' Column 1 holds the values. If a conversion throws, fields already assigned keep
            ' their new values and the rest keep their old ones. The error is logged and the transmit is aborted.
            m_objStructData.from_time = Utilities.FromTimeHHMMToNum(dg_table.Item(0, 1, -1))
            m_objStructData.to_time = Utilities.FromTimeHHMMToNum(dg_table.Item(1, 1, -1))

            ' The entered temperature is multiplied by 100 first, so 25 becomes 2500 before
            ' TempToTransmit produces the stored Single.
            m_objStructData.water_temp = TempToTransmit(dg_table.Item(2, 1, -1) * 100)
            m_objStructData.diff_temp = TempToTransmit(dg_table.Item(3, 1, -1) * 100)

            ' Sensor cells are assigned to Byte fields, so a value outside 0 to 255 or a
            ' non-numeric one throws, and the catch then aborts the transmit.
            m_objStructData.temp_sensor(0) = dg_table.Item(4, 1, -1)
            m_objStructData.temp_sensor(1) = dg_table.Item(5, 1, -1)

        Catch ex As Exception
            Utilities.WriteErrorToFile("Water Heating", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            AbortTransmit = True
        End Try
    End Sub
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As Data.DataTable) As CheckValidationResult
        ' Validation starts from the table as it was before the edit, and a failed default check
        ' returns with no change recorded.
        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        Dim RetError As CheckValidErrorCodes = CheckDefaultValidation(value)

        If RetError <> CheckValidErrorCodes.NO_ERROR Then
            Return m_objCheckValidationResult
        End If

        If value.ToString = "" Then
            ' An empty entry brings back the last accepted value kept in help_array.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If
        ' The from and to rows hold HH:MM text.
        If Utilities.CheckMinus(value) = False Or (row_num >= WATER_TEMP_INDEX And IsNumeric(value) = False) Then

            ' Temperature and sensor rows must be numeric: "abc" on row 3 is replaced by the last
            ' accepted value, while "06:30" on row 0 skips the numeric test.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult

        End If

        ' An accepted value is recorded as the change and becomes the new fallback in help_array.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function


End Class
