' Maps a controller's dosing-pump table between a raw buffer, a typed structure and a 20-row,
' 2-column grid. InitializeTable must run first: it reads the pump count and builds the per-pump
' arrays that every other method indexes. CopyDataForReceive and CopyDataForTransmit walk conv_buf
' in one fixed field order. ConvertDataFromStructureToDataTable and UpdateStruct move pumps 0 to 3
' between the structure and the grid in blocks of five rows. CheckValidation checks each edit by
' row against help_array, and PrepareMDT makes each pump's rate row read-only or editable
' according to its pump type.
Imports DalnoMex

Public Class DosingPump
    Inherits PlatinumPro.cPlatinumProTable


    ''' <summary>
    ''' Per-pump settings: rate, amount, pump type and additive, held as parallel arrays indexed by
    ''' pump.
    ''' </summary>
    Dim m_objStructData As DosingPumpData

    ''' <summary>
    ''' Per-pump number and connection state; in the buffer this block comes after the settings
    ''' block.
    ''' </summary>
    Dim m_objStructInfo As DosingPumpInfo

    ''' <summary>
    ''' Pump count from the device-group manager; it sizes both structures and bounds both copy
    ''' loops.
    ''' </summary>
    Dim TotalDosingPump As Byte

    Public Sub New()
        MyBase.New()
        ' This ID is passed to every error-log call in this class except the one in PrepareMDT.
        m_intTableCommandID = 330
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Every array is sized from this count. If it is 0, the arrays are empty and the copy
        ' loops do nothing.
        TotalDosingPump = m_objDevicesGroupsManager.MaxDevicesInGroup("PumpCycle", DalnoMex.TypeOfIO.Dosing)
        m_objStructData = New DosingPumpData(TotalDosingPump)
        m_objStructInfo = New DosingPumpInfo(TotalDosingPump)

        ' The record size covers both structures because the buffer carries the settings block
        ' followed by the info block.
        struct_size = Utilities.sizeof(m_objStructData) + Utilities.sizeof(m_objStructInfo)
        m_intRecordSize = struct_size
    End Sub


    Protected Overrides Sub CopyDataForReceive()
        ' Every converter call shares this offset, so each field follows the one before it.
        ' Counting starts at 1, not 0.
        Dim index As Integer = 1

        Try
            ' Fields are interleaved per pump (rate, amount, type, additive). For example, with 4
            ' pumps that is four Single, Single, Byte, Byte groups, followed by four PumpNum,
            ' PumpConnected pairs.
            For i As Integer = 0 To TotalDosingPump - 1
                Utilities.ElementConverterA(conv_buf, m_objStructData.Dosing_rate(i), m_enumDataDirection, index)
                Utilities.ElementConverterA(conv_buf, m_objStructData.Dosing_amount(i), m_enumDataDirection, index)
                Utilities.ElementConverterA(conv_buf, m_objStructData.Dosing_pump_type(i), m_enumDataDirection, index)
                Utilities.ElementConverterA(conv_buf, m_objStructData.Dosing_additive(i), m_enumDataDirection, index)
            Next

            For i As Integer = 0 To TotalDosingPump - 1
                Utilities.ElementConverterA(conv_buf, m_objStructInfo.PumpNum(i), m_enumDataDirection, index)
                Utilities.ElementConverterA(conv_buf, m_objStructInfo.PumpConnected(i), m_enumDataDirection, index)
            Next
        Catch ex As Exception
            ' On failure the error is logged, and the structure keeps any fields already filled
            ' before the exception.
            Utilities.WriteErrorToFile("Dosing Pump", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub


    Protected Overrides Sub CopyDataForTransmit()
        ' The order must match CopyDataForReceive and struct_size exactly. There is no Try here,
        ' so exceptions reach the caller.
        Dim index As Integer = 1
        For i As Integer = 0 To TotalDosingPump - 1
            Utilities.ElementConverterA(conv_buf, m_objStructData.Dosing_rate(i), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_objStructData.Dosing_amount(i), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_objStructData.Dosing_pump_type(i), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_objStructData.Dosing_additive(i), m_enumDataDirection, index)
        Next

        For i As Integer = 0 To TotalDosingPump - 1
            Utilities.ElementConverterA(conv_buf, m_objStructInfo.PumpNum(i), m_enumDataDirection, index)
            Utilities.ElementConverterA(conv_buf, m_objStructInfo.PumpConnected(i), m_enumDataDirection, index)
        Next
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' The LIKE filter matches any FieldName containing the text. If none matches,
            ' DeletedRow is Nothing, ItemArray throws, and the Catch returns False without
            ' handling the later pumps.
            Dim DeletedRow As DataRow = Me.MetadataTable.[Select](String.Format("{0} like '%{1}%'", "FieldName", "Pump1_Rate")).FirstOrDefault
            Dim Index As Integer = Me.MetadataTable.Rows.IndexOf(DeletedRow)
            Dim VisibleIndex = 3
            Dim NewRow As DataRow
            ' Pump type 0 makes the rate row read-only; any other type makes it editable.
            If (m_objStructData.Dosing_pump_type(0) = 0) Then
                NewRow = MetadataTable.NewRow()
                ' The new row copies every value of the old row before only IsReadOnly and
                ' VisibleIndex are changed.
                NewRow.ItemArray = DeletedRow.ItemArray.Clone()
                NewRow.Item("IsReadOnly") = "TRUE"
                NewRow.Item("VisibleIndex") = VisibleIndex
                ' Inserting at the old row's index and then removing the old row leaves the
                ' replacement in the same position.
                MetadataTable.Rows.InsertAt(NewRow, Index)
                MetadataTable.Rows.Remove(DeletedRow)
            Else
                NewRow = MetadataTable.NewRow()
                NewRow.ItemArray = DeletedRow.ItemArray.Clone()
                NewRow.Item("IsReadOnly") = "FALSE"
                NewRow.Item("VisibleIndex") = VisibleIndex
                MetadataTable.Rows.InsertAt(NewRow, Index)
                MetadataTable.Rows.Remove(DeletedRow)
            End If

            Dim DeletedRow2 As DataRow = Me.MetadataTable.[Select](String.Format("{0} like '%{1}%'", "FieldName", "Pump2_Rate")).FirstOrDefault
            Dim Index2 As Integer = Me.MetadataTable.Rows.IndexOf(DeletedRow2)
            ' The visible indexes 3, 8, 13 and 18 are the rate rows filled by
            ' ConvertDataFromStructureToDataTable.
            Dim VisibleIndex2 = 8
            Dim NewRow2 As DataRow
            If (m_objStructData.Dosing_pump_type(1) = 0) Then
                NewRow2 = MetadataTable.NewRow()
                NewRow2.ItemArray = DeletedRow2.ItemArray.Clone()
                NewRow2.Item("IsReadOnly") = "TRUE"
                NewRow2.Item("VisibleIndex") = VisibleIndex2
                MetadataTable.Rows.InsertAt(NewRow2, Index2)
                MetadataTable.Rows.Remove(DeletedRow2)
            Else
                NewRow2 = MetadataTable.NewRow()
                NewRow2.ItemArray = DeletedRow2.ItemArray.Clone()
                NewRow2.Item("IsReadOnly") = "FALSE"
                NewRow2.Item("VisibleIndex") = VisibleIndex2
                MetadataTable.Rows.InsertAt(NewRow2, Index2)
                MetadataTable.Rows.Remove(DeletedRow2)
            End If

            Dim DeletedRow3 As DataRow = Me.MetadataTable.[Select](String.Format("{0} like '%{1}%'", "FieldName", "Pump3_Rate")).FirstOrDefault
            Dim Index3 As Integer = Me.MetadataTable.Rows.IndexOf(DeletedRow3)
            Dim VisibleIndex3 = 13
            Dim NewRow3 As DataRow
            If (m_objStructData.Dosing_pump_type(2) = 0) Then
                NewRow3 = MetadataTable.NewRow()
                NewRow3.ItemArray = DeletedRow3.ItemArray.Clone()
                NewRow3.Item("IsReadOnly") = "TRUE"
                NewRow3.Item("VisibleIndex") = VisibleIndex3
                MetadataTable.Rows.InsertAt(NewRow3, Index3)
                MetadataTable.Rows.Remove(DeletedRow3)
            Else
                NewRow3 = MetadataTable.NewRow()
                NewRow3.ItemArray = DeletedRow3.ItemArray.Clone()
                NewRow3.Item("IsReadOnly") = "FALSE"
                NewRow3.Item("VisibleIndex") = VisibleIndex3
                MetadataTable.Rows.InsertAt(NewRow3, Index3)
                MetadataTable.Rows.Remove(DeletedRow3)
            End If

            Dim DeletedRow4 As DataRow = Me.MetadataTable.[Select](String.Format("{0} like '%{1}%'", "FieldName", "Pump4_Rate")).FirstOrDefault
            Dim Index4 As Integer = Me.MetadataTable.Rows.IndexOf(DeletedRow4)
            Dim VisibleIndex4 = 18
            Dim NewRow4 As DataRow
            If (m_objStructData.Dosing_pump_type(3) = 0) Then
                NewRow4 = MetadataTable.NewRow()
                NewRow4.ItemArray = DeletedRow4.ItemArray.Clone()
                NewRow4.Item("IsReadOnly") = "TRUE"
                NewRow4.Item("VisibleIndex") = VisibleIndex4
                MetadataTable.Rows.InsertAt(NewRow4, Index4)
                MetadataTable.Rows.Remove(DeletedRow4)
            Else
                NewRow4 = MetadataTable.NewRow()
                NewRow4.ItemArray = DeletedRow4.ItemArray.Clone()
                NewRow4.Item("IsReadOnly") = "FALSE"
                NewRow4.Item("VisibleIndex") = VisibleIndex4
                MetadataTable.Rows.InsertAt(NewRow4, Index4)
                MetadataTable.Rows.Remove(DeletedRow4)
            End If


            Return True
        Catch ex As Exception
            ' This log call passes 0 for controller and command and records only the message, not
            ' the stack.
            Utilities.WriteErrorToFile("Dosing Pump", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function


    Public Overrides Sub SetRowsAndColsNum()
        ' Twenty rows give five rows for each of four pumps. Values go in column 1.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 20
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try
            ' Pump p uses rows 5p to 5p+4: connection text, type, additive, rate, amount. For
            ' example, pump index 2 fills rows 10 to 14. The connection row appends the raw byte
            ' to a fixed prefix, so a value of 1 gives "DosingPumpConnected1".
            dg_table.AddData("DosingPumpConnected" & m_objStructInfo.PumpConnected(0), 0, 1)
            dg_table.AddData(m_objStructData.Dosing_pump_type(0), 1, 1)
            dg_table.AddData(m_objStructData.Dosing_additive(0), 2, 1)
            dg_table.AddData(m_objStructData.Dosing_rate(0), 3, 1)
            ' Amounts are shown through WaterToView; UpdateStruct reverses this with
            ' WaterToTransmit.
            dg_table.AddData(WaterToView(m_objStructData.Dosing_amount(0)), 4, 1)
            dg_table.AddData("DosingPumpConnected" & m_objStructInfo.PumpConnected(1), 5, 1)
            dg_table.AddData(m_objStructData.Dosing_pump_type(1), 6, 1)
            dg_table.AddData(m_objStructData.Dosing_additive(1), 7, 1)
            dg_table.AddData(m_objStructData.Dosing_rate(1), 8, 1)
            dg_table.AddData(WaterToView(m_objStructData.Dosing_amount(1)), 9, 1)
            dg_table.AddData("DosingPumpConnected" & m_objStructInfo.PumpConnected(2), 10, 1)
            dg_table.AddData(m_objStructData.Dosing_pump_type(2), 11, 1)
            dg_table.AddData(m_objStructData.Dosing_additive(2), 12, 1)
            dg_table.AddData(m_objStructData.Dosing_rate(2), 13, 1)
            dg_table.AddData(WaterToView(m_objStructData.Dosing_amount(2)), 14, 1)
            dg_table.AddData("DosingPumpConnected" & m_objStructInfo.PumpConnected(3), 15, 1)
            dg_table.AddData(m_objStructData.Dosing_pump_type(3), 16, 1)
            dg_table.AddData(m_objStructData.Dosing_additive(3), 17, 1)
            dg_table.AddData(m_objStructData.Dosing_rate(3), 18, 1)
            dg_table.AddData(WaterToView(m_objStructData.Dosing_amount(3)), 19, 1)


            ' This runs only after every cell is written. CheckValidation restores rejected edits
            ' from help_array.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("Dosing Pump", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' The connection rows (0, 5, 10, 15) are not read back. CByte throws on values outside
            ' 0 to 255.
            m_objStructData.Dosing_pump_type(0) = CByte(dg_table.Item(1, 1))
            m_objStructData.Dosing_additive(0) = CByte(dg_table.Item(2, 1))
            m_objStructData.Dosing_rate(0) = CSng(dg_table.Item(3, 1))
            ' The displayed amount is converted back to the transmitted unit before it is stored.
            m_objStructData.Dosing_amount(0) = WaterToTransmit(CSng(dg_table.Item(4, 1)))

            m_objStructData.Dosing_pump_type(1) = CByte(dg_table.Item(6, 1))
            m_objStructData.Dosing_additive(1) = CByte(dg_table.Item(7, 1))
            m_objStructData.Dosing_rate(1) = CSng(dg_table.Item(8, 1))
            m_objStructData.Dosing_amount(1) = WaterToTransmit(CSng(dg_table.Item(9, 1)))

            m_objStructData.Dosing_pump_type(2) = CByte(dg_table.Item(11, 1))
            m_objStructData.Dosing_additive(2) = CByte(dg_table.Item(12, 1))
            m_objStructData.Dosing_rate(2) = CSng(dg_table.Item(13, 1))
            m_objStructData.Dosing_amount(2) = WaterToTransmit(CSng(dg_table.Item(14, 1)))

            m_objStructData.Dosing_pump_type(3) = CByte(dg_table.Item(16, 1))
            m_objStructData.Dosing_additive(3) = CByte(dg_table.Item(17, 1))
            m_objStructData.Dosing_rate(3) = CSng(dg_table.Item(18, 1))
            m_objStructData.Dosing_amount(3) = WaterToTransmit(CSng(dg_table.Item(19, 1)))

        Catch ex As Exception
            ' Fields assigned before the failure keep their new values; this flag tells the caller
            ' not to send the record.
            AbortTransmit = True
            Utilities.WriteErrorToFile("Dosing Pump", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        ' The result object is a shared field, so it is cleared before each use.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        m_objNumricMinMaxValue.MinValue = 0
        ' Every row and column gets the same range, 0 to WaterToView(999); the arguments are
        ' ignored.
        m_objNumricMinMaxValue.MaxValue = WaterToView(999)

        Return m_objNumricMinMaxValue
    End Function


    Public Overrides Function CheckValidation(ByVal value As System.String, ByVal row_num As System.Int32, ByVal col_num As System.Int32, ByVal TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult
        Dim minValue As Object = 0, maxValue As Object = 0

        ' Reset starts the change table from the grid contents before this edit.
        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        If Me.CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
            Return m_objCheckValidationResult
        End If

        ' An empty value is restored here and then fails the IsNumeric test below, so it also
        ' returns early.
        If value.ToString() = "" Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
        End If

        ' Or evaluates both tests. A value failing either test is reverted to its last accepted
        ' value.
        If Utilities.CheckMinus(value) = False Or IsNumeric(value) = False Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Select Case row_num

            ' Pump type and additive rows are accepted as any numeric value, with no range check.
            Case 1, 6, 11, 16

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                help_array(row_num, col_num) = value

                Return m_objCheckValidationResult
            Case 2, 7, 12, 17

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                help_array(row_num, col_num) = value

                Return m_objCheckValidationResult

            Case 3, 8, 13, 18

                ' Rate rows must lie between 0.3 and 2. For example, "2.5" on row 8 sets an error
                ' and the cell is reverted.
                minValue = 0.3
                maxValue = 2
            Case 4, 9, 14, 19

                ' The amount limit is 999 converted to display units, which matches
                ' GetMinMaxValue.
                minValue = 0
                maxValue = WaterToView(999)


        End Select

        ' Rows not listed above, such as the connection rows, reach this check with both bounds
        ' still 0.
        If Utilities.CheckMinMaxValue(value, minValue, maxValue) = False Then
            m_objCheckValidationResult.SetError(minValue, maxValue, CheckValidErrorCodes.UserDefined, "LangKey_CheckValidMsg")
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)

        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            ' An accepted value is stored in help_array, so the next rejected edit reverts to it.
            help_array(row_num, col_num) = value


        End If

        Return m_objCheckValidationResult
    End Function

#Region "data structure"


    ''' <summary>
    ''' Rate and amount are Single; type and additive are Byte.
    ''' </summary>
    Private Structure DosingPumpData

        Public Dosing_rate() As Single

        Public Dosing_amount() As Single

        Public Dosing_pump_type() As Byte

        Public Dosing_additive() As Byte

        Public Sub New(ByVal Qty As Byte)

            ' Qty - 1 is computed as Integer, so a Qty of 0 gives -1 and an empty array rather
            ' than an error.
            Dosing_rate = New Single(Qty - 1) {}
            Dosing_amount = New Single(Qty - 1) {}

            Dosing_pump_type = New Byte(Qty - 1) {}
            Dosing_additive = New Byte(Qty - 1) {}
        End Sub

    End Structure

    ''' <summary>
    ''' PumpConnected is shown in the grid; PumpNum is only copied to and from the buffer.
    ''' </summary>
    Private Structure DosingPumpInfo

        Public PumpNum() As Byte

        Public PumpConnected() As Byte

        Public Sub New(ByVal Qty As Byte)

            PumpNum = New Byte(Qty - 1) {}
            PumpConnected = New Byte(Qty - 1) {}


        End Sub

    End Structure
#End Region

End Class
