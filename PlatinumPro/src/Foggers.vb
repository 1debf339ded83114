' Holds a fogger schedule of 20 rows (day, start and end time, temperature and humidity
' thresholds, on and off seconds) and copies it between the controller byte buffer conv_buf and an
' editable grid. CopyData walks conv_buf one record at a time in the direction given.
' ConvertDataFromStructureToDataTable fills grid rows 0 to 19 from elements 1 to 20, and
' UpdateStruct copies the grid back using the same offset. GetMinMaxValue supplies per-column
' editing limits in display units, and the constructor records the per-record length in
' m_intRecordSize.
Imports DalnoMex
Imports SolnoLio

Public Class Foggers
    Inherits cPlatinumProTable


#Region "Structures Area"
    ''' <summary>
    ''' One record per schedule row; the field order used in CopyData, not the grid column order,
    ''' defines the buffer layout.
    ''' </summary>
    Private Structure Foggers_Struct

        Dim Day As Int16

        Dim Start_Time As Int16

        Dim end_time As Int16

        Dim To_Hum As Int16

        Dim On_Sec As Int16

        Dim Off_Sec As Int16

        Dim From_Temp As Single

    End Structure

#End Region

#Region "Constants Area"

    ''' <summary>
    ''' Column indexes shared by the grid conversion methods and GetMinMaxValue.
    ''' </summary>
    Private IDX_DAY As Int16 = 0
    Private IDX_START_TIME As Int16 = 1
    Private IDX_END_TIME As Int16 = 2
    Private IDX_TEMP_ABOVE As Int16 = 3
    Private IDX_HUM_BELOW As Int16 = 4
    Private IDX_ON_SEC As Int16 = 5
    Private IDX_OFF_SEC As Int16 = 6


    ''' <summary>
    ''' Evaluates to 21, giving indices 0 to 20, of which the grid uses 1 to 20.
    ''' </summary>
    Private ARRAY_SIZE As Int16 = 21 - 1 + 1

#End Region

#Region "Array Definitions Area"
    Dim m_structFoggers(ARRAY_SIZE - 1) As Foggers_Struct


#End Region

#Region "Methods Area"

    Public Sub New()

        ' Command number stored for the base class, as 36 is for the cool pad table.
        m_intTableCommandID = 37


        _ShowColumnsHeader = True
        enable_send_to = True

        ' Same record length that CopyData uses as its loop step.
        m_intRecordSize = Len(m_structFoggers(0))

    End Sub


    ''' <summary>
    ''' Returns an empty string when any "Fogger" group device is connected over TCP/IP, otherwise
    ''' the message key PP_Message_Fogger.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String

        If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Fogger", TypeOfIO.TCP_IP)) Then
            Return String.Empty
        Else
            Return "PP_Message_Fogger"
        End If


    End Function


    Public Overrides Sub CopyData(data_direction As DataDirection)


        Dim looper As Integer

        Dim bufferpos As Integer = 0
        Dim data_idx As Integer = 1

        Dim total_size As Integer = Me.m_intTotalTableDataSize
        ' All elements share one size, so element 1 just provides the record length.
        Dim element_size As Integer = Len(m_structFoggers(1))


        ' With a record length of 16 and a total of 336, looper runs 1, 17, ..., 321: 21 passes,
        ' each filling the next element starting from 0.
        For looper = 1 To total_size Step element_size
            ' data_idx stays unchanged here, so stepping through conv_buf field by field is left
            ' to ElementConverterA; these calls fix the field order in the buffer.
            Utilities.ElementConverterA(conv_buf, m_structFoggers(bufferpos).Day, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, m_structFoggers(bufferpos).Start_Time, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, m_structFoggers(bufferpos).end_time, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, m_structFoggers(bufferpos).To_Hum, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, m_structFoggers(bufferpos).On_Sec, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, m_structFoggers(bufferpos).Off_Sec, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, m_structFoggers(bufferpos).From_Temp, data_direction, data_idx)
            bufferpos += 1
        Next


    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalRows = 20
        Me.m_intTableTotalColumns = 7
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As DalnoMex.Lang)

        Dim i As Integer

        ' Element i + 1 feeds grid row i, so element 0 never appears in the grid.
        For i = 0 To (Me.m_intTableTotalRows - 1)

            dg_table.AddData(m_structFoggers(i + 1).Day, i, IDX_DAY)


            dg_table.AddData(Utilities.FromNumToTime(m_structFoggers(i + 1).Start_Time), i, IDX_START_TIME)
            dg_table.AddData(Utilities.FromNumToTime(m_structFoggers(i + 1).end_time), i, IDX_END_TIME)

            ' Stored temperature difference is converted to display units before being shown.
            dg_table.AddData(Me.DiffToView(m_structFoggers(i + 1).From_Temp), i, IDX_TEMP_ABOVE)

            dg_table.AddData(m_structFoggers(i + 1).To_Hum, i, IDX_HUM_BELOW)
            dg_table.AddData(m_structFoggers(i + 1).On_Sec, i, IDX_ON_SEC)
            dg_table.AddData(m_structFoggers(i + 1).Off_Sec, i, IDX_OFF_SEC)

        Next

        ' Runs once all 20 rows are in the grid.
        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Loop counts elements 1 to 20 and reads grid row - 1, the same offset used when the grid
        ' was filled.
        For row = 1 To (Me.m_intTableTotalRows)
            m_structFoggers(row).Day = dg_table(row - 1, IDX_DAY)
            ' DiffToTransmit undoes the DiffToView applied when the value was shown.
            m_structFoggers(row).From_Temp = DiffToTransmit(dg_table(row - 1, IDX_TEMP_ABOVE))
            m_structFoggers(row).To_Hum = dg_table(row - 1, IDX_HUM_BELOW)
            ' Time text from the grid is turned back into the stored number form with
            ' FromTimeToNum.
            m_structFoggers(row).Start_Time = Utilities.FromTimeToNum(dg_table(row - 1, IDX_START_TIME))
            m_structFoggers(row).end_time = Utilities.FromTimeToNum(dg_table(row - 1, IDX_END_TIME))
            m_structFoggers(row).On_Sec = dg_table(row - 1, IDX_ON_SEC)
            m_structFoggers(row).Off_Sec = dg_table(row - 1, IDX_OFF_SEC)

        Next
    End Sub


    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject


        ' Reset on every call, so start and end time columns, which have no Case, get 0 to 0 with
        ' an empty message.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case IDX_DAY
                ' Day may go down to -7 on memory version CO2511 and later, otherwise it starts at
                ' 0.
                If (Me.MemoryVersion >= ControllerVersion.CO2511) Then
                    m_objNumricMinMaxValue.MinValue = -7
                Else
                    m_objNumricMinMaxValue.MinValue = 0
                End If

            Case IDX_TEMP_ABOVE
                ' Temperature limits of -10 to 40 in stored units, converted with DiffToView so
                ' they match the shown value.
                m_objNumricMinMaxValue.MinValue = Me.DiffToView(-10)
                m_objNumricMinMaxValue.MaxValue = Me.DiffToView(40)
            Case IDX_HUM_BELOW
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 100

            Case IDX_ON_SEC, IDX_OFF_SEC

                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 9999

        End Select

        Return m_objNumricMinMaxValue

    End Function


#End Region

End Class
