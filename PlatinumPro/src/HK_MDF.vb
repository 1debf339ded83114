' Loads a block of 50 drive-card records from a shared conversion buffer and shows them as rows of
' a 12-column grid, one row per card. InitializeTable sets the table shape and data size. CopyData
' walks conv_buf card by card and fills m_listStructHK with eleven 16-bit values per card.
' ConvertDataFromStructureToDataTable then reads that list back into the grid. It must run after
' CopyData, because it indexes all 50 list entries directly.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HK_MDF
    Inherits cPlatinumProTable

    Private m_structHK As HK_MDF_Struct

    Const MDF_TOTAL_CARDS As Integer = 50
    Private m_listStructHK As New List(Of HK_MDF_Struct)

    Public Sub New()
        m_intTableCommandID = 335
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableTotalColumns = 12
        m_intTableTotalRows = MDF_TOTAL_CARDS
        ' Data size is the card count times the per-card struct size. For example, if sizeof
        ' reports 22 bytes for the eleven UInt16 fields, the size is 50 * 22 = 1100.
        m_intTotalTableDataSize = m_intTableTotalRows * sizeof(m_structHK)
        ' A zero size is raised to 1, so the stored data size is never zero.
        If m_intTotalTableDataSize = 0 Then m_intTotalTableDataSize = 1
        ' The record size comes from the base class's struct_size, not from the sizeof result
        ' above.
        m_intRecordSize = MyBase.struct_size

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim i As Integer
        Dim intIndex As Integer = 1

        ' Clearing first lets repeated calls rebuild the list instead of appending another 50
        ' entries.
        m_listStructHK.Clear()

        Dim iDriveStatus As UShort
        Dim iFaultContents As UShort
        Dim iFrequencyReference As UShort
        Dim iOutputFrequency As UShort
        Dim iDcBusVoltage As UShort
        Dim iOutputPower As UShort
        Dim iAccumulatedOperationTime As UShort
        Dim iAccumulatedOperationTimeSelect As UShort
        Dim iMotorSecondaryCurrent As UShort
        Dim iMotorExcitationCurrent As UShort
        Dim iHeatsinkTemperature As UShort

        ' Row count was set to MDF_TOTAL_CARDS in InitializeTable, so one pass produces exactly
        ' the 50 entries the grid loop expects.
        For i = 0 To (m_intTableTotalRows - 1)
            m_structHK = New HK_MDF_Struct
            ' All eleven conversions share intIndex and run in struct field order. Reordering or
            ' dropping one changes which buffer position lands in which field for this card and
            ' every card after it.
            ElementConverterA(conv_buf, iDriveStatus, data_direction, intIndex)
            ElementConverterA(conv_buf, iFaultContents, data_direction, intIndex)
            ElementConverterA(conv_buf, iFrequencyReference, data_direction, intIndex)
            ElementConverterA(conv_buf, iOutputFrequency, data_direction, intIndex)
            ElementConverterA(conv_buf, iDcBusVoltage, data_direction, intIndex)
            ElementConverterA(conv_buf, iOutputPower, data_direction, intIndex)
            ElementConverterA(conv_buf, iAccumulatedOperationTime, data_direction, intIndex)
            ElementConverterA(conv_buf, iAccumulatedOperationTimeSelect, data_direction, intIndex)
            ElementConverterA(conv_buf, iMotorSecondaryCurrent, data_direction, intIndex)
            ElementConverterA(conv_buf, iMotorExcitationCurrent, data_direction, intIndex)
            ElementConverterA(conv_buf, iHeatsinkTemperature, data_direction, intIndex)
            m_structHK.DriveStatus = iDriveStatus
            m_structHK.FaultContents = iFaultContents
            m_structHK.FrequencyReference = iFrequencyReference
            m_structHK.OutputFrequency = iOutputFrequency
            '//The value of the DC bus voltage 
            m_structHK.DcBusVoltage = Convert.ToUInt16(Math.Round(iDcBusVoltage, 2))
            m_structHK.OutputPower = iOutputPower
            m_structHK.AccumulatedOperationTime = iAccumulatedOperationTime
            m_structHK.AccumulatedOperationTimeSelect = iAccumulatedOperationTimeSelect
            m_structHK.MotorSecondaryCurrent = iMotorSecondaryCurrent
            m_structHK.MotorExcitationCurrent = iMotorExcitationCurrent
            m_structHK.HeatsinkTemperature = iHeatsinkTemperature

            ' Structure is a value type, so Add stores a copy. The next iteration's New starts
            ' from zeroed fields.
            m_listStructHK.Add(m_structHK)
        Next

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As Lang)
        Dim j As Integer = 0

        ' Indexes m_listStructHK directly for 0 to 49. If CopyData has not filled the list, this
        ' throws ArgumentOutOfRangeException.
        For j = 0 To (MDF_TOTAL_CARDS - 1)
            ' Column 0 holds a 1-based card number, so list entry 0 shows as card 1.
            dg_table(j, 0) = j + 1
            ' Any nonzero status shows LANG_KEY_ON_OFF(1); only zero shows LANG_KEY_ON_OFF(0).
            dg_table(j, 1) = IIf(m_listStructHK(j).DriveStatus > 0, LANG_KEY_ON_OFF(1), LANG_KEY_ON_OFF(0))
            dg_table(j, 2) = m_listStructHK(j).FaultContents
            dg_table(j, 3) = m_listStructHK(j).FrequencyReference
            dg_table(j, 4) = m_listStructHK(j).OutputFrequency
            dg_table(j, 5) = m_listStructHK(j).DcBusVoltage
            dg_table(j, 6) = m_listStructHK(j).OutputPower
            ' Both operation-time counters are passed through FromNumToTime rather than shown as
            ' raw numbers.
            dg_table(j, 7) = FromNumToTime(m_listStructHK(j).AccumulatedOperationTime)
            dg_table(j, 8) = FromNumToTime(m_listStructHK(j).AccumulatedOperationTimeSelect)
            dg_table(j, 9) = m_listStructHK(j).MotorSecondaryCurrent
            dg_table(j, 10) = m_listStructHK(j).MotorExcitationCurrent
            dg_table(j, 11) = TempToView_Int(m_listStructHK(j).HeatsinkTemperature, False)
        Next


    End Sub

    ''' <summary>
    ''' Holds one card's eleven values in the same order CopyData reads them. Together with the card
    ''' number in column 0, they fill the 12 grid columns.
    ''' </summary>
    Private Structure HK_MDF_Struct
        Public DriveStatus As UInt16
        Public FaultContents As UInt16
        Public FrequencyReference As UInt16
        Public OutputFrequency As UInt16
        Public DcBusVoltage As UInt16
        Public OutputPower As UInt16
        Public AccumulatedOperationTime As UInt16
        Public AccumulatedOperationTimeSelect As UInt16
        Public MotorSecondaryCurrent As UInt16
        Public MotorExcitationCurrent As UInt16
        Public HeatsinkTemperature As UInt16
    End Structure

End Class 'HK_MDF
