' Holds drain status for eight sensors, each with an EC value and a drain meter reading, and lays
' them out as a grid. CopyData fills both arrays from conv_buf one after the other.
' ConvertDataFromStructureToDataTable then shows one row per sensor, with both values formatted
' through DrainToView_Int.
Imports DalnoMex
Imports SolnoLio
Public Class HK_DrainStatus
    Inherits cIrrigationTable
    Protected Const MAX_DRAIN_SENSORS As Byte = 7
    Private Structure structDrainStatus
        Dim EC_Drain() As Single
        Dim Drain_Meter_RD() As Single
        ''' <summary>
        ''' ReDim(7) gives eight elements, indices 0 to 7, matching the loops to MAX_DRAIN_SENSORS.
        ''' </summary>
        Public Sub New(Dummy As Integer)
            ReDim EC_Drain(7)
            ReDim Drain_Meter_RD(7)
        End Sub
    End Structure
    ''' <summary>
    ''' Built with New(0) so both arrays exist before CopyData indexes them.
    ''' </summary>
    Private m_structDrainStatus As New structDrainStatus(0)
    Public Sub New()
        m_intTableCommandID = &HAB
        m_enumTableVersion = TableVersion.A
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        struct_size = Utilities.sizeof(m_structDrainStatus)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim conv_offset As Integer = 1
        ' All eight EC values are converted before all eight meter readings, so the buffer holds
        ' the two arrays back to back.
        For i = 0 To MAX_DRAIN_SENSORS
            ElementConverterA(conv_buf, m_structDrainStatus.EC_Drain(i), data_direction, conv_offset)
        Next i
        For i = 0 To MAX_DRAIN_SENSORS
            ElementConverterA(conv_buf, m_structDrainStatus.Drain_Meter_RD(i), data_direction, conv_offset)
        Next i
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        ' One row per sensor, 7 + 1 = 8.
        m_intTableTotalRows = MAX_DRAIN_SENSORS + 1
    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try

            Return True

        Catch ex As Exception
            WriteErrorToFile("HK_FilterFlushingStatus", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        For i = 0 To MAX_DRAIN_SENSORS

            ' Column 0 shows the 1-based sensor number, and the grid shows the meter reading
            ' before EC, the reverse of the transfer order.
            dg_table(i, 0) = i + 1
            dg_table(i, 1) = Drain_Meter_RD(i)
            dg_table(i, 2) = EC_Drain(i)
        Next

    End Sub
    ''' <summary>
    ''' The index goes straight to the array, so only 0 to 7 are valid.
    ''' </summary>
    Default Public ReadOnly Property EC_Drain(ByVal index As Object) As String
        Get
            Return DrainToView_Int(m_structDrainStatus.EC_Drain(index), False)
        End Get
    End Property
    Public ReadOnly Property Drain_Meter_RD(ByVal index As Object) As String
        Get
            Return DrainToView_Int(m_structDrainStatus.Drain_Meter_RD(index), False)
        End Get
    End Property
End Class
