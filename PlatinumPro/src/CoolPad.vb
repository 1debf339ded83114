' Holds a cool pad schedule of 20 rows (day, start and end time, temperature and humidity
' thresholds, on and off seconds) and moves it between the controller byte buffer conv_buf and an
' editable grid. CopyData fills or drains the record array in the given direction.
' ConvertDataFromStructureToDataTable shows records 1 to 20 in grid rows 0 to 19, and UpdateStruct
' writes edited rows back the same way. GetMinMaxValue gives per-column limits in display units,
' while DiffToView and DiffToTransmit keep the temperature column consistent in both directions.
Imports DalnoMex
Imports SolnoLio

Public Class CoolPad
    Inherits cPlatinumProTable

#Region "Structures Area"
    ''' <summary>
    ''' One record per schedule row; CopyData moves its fields in a fixed call order that must match
    ''' the buffer layout.
    ''' </summary>
    Private Structure CoolPad_Struct

        Dim Day As Int16

        Dim start As Int16

        Dim P_End As Int16

        Dim To_Hum As Int16

        Dim P_On As Int16

        Dim Off As Int16

        Dim From_Temp As Single

    End Structure

#End Region

#Region "Constants Area"
    ''' <summary>
    ''' Grid column positions shared by the conversion methods and GetMinMaxValue, so changing one
    ''' moves that field's column everywhere.
    ''' </summary>
    Private IDX_DAY As Int16 = 0
    Private IDX_START_TIME As Int16 = 1
    Private IDX_END_TIME As Int16 = 2
    Private IDX_TEMP_ABOVE As Int16 = 3
    Private IDX_HUM_BELOW As Int16 = 4
    Private IDX_ON_SEC As Int16 = 5
    Private IDX_OFF_SEC As Int16 = 6


    ''' <summary>
    ''' Declared before Cool_Pad so its initializer has already run when the array is sized: 21
    ''' elements, indices 0 to 20.
    ''' </summary>
    Private ARRAY_SIZE As Int16 = 20 + 1

#End Region

#Region "Array Definitions Area"
    Dim Cool_Pad(ARRAY_SIZE - 1) As CoolPad_Struct


#End Region

#Region "Methods Area"
    Public Sub New()

        m_intTableCommandID = 36 ' Read data command const for underlay class
        _ShowColumnsHeader = True
        enable_send_to = True

    End Sub

    ''' <summary>
    ''' Returns an empty string when any device of the "CoolPad" group is connected over TCP/IP,
    ''' otherwise the message key PP_Message_CoolPad.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String

        If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("CoolPad", TypeOfIO.TCP_IP)) Then
            Return String.Empty
        Else
            Return "PP_Message_CoolPad"
        End If

    End Function


    Public Overrides Sub CopyData(data_direction As DataDirection)


        Dim looper As Integer

        Dim bufpos As Integer = 0
        Dim data_idx As Integer = 1

        Dim total_size As Integer = Me.m_intTotalTableDataSize
        ' Element 1 only supplies the record length, which is the same for every element.
        Dim element_size As Integer = Len(Cool_Pad(1))

        ' One pass per record: with a record length of 16 and a total of 336, looper takes 1, 17,
        ' ..., 321, so 21 passes fill elements 0 to 20.
        For looper = 1 To total_size Step element_size


            ' data_idx is never changed in this method, so any advance through conv_buf between
            ' fields happens inside ElementConverterA; the order of these seven calls is the
            ' record layout.
            Utilities.ElementConverterA(conv_buf, Cool_Pad(bufpos).Day, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, Cool_Pad(bufpos).start, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, Cool_Pad(bufpos).P_End, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, Cool_Pad(bufpos).To_Hum, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, Cool_Pad(bufpos).P_On, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, Cool_Pad(bufpos).Off, data_direction, data_idx)
            Utilities.ElementConverterA(conv_buf, Cool_Pad(bufpos).From_Temp, data_direction, data_idx)


            bufpos += 1


        Next


    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalRows = 20
        Me.m_intTableTotalColumns = 7
    End Sub
    ''' <summary>
    ''' Grid row i shows element i + 1, so element 0 is not displayed; times become text via
    ''' FromNumToTime and the temperature difference goes through DiffToView.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        For i As Integer = 0 To (Me.m_intTableTotalRows - 1)


            dg_table.AddData(Cool_Pad(i + 1).Day, i, IDX_DAY)

            dg_table.AddData(Me.DiffToView(Cool_Pad(i + 1).From_Temp), i, IDX_TEMP_ABOVE)

            dg_table.AddData(Cool_Pad(i + 1).To_Hum, i, IDX_HUM_BELOW)

            dg_table.AddData(Utilities.FromNumToTime(Cool_Pad(i + 1).start), i, IDX_START_TIME)
            dg_table.AddData(Utilities.FromNumToTime(Cool_Pad(i + 1).P_End), i, IDX_END_TIME)

            dg_table.AddData(Cool_Pad(i + 1).P_On, i, IDX_ON_SEC)
            dg_table.AddData(Cool_Pad(i + 1).Off, i, IDX_OFF_SEC)


        Next
        ' Called after every cell is filled, so it sees the complete table.
        UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Reverse of ConvertDataFromStructureToDataTable: grid row r goes back into element r + 1,
    ''' with FromTimeToNum for times and DiffToTransmit for temperature.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        For row = 0 To (Me.m_intTableTotalRows - 1)

            Cool_Pad(row + 1).Day = dg_table(row, IDX_DAY)
            Cool_Pad(row + 1).From_Temp = DiffToTransmit(dg_table(row, IDX_TEMP_ABOVE))

            Cool_Pad(row + 1).To_Hum = dg_table(row, IDX_HUM_BELOW)


            Cool_Pad(row + 1).start = Utilities.FromTimeToNum(dg_table(row, IDX_START_TIME))
            Cool_Pad(row + 1).P_End = Utilities.FromTimeToNum(dg_table(row, IDX_END_TIME))
            Cool_Pad(row + 1).P_On = dg_table(row, IDX_ON_SEC)
            Cool_Pad(row + 1).Off = dg_table(row, IDX_OFF_SEC)


        Next
    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject

        ' The shared result object is reset on each call, so columns with no Case, such as start
        ' and end time, return 0 to 0 with an empty message.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num

            Case IDX_DAY
                ' Memory versions from CO2511 up allow day values down to -7; older ones start at
                ' 0.
                If (Me.MemoryVersion >= ControllerVersion.CO2511) Then
                    m_objNumricMinMaxValue.MinValue = -7
                Else
                    m_objNumricMinMaxValue.MinValue = 0
                End If
                m_objNumricMinMaxValue.MaxValue = 999

            Case IDX_TEMP_ABOVE

                ' Limits pass through DiffToView so they compare against the displayed value, not
                ' the stored one.
                m_objNumricMinMaxValue.MinValue = Me.DiffToView(-10)
                m_objNumricMinMaxValue.MaxValue = Me.DiffToView(20)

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
