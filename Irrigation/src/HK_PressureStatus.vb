' Holds inlet and outlet pressure as a two-field record and shows them in a two-row grid. CopyData
' converts both from conv_buf in order, and ConvertDataFromStructureToDataTable writes them into
' column 1, formatted through PressureToView.
Imports DalnoMex
Imports SolnoLio
Public Class HK_PressureStatus
    Inherits cIrrigationTable

    Private Structure structPressureStatus
        Dim Pressure_In As Single
        Dim Pressure_Out As Single
    End Structure
    Private m_structPressureStatus As New structPressureStatus

    Public Sub New()
        m_intTableCommandID = &H94
        m_enumTableVersion = TableVersion.A
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' There is one record per table, so the total size equals the record size taken from the
        ' structure.
        struct_size = Utilities.sizeof(m_structPressureStatus)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The offset starts at 1 and is shared by both calls, so inlet pressure precedes outlet
        ' pressure in conv_buf.
        Dim conv_offset As Integer = 1

        ElementConverterA(conv_buf, m_structPressureStatus.Pressure_In, data_direction, conv_offset)
        ElementConverterA(conv_buf, m_structPressureStatus.Pressure_Out, data_direction, conv_offset)
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub
    Public ReadOnly Property Pressure_In As String
        Get
            Return PressureToView(m_structPressureStatus.Pressure_In)
        End Get
    End Property
    Public ReadOnly Property Pressure_Out As String
        Get
            Return PressureToView(m_structPressureStatus.Pressure_Out)
        End Get
    End Property
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' row_index starts at 0 by default, and GetIncrementValue supplies the row for each value
        ' in turn.
        Dim row_index As Integer
        dg_table(GetIncrementValue(row_index), 1) = Pressure_In
        dg_table(GetIncrementValue(row_index), 1) = Pressure_Out

    End Sub
End Class
