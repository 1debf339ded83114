' Holds one reset byte that only ever travels to the controller. ReadData fetches nothing: it
' sizes the buffer, records the controller and logs timing. UpdateStruct takes the value from the
' grid, and CopyData puts it in the buffer for sending and then clears it.
Imports SolnoLio

Public Class AlarmReset
    Inherits cPlatinumProTable

    Private alarm_reset As Byte

    Public Property Reset() As Byte
        Get
            Return alarm_reset
        End Get
        Set(ByVal value As Byte)
            alarm_reset = value
        End Set
    End Property

    Public Sub New()
        m_intTableCommandID = 3
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Public Overrides Function ReadData(Primery As Byte, offset As UInt16) As Boolean
        Dim start As String = DateTime.Now.ToString("hh:mm:ss.fff")

        ' ReDim takes an upper bound, so the buffer has one more element than
        ' m_intTotalTableDataSize, and index 1 exists whenever that size is at least 1.
        ReDim conv_buf(m_intTotalTableDataSize)

        m_intControllerID = Primery

        Dim ends As String = DateTime.Now.ToString("hh:mm:ss.fff")
        DalnoMex.Utilities.WriteToPerformanceLog(Nothing, m_intTotalTableDataSize, Nothing, Nothing, start, ends, Nothing, m_intTableCommandID, 0)

        Return True
    End Function

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' The device-to-PC direction does nothing, so nothing is ever decoded into alarm_reset.
        If data_direction = DalnoMex.DataDirection.FromPCToDevice Then
            conv_buf(1) = alarm_reset
            ' Clearing after packing means the next send carries 0 unless a new value is set.
            alarm_reset = 0
        End If
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        Try


            dg_table.AddData("LangKey_AlarmReset", 0, 0)
            dg_table.AddData(alarm_reset, 0, 1)


        Catch ex As Exception

        End Try

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' A cell that does not convert to Byte throws, the exception is swallowed, and the
            ' previous value stays.
            alarm_reset = dg_table(0, 1)
        Catch ex As Exception

        End Try
    End Sub


End Class
