Imports DalnoMex

''' <summary>
''' Snapshots grid rows into a tracker and reports whether any tracked row is flagged.
''' </summary>
Public Class cIrrigationIOBaseTable
    Inherits cIrriProTable

    Protected m_boolDataHasChange As Boolean
    '''dictionary that is used to keep track of changes in relevant data
    '''    that is displayed in dgv
    ''' key is the row# in the dgv
    ''' value is a list of objects containing the following
    '''     channel
    '''     func_name
    '''     device_number
    '''     device_last_update_date
    '''     monitor_flag
    Protected m_objChangesMonitorTracker As New Dictionary(Of Short, List(Of Object))
    Protected Const CHANNEL_COLUMN As Byte = 0
    Protected Const FUNC_NAME_COLUMN As Byte = 1
    Protected Const DEVICE_NUMBER_COLUMN As Byte = 2
    Protected Const NC_COLUMN As Byte = 3
    Protected Const NC_CARD_TYPE As Byte = 3
    Protected MONITOR_FLAG_INDEX As Byte = 2
    Protected m_intFirstDataColumnToMonitor As Byte = 1
    Protected m_intMonitorTrackerDataColumnCounter As Byte
    Public Overrides Function ReadData(ByRef buffer() As Byte, _
                                       ByVal Primary As Byte, _
                                       ByVal TableCommand As Short, _
                                       ByVal TableSize As UShort, _
                                       ByVal Offset As UShort, _
                                       ByVal TableVersion As DalnoMex.TableVersion) As Boolean
        ' ReDim takes an upper bound, so this yields TableSize + 1 zeroed bytes.
        ReDim buffer(TableSize)
        Return True
    End Function
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        ReDim conv_buf(m_intTotalTableDataSize)
        Return True
    End Function
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal bytes_to_read As UShort, ByVal offset As UShort) As Boolean

        ReDim conv_buf(bytes_to_read)
        Return True
    End Function
    ''' <summary>
    ''' Shadows hides the base member, so calls made through a base-class reference still run
    ''' the base version.
    ''' </summary>
    Protected Shadows Sub CopyDataForReceive()
    End Sub
    Protected Shadows Sub CopyDataForTransmit()
        ReDim conv_buf(m_intTotalTableDataSize)
    End Sub
    '''<summary>
    '''copy data from dgv to channels_monitor_tracker
    ''' each time we receive response from server we'll store the currently
    ''' received data to compare what has changed
    '''</summary>
    Protected Sub UpdateChangesMonitorTracker(ByVal dg_table As datagridTable)

        For intRow As Integer = 0 To m_intTableTotalRows - 1
            Dim objListToCopyDataTo As New List(Of Object)
            m_intMonitorTrackerDataColumnCounter = 0
            For intDataCol As Byte = m_intFirstDataColumnToMonitor To m_intTableTotalColumns - 1
                objListToCopyDataTo.Add(dg_table.item(intRow, intDataCol))
                m_intMonitorTrackerDataColumnCounter += 1
            Next
            ' The flag is stored right after the copied data columns, so its index equals
            ' their count. With a first monitored column of 1 and 4 table columns, columns 1
            ' to 3 are copied and the flag lands at index 3.
            MONITOR_FLAG_INDEX = m_intMonitorTrackerDataColumnCounter
            'this object will be used to determine if a specific row is 
            'under test or not
            objListToCopyDataTo.Add(False)
            ' A row already in the tracker keeps its first snapshot and the new list is
            ' dropped, so repeated calls never refresh existing rows.
            If Not m_objChangesMonitorTracker.ContainsKey(intRow) Then m_objChangesMonitorTracker.Add(intRow, objListToCopyDataTo)
        Next
    End Sub
    '''<summary>
    '''compare each row when response from slave received or data changed by user
    '''</summary>
    Protected Function DataHasChange() As Boolean
        ' True when any tracked row has its flag set; an empty tracker gives False. Every list
        ' must be longer than MONITOR_FLAG_INDEX.
        If IsNothing(m_objChangesMonitorTracker.Values.FirstOrDefault(Function(x) x(MONITOR_FLAG_INDEX) = True)) Then
            Return False
        Else
            Return True
        End If
    End Function
End Class
