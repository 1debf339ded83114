' Reads power-consumption history blocks from the controller and shows them as one row per record.
' CopyData unpacks every record of a received block from conv_buf into PowerConsumptionRecordData
' values and queues them. AddReceivedRecordToDB then moves one queued record into the DataTable,
' truncating the consumption figures to whole numbers. The constructor has to define the column
' names and create the table before any rows can be added. TableMenuCanBeDisplay blocks the table
' when the configuration has no current-sense relay card.
Imports DalnoMex

Public Class HistoryPowerConsumption
    Inherits cPlatinumProHistoryTable


    Public Sub New()
        Me._ShowColumnsHeader = True

        Dim recordData As New PowerConsumptionRecordData
        m_objHistoryRecord = recordData
        ' A throwaway record exists only so its byte size can be measured; the size becomes the
        ' record size and the instance is disposed at the end of the constructor.
        struct_size = Utilities.sizeof(m_objHistoryRecord)
        m_strTableName = "Power Consumption"
        m_strListDBTableColumnsNames.AddRange(New String() {"Heaters", "Fans", "Lights", "Others", "ToalPerDay", "ChangeRate"})
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intTableCommandID = 116

        Utilities.DisposeObject(m_objHistoryRecord)
    End Sub
    ''' <summary>
    ''' Initialize table
    ''' </summary>
    ''' <param name="TablePreferncesSet"></param>
    ''' <param name="RelatedObjects"></param>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub
    Public Overrides Function TableMenuCanBeDisplay() As String
        ' A non-empty return is a language key that explains why the table cannot be shown; an
        ' empty string allows it.
        If m_objConfigurator.TotalCurrentSenseRelaysCard = 0 Then
            Return "PP_CurrentSenseCardNoIstalled"
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' copy data to data structure
    ''' </summary>
    ''' <param name="data_direction">direction of copy data from data_structure to class variables, or from class variables to data_structure</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim index As Integer = 1
        ' Each pass reads one record. The field order here must match PowerConsumptionRecordData
        ' and the controller's layout, because index advances through conv_buf field by field.
        For i As Integer = 0 To m_intNofRecordsInBlock - 1
            ' A fresh record is created for every entry so that each queued item is separate from
            ' the next one being filled.
            m_objHistoryRecord = New PowerConsumptionRecordData
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.GrowthDay, data_direction, index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.RecordIndex, data_direction, index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Heaters, data_direction, index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Fans, data_direction, index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Lights, data_direction, index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.Others, data_direction, index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.ToalPerDay, data_direction, index)
            Utilities.ElementConverterA(conv_buf, m_objHistoryRecord.ChangeRate, data_direction, index)
            ' After the loop this holds the RecordIndex of the last record in the block.
            m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex
            m_objRecordsQueue.Enqueue(m_objHistoryRecord)
            Utilities.DisposeObject(m_objHistoryRecord)
        Next
        ' The final buffer position is kept so later processing knows where this block's records
        ' ended.
        m_intHistoryIndex = index
    End Sub


    Protected Overrides Sub AddReceivedRecordToDB()
        Try
            ' Queue.Dequeue throws on an empty queue; that exception, like any other failure here,
            ' is logged and no row is added.
            m_objQueueRecord = m_objRecordsQueue.Dequeue
            m_objTableRecordToAdd = m_dtObjTableDB.NewRow
            m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
            m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
            m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
            ' Math.Truncate drops the fraction without rounding, so 12.9 is stored as 12 and -3.7
            ' as -3.
            m_objTableRecordToAdd("Heaters") = Math.Truncate(m_objQueueRecord.Heaters)
            m_objTableRecordToAdd("Fans") = Math.Truncate(m_objQueueRecord.Fans)
            m_objTableRecordToAdd("Lights") = Math.Truncate(m_objQueueRecord.Lights)
            m_objTableRecordToAdd("Others") = Math.Truncate(m_objQueueRecord.Others)
            m_objTableRecordToAdd("ToalPerDay") = Math.Truncate(m_objQueueRecord.ToalPerDay)
            ' A ChangeRate of -1 is shown as the not-available language key instead of a number.
            m_objTableRecordToAdd("ChangeRate") = IIf(m_objQueueRecord.ChangeRate = -1, Utilities.LANG_KEY_NA, m_objQueueRecord.ChangeRate)
            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)

        Catch ex As Exception
            Utilities.WriteErrorToFile("HistoryFeed", "AddReceivedRecordToDB", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NoError, Nothing)
        End Try
        ' Disposal runs after the Try block, so it happens whether or not the row was added.
        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        If m_dtObjTableDB.Columns.Contains("RecordIndex") Then
            ' RecordIndex stays in the table but is not shown, so it is left out of the visible
            ' column count.
            m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 1
        Else
            m_intTableTotalColumns = m_dtObjTableDB.Columns.Count
        End If
    End Sub


    ''' <summary>
    ''' The field sizes and order define one record in conv_buf: two 16-bit integers, five Singles
    ''' and a final 16-bit ChangeRate.
    ''' </summary>
    Private Structure PowerConsumptionRecordData
        Public GrowthDay As Int16
        Public RecordIndex As UInt16
        Public Heaters As Single
        Public Fans As Single
        Public Lights As Single
        Public Others As Single
        Public ToalPerDay As Single
        Public ChangeRate As Int16
    End Structure
End Class
