' Holds the broiler weight record for table command 308: a single weight plus a 71-point curve of
' day and weight pairs. The grid shows either the single weight (Auto mode, one row) or the whole
' curve (other modes, 71 rows). The mode comes from m_enumScaleModeBro and is checked in
' SetRowsAndColsNum, PrepareMDT, the conversion methods and CheckValidation. CopyData always moves
' the full record through conv_buf, whatever the mode. CheckValidation checks each edited cell
' against the range for its mode and column, and keeps help_array as the last accepted values.
Imports DalnoMex

Public Class BirdWeightBroiler
    Inherits cPlatinumProTable
    ''' <summary>
    ''' The highest curve index, not a count: arrays and loops run from 0 to CURVE, giving 71 points
    ''' and CURVE + 1 grid rows.
    ''' </summary>
    Public Const CURVE As Int32 = 70
    Public Weight As Weight_Struct
    Public Class Weight_Struct
        Public Weight As Single
        Public CurveDay() As UInt16
        Public CurveWeight() As UInt16
        Public Sub New()
            ' The literal 70 matches CURVE; ReDim takes an upper bound, so each array has 71
            ' entries.
            ReDim CurveDay(70)
            ReDim CurveWeight(70)
        End Sub
    End Class
    Public Sub New()
        MyBase.m_intTableCommandID = 308
        Me.Weight = New Weight_Struct
        Me.enable_send_to = True
        MyBase.m_boolReadTableSizeFromController = True
    End Sub
    Public ReadOnly Property IsBirdScaleDefined As Boolean
        Get
            Return m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Scale", 0)
        End Get
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim i As Int32
        Dim index As Int32 = 1
        ' The layout in conv_buf follows the call order on the shared index: the single weight
        ' first, then day and weight interleaved for each of the 71 points.
        Utilities.ElementConverterA(conv_buf, Weight.Weight, data_direction, index)
        For i = 0 To BirdWeightBroiler.CURVE
            Utilities.ElementConverterA(conv_buf, Weight.CurveDay(i), data_direction, index)
            Utilities.ElementConverterA(conv_buf, Weight.CurveWeight(i), data_direction, index)
        Next
    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Select Case m_enumScaleModeBro
                Case ScaleModeBro.Auto
                    RemoveRowMDTByFieldName("BirdWeightBroiler_Day")
                    RemoveRowMDTByFieldName("BirdWeightBroiler_Weight")
                Case ScaleModeBro.Custom
                    RemoveRowMDTByFieldName("BirdWeightBroiler_CurrentWeight")
                    RemoveRowMDTByFieldName("BirdWeightBroiler_CurrentWeightHeader")
                    ' If no metadata row has this FieldName, FirstOrDefault yields Nothing and the
                    ' indexer throws; the Catch turns that into a False result.
                    Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBroiler_Day")).FirstOrDefault.Item("IsReadOnly") = "TRUE"
                ' Modes other than Auto and Custom make both day and weight read-only, so the
                ' curve is shown but not edited; Custom leaves the weights editable.
                Case Else
                    RemoveRowMDTByFieldName("BirdWeightBroiler_CurrentWeight")
                    RemoveRowMDTByFieldName("BirdWeightBroiler_CurrentWeightHeader")
                    Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBroiler_Day")).FirstOrDefault.Item("IsReadOnly") = "TRUE"
                    Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBroiler_Weight")).FirstOrDefault.Item("IsReadOnly") = "TRUE"

            End Select

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("BirdWeightBroiler", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        Select Case m_enumScaleModeBro
            Case ScaleModeBro.Auto
                m_intTableTotalRows = 1
            Case Else
                m_intTableTotalRows = BirdWeightBroiler.CURVE + 1
        End Select
        m_intTableTotalColumns = 2
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Select Case m_enumScaleModeBro
            Case ScaleModeBro.Auto
                ' Column 0 of the single row gets the label key and column 1 gets the weight,
                ' without the 1000 scaling used for curve points.
                dg_table.Item(0, 0) = "BirdScaleWeightAuto"
                dg_table.Item(0, 1) = WeightToView(Weight.Weight)
            Case Else
                For i As Int32 = 0 To BirdWeightBroiler.CURVE
                    dg_table.Item(i, 0) = Weight.CurveDay(i)
                    ' Curve weights are stored as whole thousandths in UInt16: a stored 2500
                    ' becomes 2.5 before WeightToView, and UpdateStruct multiplies by 1000 to
                    ' reverse this.
                    dg_table.Item(i, 1) = WeightToView(Weight.CurveWeight(i) / 1000)
                Next

        End Select

        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case m_enumScaleModeBro
            Case ScaleModeBro.Auto
                Weight.Weight = WeightToTransmit(dg_table.Item(0, 1))
            Case Else
                For i As Int32 = 0 To BirdWeightBroiler.CURVE
                    Weight.CurveDay(i) = dg_table.Item(i, 0)
                    ' Whatever WeightToTransmit returns is rounded to a whole number when stored
                    ' in the UInt16 array.
                    Weight.CurveWeight(i) = WeightToTransmit(dg_table.Item(i, 1) * 1000)
                Next
        End Select
    End Sub
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Int32, ByVal col_num As Int32, ByVal TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult

        Dim min_val = 0, max_val = 0

        ' Works on a copy of the pre-edit table, so a rejected value can be restored from
        ' help_array without changing the caller's table.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR_OR_NO_INPUT
        m_objCheckValidationResult.ErrorMsg = ""
        Dim val As CheckValidErrorCodes = MyBase.CheckDefaultValidation(value)
        ' A failed default check reverts the cell to its last accepted value and returns before
        ' any range check.
        If val <> CheckValidErrorCodes.NO_ERROR_OR_NO_INPUT Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Select Case m_enumScaleModeBro
            Case ScaleModeBro.Auto
                min_val = 0
                max_val = MyBase.WeightToView(30)

            Case Else
                ' Column 0 is the day (0 to 150) and column 1 the weight; any other column keeps
                ' the range 0 to 0.
                Select Case col_num
                    Case 0
                        min_val = 0
                        max_val = 150
                    Case 1
                        min_val = 0
                        max_val = MyBase.WeightToView(30)

                End Select
        End Select
        ' For example, in a curve mode a day of 151 in column 0 is outside 0 to 150, so error code
        ' -9997 is set and the cell reverts; a day of 40 is accepted and recorded in help_array.
        If Utilities.CheckMinMaxValue(value, min_val, max_val) = True Then
            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Else
            m_objCheckValidationResult.ErrorCode = -9997
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Return m_objCheckValidationResult
    End Function


End Class
