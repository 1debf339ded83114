' Holds the breeder bird-weight table: two automatic weight values plus a curve of 71 points, each
' with a day, a female weight and a male weight. CopyData moves these values to and from conv_buf.
' CurveSelectorBre decides whether the grid shows the two automatic values (2x2) or the curve
' (71x3). SetRowsAndColsNum, PrepareMDT, ConvertDataFromStructureToDataTable, CheckValidation and
' UpdateStruct each branch on it, so it must stay the same between them. Edits go through
' CheckValidation, which records accepted values in help_array, and then back into Weight through
' UpdateStruct.
Imports DalnoMex


Public Class BirdWeightBreeder
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Each array is declared with upper bound CURVE, so it holds 71 elements, indices 0 to 70.
    ''' </summary>
    Public Class Weight_Struct
        Public FemaleAuto As Single
        Public MaleAuto As Single
        Public CurveDay(CURVE) As Short
        Public FemaleWeight(CURVE) As UShort
        Public MaleWeight(CURVE) As UShort
    End Class

    ''' <summary>
    ''' CURVE is an upper bound, not a count: loops run 0 To CURVE (71 passes), which matches the 71
    ''' rows set in SetRowsAndColsNum.
    ''' </summary>
    Public Const CURVE As Integer = 70

    Public Weight As Weight_Struct

    Sub New()
        MyBase.New()
        m_intTableCommandID = 311
        ' Created here so CopyData and the grid conversions always have arrays to index.
        Weight = New Weight_Struct
        enable_send_to = True
        _ShowColumnsHeader = True
        m_boolReadTableSizeFromController = True

    End Sub

    Public ReadOnly Property IsBirdScaleDefined As Boolean
        Get
            ' True when any device in the "Scale" group is connected, whatever its IO type.
            Return m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Scale", TypeOfIO.Any)
        End Get
    End Property
    ''' <summary>
    ''' The getter reads the program setup object, while the setter writes m_enumCurveSelectorBre,
    ''' so assigning here does not change what the getter returns.
    ''' </summary>
    Public Property CurveSelectorBre As CurveSelectorBre
        Get
            Return m_objProgramSetup.CurveSelectorBre
        End Get
        Set(value As CurveSelectorBre)
            m_enumCurveSelectorBre = value

        End Set
    End Property
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' count is the running position handed to every converter call, starting at 1.
        Dim count As Integer = 1

        ' The same call sequence serves both directions, so the order of these calls fixes the
        ' buffer layout; the two automatic values come first.
        Utilities.ElementConverterA(conv_buf, Weight.FemaleAuto, data_direction, count)
        Utilities.ElementConverterA(conv_buf, Weight.MaleAuto, data_direction, count)
        ' Points are interleaved: day, female and male for point 0, then for point 1, and so on,
        ' rather than three whole arrays in turn.
        For i As Integer = 0 To CURVE
            Utilities.ElementConverterA(conv_buf, Weight.CurveDay(i), data_direction, count)
            Utilities.ElementConverterA(conv_buf, Weight.FemaleWeight(i), data_direction, count)
            Utilities.ElementConverterA(conv_buf, Weight.MaleWeight(i), data_direction, count)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        Select Case CurveSelectorBre
            ' Two rows, each holding a label column and a value column.
            Case CurveSelectorBre.RegimeGraph
                m_intTableTotalRows = 2
                m_intTableTotalColumns = 2

            Case Else
                ' CURVE + 1 rows, with columns for day, female and male.
                m_intTableTotalRows = 71
                m_intTableTotalColumns = 3

        End Select


    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try

            ' In the Diagram modes, columns other than the curve being drawn are made read-only.
            ' If a field name is missing, FirstOrDefault yields Nothing, and the exception lands
            ' in the Catch below.
            Select Case CurveSelectorBre
                Case CurveSelectorBre.RegimeGraph
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Day")
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Female")
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Male")

                Case CurveSelectorBre.Female
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Row")
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Col")
                Case CurveSelectorBre.DiagramFemale
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Row")
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Col")
                    MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Male")).FirstOrDefault.Item("IsReadOnly") = "TRUE"
                    MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Day")).FirstOrDefault.Item("IsReadOnly") = "TRUE"

                Case CurveSelectorBre.DiagramMale
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Row")
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Col")
                    MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Female")).FirstOrDefault.Item("IsReadOnly") = "TRUE"
                    MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Day")).FirstOrDefault.Item("IsReadOnly") = "TRUE"

                Case CurveSelectorBre.DiagramCommon
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Row")
                    RemoveRowMDTByFieldName("BirdWeightBreeder_Col")
                    MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Female")).FirstOrDefault.Item("IsReadOnly") = "TRUE"
                    MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Male")).FirstOrDefault.Item("IsReadOnly") = "TRUE"
                    MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "BirdWeightBreeder_Day")).FirstOrDefault.Item("IsReadOnly") = "TRUE"


                    Return True
            End Select

        Catch ex As Exception
            ' Any exception is logged and reported as False.
            Utilities.WriteErrorToFile("BirdWeightBroiler", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False

        End Try
        Return True
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Select Case CurveSelectorBre
            Case CurveSelectorBre.RegimeGraph
                dg_table(0, 0) = "BirdWeightFemaleAuto"
                dg_table(1, 0) = "BirdWeightMaleAuto"
                ' The automatic values are passed to WeightToView without the /1000 scaling the
                ' curve uses.
                dg_table(0, 1) = WeightToView(Weight.FemaleAuto)
                dg_table(1, 1) = WeightToView(Weight.MaleAuto)

            Case Else

                For row_cnt = 0 To CURVE
                    dg_table(row_cnt, 0) = Weight.CurveDay(row_cnt)
                    ' Curve weights are stored as whole numbers scaled by 1000: a stored 2450
                    ' becomes 2.45 before WeightToView.
                    dg_table(row_cnt, 1) = WeightToView(Weight.FemaleWeight(row_cnt) / 1000)
                    dg_table(row_cnt, 2) = WeightToView(Weight.MaleWeight(row_cnt) / 1000)
                Next
        End Select

        ' Keeps the shown values in help_array so that CheckValidation can put back the prior
        ' value of a rejected cell.
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case CurveSelectorBre
            Case CurveSelectorBre.RegimeGraph
                Weight.FemaleAuto = WeightToTransmit(CSng(dg_table(0, 1)))
                Weight.MaleAuto = WeightToTransmit(CSng(dg_table(1, 1)))
            Case Else

                For row_cnt = 0 To CURVE
                    Weight.CurveDay(row_cnt) = dg_table(row_cnt, 0)
                    ' Reverses the display scaling: 2.45 in the grid becomes 2450 before
                    ' WeightToTransmit, and the result is stored in a UShort.
                    Weight.FemaleWeight(row_cnt) = WeightToTransmit(CSng(dg_table(row_cnt, 1) * 1000))
                    Weight.MaleWeight(row_cnt) = WeightToTransmit(CSng(dg_table(row_cnt, 2) * 1000))
                Next
        End Select
    End Sub

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult
        'variables
        Dim ValidMin As Object = 0
        Dim ValidMax As Object = 0
        ' The result object is a shared field reset on each call, so callers should read it before
        ' the next validation.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""

        ' On a default-validation failure, the cell is reverted but ErrorCode stays NoError and no
        ' message is set.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
            'return the origignal value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        'thesettins for checkmin and checkmax
        Select Case CurveSelectorBre
            Case CurveSelectorBre.RegimeGraph

                ' In RegimeGraph every cell gets the same 0 to WeightToView(30) range, whatever
                ' its column.
                ValidMin = 0
                ValidMax = WeightToView(30)
            Case Else
                ' Any column past 2 keeps both bounds at 0.
                Select Case col_num

                    Case 0
                        ValidMin = 0
                        ValidMax = 500

                    Case 1, 2
                        ValidMin = 0
                        ' The limit goes through WeightToView, so it is in the same units as the
                        ' displayed weights.
                        ValidMax = WeightToView(30)

                End Select

        End Select
        'check min max
        If Not Utilities.CheckMinMaxValue(value, ValidMin, ValidMax) Then

            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OutOfRangeError
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        Else
            ' help_array changes only on acceptance, so a later rejection reverts to the last
            ' accepted value.
            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        End If
        Return m_objCheckValidationResult
    End Function

End Class
