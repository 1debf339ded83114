' Base for IO tables. Its ReadData overloads only size a buffer and report success, and transmit
' copying only resizes conv_buf. UpdateChangesMonitorTracker snapshots each row's monitored
' columns plus a trailing changed flag, and DataHasChange reports whether any row's flag is True.
Imports DalnoMex
Imports SolnoLio
Public Class cPlatinumProIOBaseTable
    Inherits cPlatinumProTable
    Protected m_boolDataHasChange As Boolean
    ''' <summary>
    ''' Keyed by row, each list holds the monitored cell values followed by one Boolean changed
    ''' flag.
    ''' </summary>
    Protected m_objChangesMonitorTracker As New Dictionary(Of Short, List(Of Object))
    Protected Const CHANNEL_COLUMN As Byte = 0
    Protected Const FUNC_NAME_COLUMN As Byte = 1
    Protected Const DEVICE_NUMBER_COLUMN As Byte = 2
    Protected Const NC_COLUMN As Byte = 3
    Protected Const NC_CARD_TYPE As Byte = 3
    Protected MONITOR_FLAG_INDEX As Byte = 2
    Protected m_intFirstDataColumnToMonitor As Byte = 1
    Protected m_intMonitorTrackerDataColumnCounter As Byte

    Public Overloads Overrides Function ReadData(ByRef buffer() As Byte, ByVal Primary As Byte, ByVal TableCommand As Short, ByVal TableSize As UInt16, ByVal Offset As UInt16, ByVal TableVersion As TableVersion) As Boolean
        ' The ReDim bound is the upper index, so the buffer holds TableSize + 1 bytes.
        ReDim buffer(TableSize)

        Return True
    End Function
    Public Overloads Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UInt16) As Boolean
        ReDim conv_buf(m_intTotalTableDataSize)
        Return True
    End Function
    Public Overloads Overrides Function ReadData(ByVal Primary As Byte, ByVal bytes_to_read As UInt16, ByVal offset As UInt16) As Boolean
        ReDim conv_buf(bytes_to_read)
        Return True
    End Function
    Protected Overrides Sub CopyDataForReceive()
    End Sub
    Protected Overrides Sub CopyDataForTransmit()

        ReDim conv_buf(m_intTotalTableDataSize)
    End Sub
    Protected Sub UpdateChangesMonitorTracker(ByVal dg_table As DalnoMex.datagridTable)
        For row As Integer = 0 To m_intTableTotalRows - 1
            Dim value As New List(Of Object)
            m_intMonitorTrackerDataColumnCounter = 0
            ' With 5 columns and monitoring from column 1, values go to indices 0 to 3 and the
            ' flag goes to index 4.
            For col As Integer = m_intFirstDataColumnToMonitor To m_intTableTotalColumns - 1
                value.Add(dg_table.Item(row, col))
                m_intMonitorTrackerDataColumnCounter += 1
            Next

            'The index of the flag = the following index of data columns (starting with 0)
            MONITOR_FLAG_INDEX = m_intMonitorTrackerDataColumnCounter
            value.Add(False)
            ' A row's first snapshot is kept, and later calls do not overwrite its values or flag.
            If Not m_objChangesMonitorTracker.ContainsKey(row) Then
                m_objChangesMonitorTracker.Add(row, value)
            End If
        Next
    End Sub
    Protected Function DataHasChange() As Boolean
        ' FirstOrDefault gives Nothing only when no row's flag is True, including when the tracker
        ' is empty.
        If IsNothing(m_objChangesMonitorTracker.Values.FirstOrDefault(Function(x) x(MONITOR_FLAG_INDEX) = True)) Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
