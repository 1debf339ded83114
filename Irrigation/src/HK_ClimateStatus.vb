' Holds one climate status record, made up of VPD settings and values plus temperature and
' humidity arrays, and shows it as a grid. InitializeTable sizes the record from the structure,
' and CopyData then moves each field through ElementConverterA in a fixed sequence.
' ConvertDataFromStructureToDataTable reads the arrays back through the Temperature and Humidity
' properties. Index 0 of each array is shown as the average row at the bottom, and indices 1 to 8
' as numbered rows above it.
Imports DalnoMex
Imports SolnoLio
Public Class HK_ClimateStatus
    Inherits cIrrigationTable
    Protected Const QTY_SENSORS As Byte = 7
    Protected Const QTY_AVG As Byte = 1
    ''' <summary>
    ''' Field order here matches the order in which CopyData converts them, and the arrays stay
    ''' Nothing unless the Dummy constructor runs.
    ''' </summary>
    Private Structure structClimateStatus
        Dim vpd_status As Byte
        Dim VPD_Temp_sens_num As Byte
        Dim VPD_Hum_sens_num As Byte
        Dim VPD_temp_sen_function As Byte
        Dim VPD_Hum_sen_function As Byte
        Dim vpd As Single
        Dim vpd_sum As Single
        Dim Temperature() As Single
        Dim Humidity() As Single

        ''' <summary>
        ''' The Dummy argument only lets a structure constructor run. ReDim(8) gives nine elements,
        ''' indices 0 to 8, matching the loops that run to QTY_SENSORS + QTY_AVG.
        ''' </summary>
        Public Sub New(Dummy As Integer)
            ReDim Temperature(8)
            ReDim Humidity(8)
        End Sub
    End Structure
    ''' <summary>
    ''' Built with New(0) so both arrays exist before CopyData or the properties index them.
    ''' </summary>
    Private m_structClimateStatus As New structClimateStatus(0)


    Public Sub New()
        m_intTableCommandID = &H3E
        m_enumTableVersion = TableVersion.A
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The record size comes from the structure itself, and because the table holds one record,
        ' the total size equals the record size.
        struct_size = Utilities.sizeof(m_structClimateStatus)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The offset starts at 1 and is shared by every call, so the order of the calls fixes
        ' which part of conv_buf each field maps to.
        Dim conv_offset As Integer = 1

        ElementConverterA(conv_buf, m_structClimateStatus.vpd_status, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structClimateStatus.VPD_Temp_sens_num, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structClimateStatus.VPD_Hum_sens_num, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structClimateStatus.VPD_temp_sen_function, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structClimateStatus.VPD_Hum_sen_function, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structClimateStatus.vpd, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structClimateStatus.vpd_sum, data_direction, conv_offset)
        ' 7 + 1 = 8, so nine temperatures (indices 0 to 8) are converted, then nine humidities.
        For i = 0 To QTY_SENSORS + QTY_AVG
            ElementConverterA(conv_buf, m_structClimateStatus.Temperature(i), data_direction, conv_offset)
        Next i
        For i = 0 To QTY_SENSORS + QTY_AVG
            ElementConverterA(conv_buf, m_structClimateStatus.Humidity(i), data_direction, conv_offset)
        Next i
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        ' Eight numbered sensor rows plus one average row.
        m_intTableTotalRows = QTY_SENSORS + QTY_AVG + 1
    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try

            Return True
        Catch ex As Exception
            WriteErrorToFile("HK_FilterFlushingStatus", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Converts through TempToView_Int and rounds to one decimal, so "23.46" becomes "23.5". If the
    ''' text cannot be parsed as a number, it is returned unchanged.
    ''' </summary>
    Default Public ReadOnly Property Temperature(ByVal index As Integer) As String
        Get
            Dim conv_temp As Single
            Dim temp_str As String

            conv_temp = m_structClimateStatus.Temperature(index)
            temp_str = TempToView_Int(conv_temp, False)
            Try
                Return FormatNumber(CDbl(temp_str), 1)
            Catch ex As Exception
                Return temp_str
            End Try
        End Get
    End Property
    ''' <summary>
    ''' Same path as Temperature, but through HumToView_Int.
    ''' </summary>
    Public ReadOnly Property Humidity(ByVal index As Integer) As String
        Get
            Dim conv_humid As Single
            Dim temp_str As String

            conv_humid = m_structClimateStatus.Humidity(index)
            temp_str = HumToView_Int(conv_humid, False)
            Try
                Return FormatNumber(CDbl(temp_str), 1)
            Catch ex As Exception
                Return temp_str
            End Try
        End Get
    End Property

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim i, row_index As Integer

        ' Index i goes to row i - 1, so sensors 1 to 8 fill rows 0 to 7 and column 0 shows the
        ' sensor number.
        For i = 1 To QTY_SENSORS + QTY_AVG
            row_index = i - 1
            dg_table(row_index, 0) = i
            dg_table(row_index, 1) = Temperature(i)
            dg_table(row_index, 2) = Humidity(i)
        Next
        ' After the loop row_index is 7, so the average from index 0 goes in row 8.
        row_index += 1
        dg_table(row_index, 0) = "HK_ClimateStatusAvg"
        dg_table(row_index, 1) = Temperature(0)
        dg_table(row_index, 2) = Humidity(0)

    End Sub
End Class
