' Holds two controller tables built on cPlatinumProTable and moves their data between the raw
' conversion buffer, typed fields and an editable grid. CopyData fills or empties the fields from
' conv_buf. ConvertDataFromStructureToDataTable fills the grid from the fields, CheckValidation
' filters each edit against help_array, and UpdateStruct writes the grid back.
' BirdWeightBroilerBreAsBro always carries both broiler and breeder weight data, but picks its
' grid rows, columns and editable fields from m_enumAsBroBre together with the broiler scale mode
' or the breeder curve selector. TempFactor holds one record per installed temperature sensor;
' InitializeTable sets the sensor count, and CopyData, SetRowsAndColsNum and the grid conversion
' all use that count.
Imports DalnoMex

#Region "cBirdWeightBroilerBreAsBro"
Public Class BirdWeightBroilerBreAsBro
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Upper index of every curve array, so each curve has CURVE + 1 = 71 points (indices 0 to 70),
    ''' and curve grids have 71 rows.
    ''' </summary>
    Public Const CURVE As Integer = 70

    ''' <summary>
    ''' Both structures exist and are serialized in every mode; the mode only decides which of them
    ''' the grid shows.
    ''' </summary>
    Public WeightBro As Weight_StructBro
    Public WeightBre As Weight_StructBre

    Public ReadOnly Property IsBirdScaleDefined As Boolean
        Get
            ' True when at least one input device in the "Scale" device group is connected.
            Return m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Scale", TypeOfIO.enumInput)
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 308
        WeightBro = New Weight_StructBro
        WeightBre = New Weight_StructBre
        enable_send_to = True
        ' This table sets the read-size flag here, whereas TempFactor sets m_intTotalTableDataSize
        ' itself from its sensor count.
        m_boolReadTableSizeFromController = True
    End Sub

    Public Class Weight_StructBro
        Public Weight As Single
        Public CurveDay(CURVE) As UInt16
        ''' <summary>
        ''' Curve weights are kept as integers in thousandths of the grid value: 1850 is shown as
        ''' WeightToView(1.85), and UpdateStruct multiplies by 1000 again.
        ''' </summary>
        Public CurveWeight(CURVE) As UInt16
    End Class

    Public Class Weight_StructBre
        Public FemaleAuto As Single
        Public MaleAuto As Single
        ''' <summary>
        ''' Breeder curve days are declared Short, unlike the UInt16 broiler days, so grid values
        ''' are converted to a different integer type on write-back.
        ''' </summary>
        Public CurveDay(CURVE) As Short
        Public FemaleWeight(CURVE) As UInt16
        Public MaleWeight(CURVE) As UInt16
    End Class

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        ' The same counter is passed to every conversion call in a fixed order. That order is the
        ' buffer layout, so reordering, adding or removing a call shifts every later field.
        Dim intRowCount As Int32 = 1
        Dim index As Integer

        Utilities.ElementConverterA(conv_buf, WeightBro.Weight, data_direction, intRowCount)

        ' Day and weight are interleaved per point (day0, weight0, day1, ...), not written as two
        ' separate arrays.
        For index = 0 To CURVE
            Utilities.ElementConverterA(conv_buf, WeightBro.CurveDay(index), data_direction, intRowCount)
            Utilities.ElementConverterA(conv_buf, WeightBro.CurveWeight(index), data_direction, intRowCount)
        Next

        Utilities.ElementConverterA(conv_buf, WeightBre.FemaleAuto, data_direction, intRowCount)
        Utilities.ElementConverterA(conv_buf, WeightBre.MaleAuto, data_direction, intRowCount)

        ' Each breeder point is a triple in the order day, female weight, male weight.
        For index = 0 To CURVE
            Utilities.ElementConverterA(conv_buf, WeightBre.CurveDay(index), data_direction, intRowCount)
            Utilities.ElementConverterA(conv_buf, WeightBre.FemaleWeight(index), data_direction, intRowCount)
            Utilities.ElementConverterA(conv_buf, WeightBre.MaleWeight(index), data_direction, intRowCount)
        Next

    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        Try

            ' Removes metadata rows that do not apply to the current mode and marks some of the
            ' remaining ones read-only. In broiler AUTO only the current-weight rows stay. In
            ' curve mode the day becomes read-only, and in any other scale mode both day and
            ' weight become read-only. Every breeder row is then removed.
            Select Case m_enumAsBroBre
                Case AsBro.Bro
                    Select Case m_enumScaleModeBro
                        Case ScaleModeBro.AUTO
                            RemoveRowMDTByFieldName("BirdWeightBroiler_Day")
                            RemoveRowMDTByFieldName("BirdWeightBroiler_Weight")
                        Case ScaleModeBro.CURVE_MODE
                            RemoveRowMDTByFieldName("BirdWeightBroiler_CurrentWeight")
                            RemoveRowMDTByFieldName("BirdWeightBroiler_CurrentWeightHeader")
                            ' If no metadata row has this field name, FirstOrDefault yields
                            ' Nothing and indexing it throws; the Catch below turns that into a
                            ' False result.
                            MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBroiler_Day")).FirstOrDefault()("IsReadOnly") = "TRUE"
                        Case Else
                            RemoveRowMDTByFieldName("BirdWeightBroiler_CurrentWeight")
                            RemoveRowMDTByFieldName("BirdWeightBroiler_CurrentWeightHeader")
                            MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBroiler_Day")).FirstOrDefault()("IsReadOnly") = "TRUE"
                            MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBroiler_Weight")).FirstOrDefault()("IsReadOnly") = "TRUE"
                    End Select

                    RemoveRowMDTByFieldName("BirdWeightBreeder_Row")
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Col")
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Day")
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Female")
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Male")

                Case Else
                    ' Breeder AUTO keeps only the Row/Col fields. CURVE locks male and day, MANUAL
                    ' locks female and day, and NONE locks all three. A selector value not listed
                    ' here removes nothing from this group.
                    Select Case CurveSelectorBre
                        Case DalnoMex.CurveSelectorBre.AUTO
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Day")
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Female")
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Male")
                        Case DalnoMex.CurveSelectorBre.CURVE_BY_TYPE
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Row")
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Col")
                        Case DalnoMex.CurveSelectorBre.CURVE
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Row")
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Col")
                            MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Male")).FirstOrDefault()("IsReadOnly") = "TRUE"
                            MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Day")).FirstOrDefault()("IsReadOnly") = "TRUE"
                        Case DalnoMex.CurveSelectorBre.MANUAL
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Row")
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Col")
                            MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Female")).FirstOrDefault()("IsReadOnly") = "TRUE"
                            MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Day")).FirstOrDefault()("IsReadOnly") = "TRUE"
                        Case DalnoMex.CurveSelectorBre.NONE
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Row")
                            RemoveRowMDTByFieldName("BirdWeightBreeder_Col")
                            MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Female")).FirstOrDefault()("IsReadOnly") = "TRUE"
                            MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Male")).FirstOrDefault()("IsReadOnly") = "TRUE"
                            MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Day")).FirstOrDefault()("IsReadOnly") = "TRUE"
                    End Select

                    ' In breeder mode every broiler field is dropped, mirroring the breeder
                    ' removals in the broiler branch.
                    RemoveRowMDTByFieldName("BirdWeightBroiler_CurrentWeightHeader")
                    RemoveRowMDTByFieldName("BirdWeightBroiler_CurrentWeight")
                    RemoveRowMDTByFieldName("BirdWeightBroiler_Day")
                    RemoveRowMDTByFieldName("BirdWeightBroiler_Weight")
            End Select

        Catch ex As Exception
            ' The error is logged under the name "BirdWeightBroiler", and the caller gets False
            ' instead of the exception.
            Utilities.WriteErrorToFile("BirdWeightBroiler", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try

        Return True

    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' The grid shape must match the cell indices used in ConvertDataFromStructureToDataTable
        ' and UpdateStruct. Broiler AUTO is 1x2 (label, weight) and broiler curve is 71x2. Breeder
        ' AUTO is 2x2 (female row, male row) and breeder curve is 71x3.
        Select Case m_enumAsBroBre
            Case AsBro.Bro
                Select Case m_enumScaleModeBro
                    Case ScaleModeBro.AUTO
                        m_intTableTotalRows = 1
                    Case Else
                        m_intTableTotalRows = CURVE + 1
                End Select
                m_intTableTotalColumns = 2
            Case Else
                Select Case CurveSelectorBre
                    Case DalnoMex.CurveSelectorBre.AUTO
                        m_intTableTotalRows = 2
                        m_intTableTotalColumns = 2
                    Case Else
                        m_intTableTotalRows = CURVE + 1
                        m_intTableTotalColumns = 3
                End Select
        End Select

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        Dim index As Integer

        Select Case m_enumAsBroBre
            Case AsBro.Bro
                Select Case m_enumScaleModeBro
                    Case ScaleModeBro.AUTO
                        dg_table(0, 0) = "BirdScaleWeightAuto"
                        ' The single auto weight is stored unscaled, unlike curve weights, which
                        ' are divided by 1000.
                        dg_table(0, 1) = WeightToView(WeightBro.Weight)
                    Case Else
                        For index = 0 To CURVE
                            dg_table(index, 0) = WeightBro.CurveDay(index)
                            dg_table(index, 1) = WeightToView(WeightBro.CurveWeight(index) / 1000)
                        Next
                End Select
            Case Else
                Select Case CurveSelectorBre
                    Case DalnoMex.CurveSelectorBre.AUTO
                        dg_table(0, 0) = "BirdWeightFemaleAuto"
                        dg_table(1, 0) = "BirdWeightMaleAuto"
                        dg_table(0, 1) = WeightToView(WeightBre.FemaleAuto)
                        dg_table(1, 1) = WeightToView(WeightBre.MaleAuto)
                    Case Else
                        For index = 0 To CURVE
                            dg_table(index, 0) = WeightBre.CurveDay(index)
                            ' Female and male weights for the same day share a row, in columns 1
                            ' and 2.
                            dg_table(index, 1) = WeightToView(WeightBre.FemaleWeight(index) / 1000)
                            dg_table(index, 2) = WeightToView(WeightBre.MaleWeight(index) / 1000)
                        Next
                End Select
        End Select

        ' Snapshots the grid into help_array so that CheckValidation can restore rejected cells to
        ' these values.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Dim index As Integer

        Select Case m_enumAsBroBre
            Case AsBro.Bro
                Select Case m_enumScaleModeBro
                    Case ScaleModeBro.AUTO
                        ' Only column 1 is read back; column 0 holds the label text written by
                        ' ConvertDataFromStructureToDataTable.
                        WeightBro.Weight = WeightToTransmit(dg_table(0, 1))
                    Case Else
                        For index = 0 To CURVE
                            WeightBro.CurveDay(index) = dg_table(index, 0)
                            ' Inverse of the display scaling: a grid value of 1.85 becomes 1850
                            ' before WeightToTransmit and storage.
                            WeightBro.CurveWeight(index) = WeightToTransmit(dg_table(index, 1) * 1000)
                        Next
                End Select
            Case Else
                Select Case CurveSelectorBre
                    Case DalnoMex.CurveSelectorBre.AUTO
                        WeightBre.FemaleAuto = WeightToTransmit(dg_table(0, 1))
                        WeightBre.MaleAuto = WeightToTransmit(dg_table(1, 1))
                    Case Else
                        For index = 0 To CURVE
                            WeightBre.CurveDay(index) = dg_table(index, 0)
                            WeightBre.FemaleWeight(index) = WeightToTransmit(dg_table(index, 1) * 1000)
                            WeightBre.MaleWeight(index) = WeightToTransmit(dg_table(index, 2) * 1000)
                        Next
                End Select
        End Select

    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, row_num As Int32, col_num As Int32, TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min As Object = 0
        Dim max As Object = 0

        ' m_objCheckValidationResult is a shared field reused on every call, so it starts from a
        ' fresh copy of the pre-change table and a cleared error each time.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        ' When the default check fails, the cell is reverted but ErrorCode stays 0, so this
        ' rejection is silent, unlike a range failure.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
            'If input is not valid - return to HelpArray
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Select Case m_enumAsBroBre
            Case AsBro.Bro
                Select Case m_enumScaleModeBro
                    Case ScaleModeBro.AUTO
                        min = 0
                        ' The limit of 30 is converted with WeightToView, so it is compared in the
                        ' same units the grid shows. In AUTO modes this range applies to whichever
                        ' column was edited.
                        max = WeightToView(30)
                    Case Else
                        Select Case col_num
                            Case 0 'Bird weight day column
                                min = 0
                                ' Broiler curve days may be 0 to 150; breeder curve days may be 0
                                ' to 500.
                                max = 150
                            Case 1 'Bird weight grm column
                                min = 0
                                max = WeightToView(30)
                        End Select
                End Select
            Case Else
                Select Case CurveSelectorBre
                    Case DalnoMex.CurveSelectorBre.AUTO
                        min = 0
                        max = WeightToView(30)
                    Case Else
                        ' A column index other than 0 to 2 leaves min and max at 0, so only the
                        ' value 0 can pass the range check.
                        Select Case col_num
                            Case 0 'Bird weight day column
                                min = 0
                                max = 500
                            Case 1, 2 'Bird weight grm column
                                min = 0
                                max = WeightToView(30)
                        End Select
                End Select
        End Select

        If Utilities.CheckMinMaxValue(value, min, max) Then

            ' An accepted value becomes the new fallback, so a later rejection reverts to the last
            ' accepted value and not the originally loaded one.
            help_array(row_num, col_num) = value

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value

        Else

            ' On a range failure, an error key is returned and the cell is set back to its
            ' help_array value.
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.ValueNotValid
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult

        End If

        Return m_objCheckValidationResult

    End Function

End Class
#End Region

#Region "cTempFactor"
Public Class TempFactor
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Scratch record reused by CopyData and ConvertDataFromStructureToDataTable; the constructor
    ''' also uses it to measure the record size.
    ''' </summary>
    Private m_structTempRead As structTempRead
    Private m_listObjTempRead As New List(Of structTempRead)
    Private m_intNOFInstalledTempSensor As Short
    Private Const CHANNELS_PER_CARD As Integer = 9

    ''' <summary>
    ''' The field order DeviceID (Int32), Read (Single), Factor (Short) must match the conversion
    ''' order in CopyData and the size reported by Utilities.sizeof.
    ''' </summary>
    Private Structure structTempRead
        Public DeviceID As Int32
        Public Read As Single
        Public Factor As Short
    End Structure

    Default Public ReadOnly Property TempRead(SensorID As Integer) As Single
        Get
            ' Looks a reading up by device ID and returns the first match. Because structTempRead
            ' is a value type, an unknown ID yields a default record, so the result is 0 rather
            ' than an error.
            Return m_listObjTempRead.FirstOrDefault(Function(x) x.DeviceID = SensorID).Read
        End Get
    End Property

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 19
        _ShowColumnsHeader = True
        m_intRecordSize = Utilities.sizeof(m_structTempRead)
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The maximum number of devices in the "Temperature" input group sets the row count, the
        ' loop bounds and the data size. For example, 4 sensors give 4 records of m_intRecordSize
        ' each.
        m_intNOFInstalledTempSensor = m_objDevicesGroupsManager.MaxDevicesInGroup("Temperature", TypeOfIO.enumInput)
        m_intTotalTableDataSize = m_intNOFInstalledTempSensor * m_intRecordSize

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)

        Dim cnt As Int32
        Dim intRowCount As Int32 = 1

        ' Cleared so the list holds only this pass's records; otherwise repeated transfers would
        ' append after stale entries and shift lookups.
        m_listObjTempRead.Clear()

        For cnt = 0 To m_intNOFInstalledTempSensor - 1

            ' Reset so no field value from the previous sensor carries into this one.
            m_structTempRead = Nothing

            Utilities.ElementConverterA(conv_buf, m_structTempRead.DeviceID, data_direction, intRowCount)
            Utilities.ElementConverterA(conv_buf, m_structTempRead.Read, data_direction, intRowCount)
            Utilities.ElementConverterA(conv_buf, m_structTempRead.Factor, data_direction, intRowCount)

            ' The structure is added as a copy, so resetting the scratch record on the next pass
            ' does not change entries already in the list.
            m_listObjTempRead.Add(m_structTempRead)

        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' The columns are row number, group name, device number, temperature reading and factor.
        m_intTableTotalColumns = 5
        m_intTableTotalRows = m_intNOFInstalledTempSensor
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        Dim i As Int32
        Dim strTempReadDeviceNumber As String

        For i = 0 To m_intNOFInstalledTempSensor - 1

            ' Reads the records by position, so CopyData must have filled at least
            ' m_intNOFInstalledTempSensor entries before this runs.
            m_structTempRead = m_listObjTempRead(i)
            strTempReadDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(m_structTempRead.DeviceID)

            'Fill Num column
            dg_table(i, 0) = i + 1
            'Fill Name column
            dg_table.AddData(m_objDevicesGroupsManager.GroupNameForDisplay(m_structTempRead.DeviceID), i, 1)
            'Fill device number column
            dg_table(i, 2) = strTempReadDeviceNumber

            'Device is connected, fill “Temperature Read”
            If m_objDevicesGroupsManager.IsDeviceConnected(m_structTempRead.DeviceID) Then
                ' A raw reading of exactly 10000 from a connected device is shown as N/A with the
                ' not-connected sign, not as a temperature.
                If m_structTempRead.Read = 10000 Then
                    'Temperature Read = N/A and Sensor State = Not Connected
                    dg_table(i, 3) = Utilities.LANG_KEY_NA
                    dg_table(i, 4) = "LangKey_NotConnectectSign"
                Else
                    ' Read is in hundredths and Factor in thousandths: Read 2350 is shown as
                    ' TempToView(23.5), and Factor 150 as DiffToView(0.15).
                    dg_table.AddData(TempToView(m_structTempRead.Read / 100), i, 3)
                    dg_table.AddData(DiffToView(m_structTempRead.Factor / 1000), i, 4)
                End If

            Else
                ' When the devices manager reports the device as not connected, both cells show
                ' N/A and the not-connected sign, whatever reading was received.
                dg_table(i, 3) = Utilities.LANG_KEY_NA
                dg_table(i, 4) = "LangKey_NotConnectectSign"
            End If
        Next

        ' Stores the displayed values in help_array as the baseline for later edit checks.
        UpdateHelpArray(dg_table)

    End Sub

End Class
#End Region
