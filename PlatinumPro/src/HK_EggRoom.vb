' Holds and displays one set of egg room readings: a temperature, a humidity, and an on
' temperature, off temperature and status for each of five devices. Unlike tables that size
' themselves in InitializeTable, this one builds the struct and records its size in the
' constructor. CopyData moves the fields through conv_buf in a fixed order.
' ConvertDataFromStructureToDataTable lays them out in a 17-row grid and writes only column 1.
Imports DalnoMex

Public Class HK_EggRoom
    Inherits cPlatinumProTable

    Private m_structHK As HK_EggRoomStruct
    Private m_objDownGridProperties As GridProperties = Nothing

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 272
        m_objDtForDownGrid = New DataTable

        ' HK_EggRoomStruct passes this value straight to ReDim as the upper bound, so 4 yields
        ' five devices with indices 0 to 4, matching the five blocks in CopyData and in the
        ' display.
        m_structHK = New HK_EggRoomStruct(4) 'NUM_AVI_DEVICES - 1

        struct_size = Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        '    I NEED TO FILL THE STRUCT FROM THE CONV_BUF
        Dim i As Integer = 1

        ' All conversions share one position counter, i, which starts at 1. The room values come
        ' first, then each device's three fields in order, so this sequence has to match the
        ' layout of conv_buf.
        Utilities.ElementConverterA(conv_buf, m_structHK.Temperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.Humidity, data_direction, i)

        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(0).OnTemperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(0).OffTemperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(0).Status, data_direction, i)

        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(1).OnTemperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(1).OffTemperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(1).Status, data_direction, i)

        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(2).OnTemperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(2).OffTemperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(2).Status, data_direction, i)

        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(3).OnTemperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(3).OffTemperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(3).Status, data_direction, i)

        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(4).OnTemperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(4).OffTemperature, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structHK.EggRommDevices(4).Status, data_direction, i)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        ' 17 rows are 2 room rows plus 3 rows for each of the five devices.
        m_intTableTotalRows = 17
    End Sub


    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        With dg_table
            ' A raw temperature of 10000 is shown as "-9999". Any other value is divided by 100
            ' before TempToView, so 2375 becomes 23.75. IIf evaluates both arguments, so
            ' TempToView runs even when the "-9999" text is chosen.
            .Item(0, 1) = IIf(m_structHK.Temperature = (10000), "-9999", TempToView(m_structHK.Temperature / 100))
            ' Humidity is shown unscaled, with -1 replaced by "-9999".
            .Item(1, 1) = IIf(m_structHK.Humidity = (-1), "-9999", m_structHK.Humidity)
            ' Device k occupies rows 2+3k to 4+3k, holding its on temperature, off temperature and
            ' then status; for example, device 3 uses rows 11, 12 and 13. Device temperatures use
            ' 1000, not 10000, as the value shown as "-9999", and are scaled by 100 like the room
            ' temperature.
            .Item(2, 1) = IIf(m_structHK.EggRommDevices(0).OnTemperature = 1000, "-9999", TempToView(m_structHK.EggRommDevices(0).OnTemperature / 100))
            .Item(3, 1) = IIf(m_structHK.EggRommDevices(0).OffTemperature = 1000, "-9999", TempToView(m_structHK.EggRommDevices(0).OffTemperature / 100))
            ' Status goes through LANG_KEY_ON_OFF rather than being shown as a number.
            .Item(4, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.EggRommDevices(0).Status)

            .Item(5, 1) = IIf(m_structHK.EggRommDevices(1).OnTemperature = 1000, "-9999", TempToView(m_structHK.EggRommDevices(1).OnTemperature / 100))
            .Item(6, 1) = IIf(m_structHK.EggRommDevices(1).OffTemperature = 1000, "-9999", TempToView(m_structHK.EggRommDevices(1).OffTemperature / 100))
            .Item(7, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.EggRommDevices(1).Status)

            .Item(8, 1) = IIf(m_structHK.EggRommDevices(2).OnTemperature = 1000, "-9999", TempToView(m_structHK.EggRommDevices(2).OnTemperature / 100))
            .Item(9, 1) = IIf(m_structHK.EggRommDevices(2).OffTemperature = 1000, "-9999", TempToView(m_structHK.EggRommDevices(2).OffTemperature / 100))
            .Item(10, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.EggRommDevices(2).Status)

            .Item(11, 1) = IIf(m_structHK.EggRommDevices(3).OnTemperature = 1000, "-9999", TempToView(m_structHK.EggRommDevices(3).OnTemperature / 100))
            .Item(12, 1) = IIf(m_structHK.EggRommDevices(3).OffTemperature = 1000, "-9999", TempToView(m_structHK.EggRommDevices(3).OffTemperature / 100))
            .Item(13, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.EggRommDevices(3).Status)

            .Item(14, 1) = IIf(m_structHK.EggRommDevices(4).OnTemperature = 1000, "-9999", TempToView(m_structHK.EggRommDevices(4).OnTemperature / 100))
            .Item(15, 1) = IIf(m_structHK.EggRommDevices(4).OffTemperature = 1000, "-9999", TempToView(m_structHK.EggRommDevices(4).OffTemperature / 100))
            .Item(16, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.EggRommDevices(4).Status)


        End With
    End Sub

    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Private Structure HK_EggRoomStruct
        Public Temperature As Short
        Public Humidity As Short
        Public EggRommDevices() As EggRommDevice

        'Visual Basic
        Public Sub New(ByVal TotalDevices As Byte)
            ReDim EggRommDevices(TotalDevices)
        End Sub
    End Structure

    ''' <summary>
    ''' Each device has three Short fields, which CopyData converts in declaration order.
    ''' </summary>
    Private Structure EggRommDevice
        Public OnTemperature As Short
        Public OffTemperature As Short
        Public Status As Short
    End Structure

End Class
