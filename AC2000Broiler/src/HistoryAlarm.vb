' Decodes blocks of alarm history records from a controller buffer and turns them into rows of an
' Alarms data table. CopyData unpacks each record in the current block into a structure, numbers
' it from a running counter and queues it. AddReceivedRecordToDB then dequeues one record at a
' time and formats its time. It adds the row only when AlarmExist finds no row with the same day,
' time and alarm code. For display, a copy of the table gets its Message text looked up from the
' alarm code. The derived class reads a layout with a two-byte Code and a different field order.
Imports DalnoMex

Public Class NewHistoryAlarm
    Inherits HistoryBaseClass


    Public Sub New()
        MyBase.New()
        _ShowColumnsHeader = True
        m_objHistoryRecord = New AlarmsHistoryData
        'commandid=62
        struct_size = Utilities.sizeof(m_objHistoryRecord) + 1 - 4

        Utilities.DisposeObject(m_objHistoryRecord)

        m_strTableName = "Alarms"

        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.AddRange(New String() {"RecordIndex", "Num", "GrowthDay", "Time", "Message", "MessageSource", "Code"})
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        ' The controller buffer holds 99 records of the computed size.
        m_intControllersHistoryBufferSizeInBytes = 99 * m_intRecordSize
        m_intTableCommandID = 62
    End Sub

    ''' <summary>
    ''' In-memory form of one alarm record: RecordIndex is set locally, and the other fields come
    ''' from the buffer.
    ''' </summary>
    Private Structure AlarmsHistoryData
        Public RecordIndex As Int32
        Public Code As Byte '1 byte for alignment
        Public AlarmCode As UInt16
        Public Day As UInt16
        Public Time As Int16
    End Structure

    ''' <summary>
    ''' Running record number that is never reset in this class, so numbers keep rising across
    ''' blocks.
    ''' </summary>
    Private m_intRecordsCounter As Integer = 0

    Protected Overrides Sub AddReceivedRecordToDB()
        m_objQueueRecord = m_objRecordsQueue.Dequeue
        m_objTableRecordToAdd = m_dtObjTableDB.NewRow
        m_objTableRecordToAdd("GrowthDay") = m_objQueueRecord.Day
        m_objTableRecordToAdd("RecordIndex") = m_objQueueRecord.RecordIndex
        ' Num and RecordIndex get the same value, as do MessageSource and Code below.
        ' ConvertDataFromStructureToDataTable later drops RecordIndex and MessageSource and keeps
        ' Num and Code.
        m_objTableRecordToAdd("Num") = m_objQueueRecord.RecordIndex
        m_objTableRecordToAdd("MessageSource") = m_objQueueRecord.AlarmCode
        m_objTableRecordToAdd("Code") = m_objQueueRecord.AlarmCode
        m_objTableRecordToAdd("Time") = Utilities.FromNumToTime(m_objQueueRecord.Time)
        ' The duplicate check passes the formatted time and the alarm code as text, the same form
        ' those columns hold in the table.
        Dim res As Boolean = AlarmExist(CInt(m_objQueueRecord.Day), CStr(m_objTableRecordToAdd("Time")), CStr(m_objTableRecordToAdd("MessageSource")))

        If Not res Then
            ' Only rows that are actually added are recorded here, so skipped duplicates leave no
            ' index.
            m_intListAddedIndexes.Add(Val(m_objTableRecordToAdd("RecordIndex")))
            m_dtObjTableDB.Rows.Add(m_objTableRecordToAdd)
        End If

        Utilities.DisposeObject(m_objQueueRecord)
        Utilities.DisposeObject(m_objTableRecordToAdd)

    End Sub
    ''' <summary>
    ''' Returns True when a record should be skipped: either its growth day is 0, or a row with the
    ''' same day, time and message source already exists.
    ''' </summary>
    Protected Function AlarmExist(ByVal AlarmDay As Integer, ByVal AlarmTime As String, ByVal Message As String) As Boolean

        If AlarmDay = 0 Then
            Return True
        End If
        Dim drFilter() As DataRow

        ' Single quotes are doubled so that values containing quotes stay valid literals inside
        ' the filter expression.
        drFilter = m_dtObjTableDB.Select("GrowthDay=" & AlarmDay & "and Time='" & Replace(AlarmTime, "'", "''") & "'and MessageSource='" & Replace(Message, "'", "''") & "'")
        If (drFilter.Length > 0) Then
            Return True
        End If
        Return False
    End Function

    Public Overrides Property CurrentControllerTableIndex As Long
        Get
            Return MyBase.CurrentControllerTableIndex
        End Get
        Set(value As Long)
            ' Any assigned value is ignored, and the index is always set to 99, matching the
            ' 99-record buffer.
            MyBase.CurrentControllerTableIndex = 99
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim buf_index As Integer = 1
        Try
            ' Each pass handles one record of the block. buf_index starts at 1 and is shared by
            ' every conversion, so fields are taken in the listed order.
            For j As Integer = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New AlarmsHistoryData
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Code, data_direction, buf_index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.AlarmCode, data_direction, buf_index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Day, data_direction, buf_index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Time, data_direction, buf_index, IsBigEndian)
                Dim align_byte As Byte
                Utilities.ElementConverter(conv_buf, align_byte, data_direction, buf_index, IsBigEndian)
                m_intRecordsCounter += 1

                ' Each record advances the PC-side position by one record size and lowers the
                ' count of records still to receive.
                m_intCurrentPCIndex += m_intRecordSize
                m_intTotalNofRecordsToComplete -= 1
                m_objHistoryRecord.RecordIndex = m_intRecordsCounter
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                Utilities.DisposeObject(m_objHistoryRecord)

            Next
        Catch ex As Exception
            ' The partly filled record is released before the exception is passed on unchanged.
            Utilities.DisposeObject(m_objHistoryRecord)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Works on a copy, so the stored table keeps RecordIndex and MessageSource for later duplicate
    ''' checks.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        Dim X As DataTable = m_dtObjTableDB.Copy
        X.Columns.Remove("RecordIndex")

        For Each dr As DataRow In X.Rows
            ' Message is filled from the alarm code before MessageSource is removed, because it
            ' depends on that column.
            dr("Message") = Utilities.GetAlarmMessage(CInt(dr("MessageSource")))
        Next
        X.Columns.Remove("MessageSource")

        dg_table.CopyOverRows(X)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_dtObjTableDB.Rows.Count
        ' Two of the seven columns, RecordIndex and MessageSource, are dropped from the displayed
        ' copy, so 7 - 2 = 5 columns are counted.
        m_intTableTotalColumns = m_dtObjTableDB.Columns.Count - 2
    End Sub

End Class
''' <summary>
''' Variant for a record layout with a two-byte Code field and its own record counter. Only
''' construction and CopyData differ from the base.
''' </summary>
Public Class NewHistoryAlarmVer813
    Inherits NewHistoryAlarm


    Public Sub New()
        MyBase.New()
        m_objHistoryRecord = New AlarmsHistoryData

        ' No extra byte is added here, unlike the base layout; only the 4 bytes of RecordIndex are
        ' removed.
        struct_size = Utilities.sizeof(m_objHistoryRecord) - 4

        Utilities.DisposeObject(m_objHistoryRecord)

        m_strTableName = "Alarms"

        m_strListDBTableColumnsNames.Clear()
        m_strListDBTableColumnsNames.AddRange(New String() {"RecordIndex", "Num", "GrowthDay", "Time", "Message", "MessageSource", "Code"})
        CreateHistoryDBTable()
        select_last_row = True
        m_intRecordSize = struct_size
        m_intControllersHistoryBufferSizeInBytes = 99 * m_intRecordSize
        m_intTableCommandID = 62
    End Sub

    Private Structure AlarmsHistoryData
        Public RecordIndex As Int32
        Public Code As UInt16
        Public AlarmCode As UInt16
        Public Day As UInt16
        Public Time As Int16
    End Structure

    ''' <summary>
    ''' Separate from the base counter; CopyData in this class uses this one, which starts again at
    ''' 1.
    ''' </summary>
    Private m_intRecordsCounter As Integer = 0

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim buf_index As Integer = 1
        Try
            For j As Integer = 0 To m_intNofRecordsInBlock - 1
                m_objHistoryRecord = New AlarmsHistoryData
                ' Fields are read in the order Code, Day, Time, then AlarmCode, with no trailing
                ' alignment byte.
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Code, data_direction, buf_index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Day, data_direction, buf_index, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.Time, data_direction, buf_index, IsBigEndian)

                Utilities.ElementConverter(conv_buf, m_objHistoryRecord.AlarmCode, data_direction, buf_index, IsBigEndian)

                m_intRecordsCounter += 1
                m_intCurrentPCIndex += m_intRecordSize
                m_intTotalNofRecordsToComplete -= 1

                m_objHistoryRecord.RecordIndex = m_intRecordsCounter
                m_objRecordsQueue.Enqueue(m_objHistoryRecord)
                Utilities.DisposeObject(m_objHistoryRecord)

            Next
        Catch ex As Exception
            Utilities.DisposeObject(m_objHistoryRecord)
            Throw
        End Try
    End Sub

End Class
