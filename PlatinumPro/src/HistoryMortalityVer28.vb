' Decodes blocks of mortality history received from a controller into rows of a data table named
' "Mortality". CopyData walks conv_buf and queues one MortalityHistoryRecordData per record.
' AddReceivedRecordToDB then takes one queued record per call and writes it as a DataRow into
' m_dtObjTableDB. InitializeTable must run before either of them, because it creates that table
' and sets struct_size and m_intRecordSize. SetRowsAndColsNum reports the table's size and leaves
' RecordIndex out of the column count.
Imports ControllerConfiguration.cConfigurationTableIndexes
Imports System.Runtime.InteropServices
Imports DevicesGroupsManager.cDevicesGroupsManager
Imports DalnoMex

Public Class HistoryMortalityVer28
    Inherits cPlatinumProHistoryTable

    ''' <summary>
    ''' Holds one decoded record. CopyData reads the fields in a different order from the one
    ''' declared here, so this declaration does not describe the block layout.
    ''' </summary>
    Private Structure MortalityHistoryRecordData
        Public GrowthDay As Int16
        Public RecordIndex As UInt16
        Public MaleMortality As Int32
        Public FemaleMortality As Int32
        Public TotalMortality As Int32
        Public MaleCulled As Int32
        Public FemaleCulled As Int32
        Public TotalCulled As Int32
        Public MaleTotal As Int32
        Public FemaleTotal As Int32
        Public TotalTotal As Int32
        ''' <summary>
        ''' The percent fields hold hundredths, and AddReceivedRecordToDB divides them by 100.
        ''' </summary>
        Public MalePercent As Int16
        Public FemalePercent As Int16
        Public TotalPercent As Int16
        Public MaleUpdate As Int32
        Public FemaleUpdate As Int32
        Public TotalUpdate As Int32
    End Structure

    Public Sub New()
        MyBase.New

        Me._ShowColumnsHeader = True
        Me.m_strTableName = "Mortality"
        Me.select_last_row = True
        Me.m_boolIsColumnOrderSetByMetadata = True
        ' The column order comes from metadata, and GROWTHDAY is excluded when columns are
        ' organised.
        Me.m_strListOrganiseColumnsToIgnore.AddRange(New String() {"GROWTHDAY"})
        Me.m_intTableCommandID = 323
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' creating the table object for use while putting data inside (in AddDateToDB function'
        Me.CreateHistoryDBTable()

        Me.m_objHistoryRecord = New MortalityHistoryRecordData

        ' The structure size alone leaves out the record number, hence the extra 2 bytes.
        ' m_intRecordSize is given the same total.
        Me.struct_size = Utilities.sizeof(Me.m_objHistoryRecord) + 2   'including 2 bytes for the record number
        Me.m_intRecordSize = Me.struct_size

        Utilities.DisposeObject(Me.m_objHistoryRecord)
    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' conv_buf holds the block from index 1 on, as the message assembly fills it.
        Dim hist_idx = 1
        ' Makes one pass per record, so m_intNofRecordsInBlock must already hold the record count
        ' for the current block.
        For m_group_index = 0 To Me.m_intNofRecordsInBlock - 1
            Me.m_objHistoryRecord = New MortalityHistoryRecordData

            ' Fields are converted in the block's order: mortality, culled, totals and updates,
            ' then growth day, record index and percents. Because this order differs from the
            ' structure's declaration, moving a call shifts which bytes land in which field.
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.MaleMortality, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.FemaleMortality, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.TotalMortality, data_direction, hist_idx)

            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.MaleCulled, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.FemaleCulled, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.TotalCulled, data_direction, hist_idx)

            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.MaleTotal, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.FemaleTotal, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.TotalTotal, data_direction, hist_idx)

            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.MaleUpdate, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.FemaleUpdate, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.TotalUpdate, data_direction, hist_idx)

            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.GrowthDay, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.RecordIndex, data_direction, hist_idx)

            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.MalePercent, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.FemalePercent, data_direction, hist_idx)
            Utilities.ElementConverterA(Me.conv_buf, Me.m_objHistoryRecord.TotalPercent, data_direction, hist_idx)

            ' Skips 2 more bytes after each record's fields, before the next record starts.
            hist_idx += +2

            Me.m_intCurrentPCIndex = m_objHistoryRecord.RecordIndex

            ' A zero RecordIndex is rejected. The throw ends the loop, so records already queued
            ' from this block stay in m_objRecordsQueue and m_intHistoryIndex keeps its old value.
            If Me.m_intCurrentPCIndex = 0 Then
                Throw New Exception("Invalid Data Received From Controller: Record Index Turn To 0 (Zero) Inside the Buffer!!!")
            End If

            Me.m_objRecordsQueue.Enqueue(Me.m_objHistoryRecord)

            Utilities.DisposeObject(Me.m_objHistoryRecord)
        Next

        ' Saves the position where reading stopped, counted from the starting index of 1.
        Me.m_intHistoryIndex = hist_idx
    End Sub

    ''' <summary>
    ''' Handles exactly one queued record per call, so it must be called once for each record that
    ''' CopyData enqueued.
    ''' </summary>
    Protected Overrides Sub AddReceivedRecordToDB()

        'Create new Record
        Me.m_objQueueRecord = Me.m_objRecordsQueue.Dequeue()
        Me.m_objTableRecordToAdd = Me.m_dtObjTableDB.NewRow()

        'Save records to table
        Me.m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.GrowthDay
        Me.m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex

        ' Keeps the index of every row added. Val turns the stored value into a Double.
        Me.m_intListAddedIndexes.Add(Val(Me.m_objTableRecordToAdd("RecordIndex")))

        Me.m_objTableRecordToAdd("MaleMortality") = m_objQueueRecord.MaleMortality
        Me.m_objTableRecordToAdd("FemaleMortality") = m_objQueueRecord.FemaleMortality
        Me.m_objTableRecordToAdd("TotalMortality") = m_objQueueRecord.TotalMortality

        Me.m_objTableRecordToAdd("MaleCulled") = m_objQueueRecord.MaleCulled
        Me.m_objTableRecordToAdd("FemaleCulled") = m_objQueueRecord.FemaleCulled
        Me.m_objTableRecordToAdd("TotalCulled") = m_objQueueRecord.TotalCulled

        Me.m_objTableRecordToAdd("MaleTotal") = m_objQueueRecord.MaleTotal
        Me.m_objTableRecordToAdd("FemaleTotal") = m_objQueueRecord.FemaleTotal
        Me.m_objTableRecordToAdd("TotalTotal") = m_objQueueRecord.TotalTotal

        ' The stored value is in hundredths; for example, 1234 becomes 12.34. The / operator gives
        ' a floating-point result, so the fraction is kept.
        Me.m_objTableRecordToAdd("MalePercent") = m_objQueueRecord.MalePercent / 100
        Me.m_objTableRecordToAdd("FemalePercent") = m_objQueueRecord.FemalePercent / 100
        Me.m_objTableRecordToAdd("TotalPercent") = m_objQueueRecord.TotalPercent / 100

        Me.m_objTableRecordToAdd("MaleUpdate") = m_objQueueRecord.MaleUpdate
        Me.m_objTableRecordToAdd("FemaleUpdate") = m_objQueueRecord.FemaleUpdate
        Me.m_objTableRecordToAdd("TotalUpdate") = m_objQueueRecord.TotalUpdate

        'Add the record to the data table
        Me.m_dtObjTableDB.Rows.Add(Me.m_objTableRecordToAdd)

        Utilities.DisposeObject(Me.m_objQueueRecord)
        Utilities.DisposeObject(Me.m_objTableRecordToAdd)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalRows = Me.m_dtObjTableDB.Rows.Count

        ' RecordIndex is not counted as a column; for example, 16 columns that include it are
        ' reported as 15.
        If Me.m_dtObjTableDB.Columns.Contains("RecordIndex") Then
            Me.m_intTableTotalColumns = Me.m_dtObjTableDB.Columns.Count - 1
        Else
            Me.m_intTableTotalColumns = Me.m_dtObjTableDB.Columns.Count
        End If
    End Sub
End Class
