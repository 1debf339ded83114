' Builds a read-only view of one fixed-size status record covering EC/pH targets and readings,
' flow, and per-fertilizer dosing channels. CopyData moves the record's fields to or from conv_buf
' in a fixed wire order. The properties turn raw values into display strings, language keys or
' "N/A" markers. PrepareMDT drops the rows of unused fertilizer channels, and
' ConvertDataFromStructureToDataTable fills the grid from the properties in the same row order.
Imports DalnoMex

Public Class HK_EC_PH_Status
    Inherits SolnoLio.cIrrigationTable

    ''' <summary>
    ''' Highest index, not a count: each ReDim below gives its array eight elements, 0 through 7,
    ''' matching the eight-entry loops in CopyData.
    ''' </summary>
    Public Const QTY_FERTILIZER As Byte = 7

    ''' <summary>
    ''' In-memory layout only; the byte order used on the wire is set by CopyData, which sends all
    ''' scalars first and the arrays after.
    ''' </summary>
    Private Structure structEC_PH_Status
        Dim EC_PH_STATUS As Byte
        Dim Fertilizer_Quantity As Byte
        Dim Dosing_Pump_Type() As Byte '* 8 byte
        Dim Fert_Open() As Single      '* 8*4 byte
        Dim Fert_Min() As Single       '* 8*4 byte
        Dim Fert_Act() As Single       '* 8*4 byte
        Dim Fert_Max() As Single       '* 8*4 byte
        Dim Fert_Flow() As Single      '* 8*4 byte
        Dim Ec_Target As Single
        Dim Ec_Actual As Single
        Dim Ph_Target As Single
        Dim Ph_Actual As Single
        Dim Ec_Pre_Target As Single
        Dim Ec_Pre_Actual As Single
        Dim Flow_Nominal As Single '* L*100
        Dim Flow_Actual As Single '* L*100

        ''' <summary>
        ''' VB structures cannot declare a parameterless constructor, so the unused argument only
        ''' provides a way to allocate the arrays; a default-constructed instance would leave them
        ''' Nothing.
        ''' </summary>
        Sub New(ByVal Dummy As Integer)
            ReDim Dosing_Pump_Type(QTY_FERTILIZER)
            ReDim Fert_Open(QTY_FERTILIZER)
            ReDim Fert_Min(QTY_FERTILIZER)
            ReDim Fert_Act(QTY_FERTILIZER)
            ReDim Fert_Max(QTY_FERTILIZER)
            ReDim Fert_Flow(QTY_FERTILIZER)
        End Sub
    End Structure
    ''' <summary>
    ''' Built through the dummy constructor so the arrays exist before CopyData or InitializeTable
    ''' touch them.
    ''' </summary>
    Private m_structEC_PH_Status As New structEC_PH_Status(0)
    ''' <summary>
    ''' Maps status codes 0 to 4 to language keys. Any other code is returned as its number
    ''' converted to text, so 7 becomes "7".
    ''' </summary>
    Public ReadOnly Property EC_PH_STATUS As String
        Get
            Select Case m_structEC_PH_Status.EC_PH_STATUS
                Case 0
                    Return "LangKey_EC_Irrigation"
                Case 1
                    Return "LangKey_EC_Wait"
                Case 2
                    Return "LangKey_EC_Pause"
                Case 3
                    Return "LangKey_EC_Hydraulic"
                Case 4
                    Return "LangKey_EC_Fail"
                Case Else
                    Return m_structEC_PH_Status.EC_PH_STATUS
            End Select

        End Get
    End Property

    ''' <summary>
    ''' Exposed as a string, so callers convert it back: PrepareMDT assigns it to a Byte loop
    ''' variable, and the grid loop applies CByte.
    ''' </summary>
    Public ReadOnly Property Fertilizer_Quantity As String
        Get
            Return m_structEC_PH_Status.Fertilizer_Quantity
        End Get
    End Property

    ''' <summary>
    ''' Default indexed property, so table(j) yields the pump-type key for channel j. Codes above 3
    ''' come back as plain digits.
    ''' </summary>
    Default Public ReadOnly Property Dosing_Pump_Type(ByVal index As Integer) As String
        Get
            Select Case m_structEC_PH_Status.Dosing_Pump_Type(index)
                Case 0
                    Return "LangKey_DP_Ventury"
                Case 1
                    Return "LangKey_DP_Hydraulic"
                Case 2
                    Return "LangKey_DP_Electric"
                Case 3
                    Return "LangKey_DP_Analog"
                Case Else
                    Return m_structEC_PH_Status.Dosing_Pump_Type(index)
            End Select
        End Get
    End Property

    ''' <summary>
    ''' All four percent properties pass the raw Single through PercentToViewN0 unchanged.
    ''' </summary>
    Public ReadOnly Property Fert_Open(ByVal index As Integer) As String
        Get
            Return PercentToViewN0(m_structEC_PH_Status.Fert_Open(index))
        End Get
    End Property

    Public ReadOnly Property Fert_Min(ByVal index As Integer) As String
        Get
            Return PercentToViewN0(m_structEC_PH_Status.Fert_Min(index))
        End Get
    End Property

    Public ReadOnly Property Fert_Act(ByVal index As Integer) As String
        Get
            Return PercentToViewN0(m_structEC_PH_Status.Fert_Act(index))
        End Get
    End Property

    Public ReadOnly Property Fert_Max(ByVal index As Integer) As String
        Get
            Return PercentToViewN0(m_structEC_PH_Status.Fert_Max(index))
        End Get
    End Property

    Public ReadOnly Property Fert_Flow(ByVal index As Integer) As String
        Get
            ' -1 marks a channel with no flow reading and is shown as dashes instead of a
            ' formatted number.
            If m_structEC_PH_Status.Fert_Flow(index) = -1 Then
                Return "- - -"
            Else
                Return WaterToViewN1(m_structEC_PH_Status.Fert_Flow(index))
            End If
        End Get
    End Property

    Public ReadOnly Property Ec_Target() As String
        Get
            ' If ECPHToView_Int returns text CDbl cannot parse, the exception is caught and that
            ' text is shown as is; otherwise it is reformatted to one decimal.
            Dim result As String = ECPHToView_Int(m_structEC_PH_Status.Ec_Target, False)
            Try
                Return FormatNumber(CDbl(result), 1)
            Catch ex As Exception
                Return result
            End Try
        End Get
    End Property

    Public ReadOnly Property Ec_Actual() As String
        Get
            Dim result As String = ECPHToView_Int(m_structEC_PH_Status.Ec_Actual, False)
            Try
                Return FormatNumber(CDbl(result), 1)
            Catch ex As Exception
                Return result
            End Try
        End Get
    End Property

    Public ReadOnly Property Ph_Target() As String
        Get
            Dim result As String = ECPHToView_Int(m_structEC_PH_Status.Ph_Target, False)
            Try
                Return FormatNumber(CDbl(result), 1)
            Catch ex As Exception
                Return result
            End Try
        End Get
    End Property

    Public ReadOnly Property Ph_Actual() As String
        Get
            Dim result As String = ECPHToView_Int(m_structEC_PH_Status.Ph_Actual, False)
            Try
                Return FormatNumber(CDbl(result), 1)
            Catch ex As Exception
                Return result
            End Try
        End Get
    End Property

    Public ReadOnly Property Ec_Pre_Target() As String
        Get
            ' 10100 marks a missing pre-EC value, so "N/A" is returned before any conversion.
            If m_structEC_PH_Status.Ec_Pre_Target = 10100 Then Return "N/A"
            Dim result As String = ECPHToView_Int(m_structEC_PH_Status.Ec_Pre_Target, False)
            Try
                Return FormatNumber(CDbl(result), 1)
            Catch ex As Exception
                Return result
            End Try
        End Get
    End Property

    Public ReadOnly Property Ec_Pre_Actual() As String
        Get
            If m_structEC_PH_Status.Ec_Pre_Actual = 10100 Then Return "N/A"
            Dim result As String = ECPHToView_Int(m_structEC_PH_Status.Ec_Pre_Actual, False)
            Try
                Return FormatNumber(CDbl(result), 1)
            Catch ex As Exception
                Return result
            End Try
        End Get
    End Property

    Public ReadOnly Property Flow_Nominal() As String
        Get
            ' Raw flow is stored in hundredths of a litre. For example, 12345 becomes 123.45
            ' before FormattedWaterToView, and if the result parses it is shown with three
            ' decimals.
            Dim result As String = FormattedWaterToView(m_structEC_PH_Status.Flow_Nominal / 100)
            Try
                Return FormatNumber(CDbl(result), 3)
            Catch ex As Exception
                Return result
            End Try
        End Get
    End Property

    Public ReadOnly Property Flow_Actual() As String
        Get
            Dim result As String = FormattedWaterToView(m_structEC_PH_Status.Flow_Actual / 100)
            Try
                Return FormatNumber(CDbl(result), 3)
            Catch ex As Exception
                Return result
            End Try
        End Get
    End Property

    Public Sub New()
        ' Marks this table to the base class by command 60 and Version_1, with column headers
        ' shown.
        m_intTableCommandID = 60
        m_enumTableVersion = TableVersion.Version_1
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Record size comes from the in-memory structure, and since there is one record the total
        ' table size equals it.
        struct_size = Utilities.sizeof(m_structEC_PH_Status)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = Me.m_intRecordSize
    End Sub

    ''' <summary>
    ''' Read and write share this one routine, so the field order is the wire format and changing it
    ''' shifts every later field. Per the trailing byte counts the record is 1+1+8×4+8+5×32 = 202
    ''' bytes, starting at offset 1.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.EC_PH_STATUS, data_direction, index) '1
        Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Fertilizer_Quantity, data_direction, index) '1
        Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Ec_Target, data_direction, index) '4
        Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Ec_Actual, data_direction, index) '4
        Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Ph_Target, data_direction, index) '4
        Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Ph_Actual, data_direction, index) '4
        Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Ec_Pre_Target, data_direction, index) '4
        Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Ec_Pre_Actual, data_direction, index) '4
        Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Flow_Nominal, data_direction, index) '4
        Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Flow_Actual, data_direction, index) '4
        ' All eight channel slots are always transferred, whatever Fertilizer_Quantity says, so
        ' the record length stays fixed.
        For i As Integer = 0 To 7
            Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Dosing_Pump_Type(i), data_direction, index) '8
        Next
        For i As Integer = 0 To 7
            Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Fert_Open(i), data_direction, index) '4*8
        Next
        For i As Integer = 0 To 7
            Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Fert_Min(i), data_direction, index) '4*8
        Next
        For i As Integer = 0 To 7
            Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Fert_Act(i), data_direction, index) '4*8
        Next
        For i As Integer = 0 To 7
            Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Fert_Max(i), data_direction, index) '4*8
        Next
        For i As Integer = 0 To 7
            Utilities.ElementConverterA(conv_buf, m_structEC_PH_Status.Fert_Flow(i), data_direction, index) '4*8
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' Two columns with the row total written as its parts.
        m_intTableTotalRows = 6 + 1 + 4 + 54 '65
    End Sub

    ''' <summary>
    ''' Templates take a 1-based channel number, so channel index 2 yields names such as
    ''' "Fert3_Min".
    ''' </summary>
    Dim FertOpen_MDTFieldName As String = "Fert{0}_Open"
    Dim FertMin_MDTFieldName As String = "Fert{0}_Min"
    Dim FertAct_MDTFieldName As String = "Fert{0}_Act"
    Dim FertMax_MDTFieldName As String = "Fert{0}_Max"
    Dim FertFlow_MDTFieldName As String = "Fert{0}_Flow"
    Dim PumpType_MDTFieldName As String = "Fert{0}_Pump_Type"
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' Removes the rows of channels beyond the reported quantity. With a quantity of 3, i
            ' runs 3 to 7 and rows for Fert4 through Fert8 go. With 0 all eight are removed, and
            ' at 8 or more the loop does not run.
            For i As Byte = Me.Fertilizer_Quantity To 7
                RemoveRowMDTByFieldName(String.Format(FertOpen_MDTFieldName, i + 1))
                RemoveRowMDTByFieldName(String.Format(FertMin_MDTFieldName, i + 1))
                RemoveRowMDTByFieldName(String.Format(FertAct_MDTFieldName, i + 1))
                RemoveRowMDTByFieldName(String.Format(FertMax_MDTFieldName, i + 1))
                RemoveRowMDTByFieldName(String.Format(FertFlow_MDTFieldName, i + 1))
                RemoveRowMDTByFieldName(String.Format(PumpType_MDTFieldName, i + 1))
            Next
            Return True
        Catch ex As Exception
            ' Any failure is logged and reported as False instead of being thrown to the caller.
            Utilities.WriteErrorToFile("HK_ProgramStatus", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Each call takes its position from the shared counter i, so the call order must match the row
    ''' order left after PrepareMDT.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim i As Integer = 0
        dg_table.AddData(Ec_Target, Utilities.GetIncrementValue(i))
        dg_table.AddData(Ec_Actual, Utilities.GetIncrementValue(i))
        dg_table.AddData(Ph_Target, Utilities.GetIncrementValue(i))
        dg_table.AddData(Ph_Actual, Utilities.GetIncrementValue(i))
        dg_table.AddData(Ec_Pre_Target, Utilities.GetIncrementValue(i))
        dg_table.AddData(Ec_Pre_Actual, Utilities.GetIncrementValue(i))
        dg_table.AddData(EC_PH_STATUS, Utilities.GetIncrementValue(i))
        dg_table.AddData(Flow_Nominal, Utilities.GetIncrementValue(i))
        dg_table.AddData(Flow_Actual, Utilities.GetIncrementValue(i))

        ' Only active channels are added, six cells each. With 3 fertilizers that is 9 + 18 = 27
        ' cells. A quantity of 0 gives 0 To -1, which adds no channel cells.
        For j As Integer = 0 To CByte(Fertilizer_Quantity) - 1
            dg_table.AddData(Fert_Open(j), Utilities.GetIncrementValue(i))
            dg_table.AddData(Fert_Min(j), Utilities.GetIncrementValue(i))
            dg_table.AddData(Fert_Act(j), Utilities.GetIncrementValue(i))
            dg_table.AddData(Fert_Max(j), Utilities.GetIncrementValue(i))
            dg_table.AddData(Fert_Flow(j), Utilities.GetIncrementValue(i))
            dg_table.AddData(Dosing_Pump_Type(j), Utilities.GetIncrementValue(i))
        Next
    End Sub

End Class
