' Decodes a weather station reply into one fixed record and presents its fields as display
' strings. InitializeTable sizes the table to exactly one structure. CopyData moves the fields
' through conv_buf in declaration order, so that order must match the controller's record layout.
' Each read-only property turns a raw field into text and maps sentinel values such as -1, -10,
' 255 or 100.0 to placeholders. ConvertDataFromStructureToDataTable adds the chosen properties as
' grid rows, and the master flag decides what TableMenuCanBeDisplay returns.
Imports SolnoLio
Imports DalnoMex

Public Class HK_WeatherStation
    Inherits cIrrigationTable

    ''' <summary>
    ''' The field order and types define the record layout. sizeof of this structure gives the table
    ''' size, and CopyData reads the fields in this same order.
    ''' </summary>
    Private Structure structWeatherStation
        Dim master As Byte
        Dim house_no As Byte
        Dim rain As Byte
        Dim rain_flow As Short
        Dim rain_quantity As Short
        Dim pressure As Short
        Dim radiation As UInt32
        Dim radiation_sum As UInt32
        Dim wind_dir As Short
        Dim wind_speed As Short
        Dim humidity As Short
        Dim temperature As Short
        Dim vpd As Single
        Dim vpd_sum As Single
    End Structure

    Private m_structWeatherStation As structWeatherStation

    ' Standart Size
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base initialization runs first. Then the struct size, record size and total data
        ' size are all set to one structure, so the table holds a single record.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        struct_size = sizeof(m_structWeatherStation)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The counter starts at 1 and is shared by all fourteen conversions. Reordering these
        ' lines changes which buffer bytes land in which field.
        Dim i As Integer = 1

        ElementConverterA(conv_buf, m_structWeatherStation.master, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.house_no, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.rain, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.rain_flow, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.rain_quantity, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.pressure, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.radiation, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.radiation_sum, data_direction, i)

        ElementConverterA(conv_buf, m_structWeatherStation.wind_dir, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.wind_speed, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.humidity, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.temperature, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.vpd, data_direction, i)
        ElementConverterA(conv_buf, m_structWeatherStation.vpd_sum, data_direction, i)

    End Sub

    ' Set the number of Columns and Rows + ColumCaption
    Public Overrides Sub SetRowsAndColsNum()
        ' The grid shape is fixed at two columns and twelve rows, whatever the record contents.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 12

    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' No preparation is done here, and the function returns True.
            Return True
        Catch ex As Exception
            WriteErrorToFile("HK_FilterFlushingStatus", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim i As Integer = 1

        ' The order of the AddData calls sets the row order. Pressure, House_No and IsMaster are
        ' not added to the grid.
        With dg_table
            .AddData(Outside_Temperature, GetIncrementValue(i))
            .AddData(Outside_Humidity, GetIncrementValue(i))
            .AddData(Wind_Direction, GetIncrementValue(i))
            .AddData(Wind_Speed, GetIncrementValue(i))
            .AddData(Radiation, GetIncrementValue(i))
            .AddData(Radiation_Sum, GetIncrementValue(i))
            .AddData(Rain_Status, GetIncrementValue(i))
            .AddData(Rain_Flow, GetIncrementValue(i))
            .AddData(Daily_Rain, GetIncrementValue(i))
            .AddData(Vpd, GetIncrementValue(i))
            .AddData(Vpd_Sum, GetIncrementValue(i))
        End With
    End Sub


    Public ReadOnly Property Vpd() As String
        Get
            ' A vpd of exactly 100.0 is treated as no reading and shown as "N/A". Vpd_Sum has no
            ' such check.
            If m_structWeatherStation.vpd = 100.0 Then
                Vpd = "N/A"
            Else
                Vpd = VpdToView_Int(m_structWeatherStation.vpd)
            End If
        End Get
    End Property

    Public ReadOnly Property Vpd_Sum() As String
        Get
            Vpd_Sum = VpdToView_Int(m_structWeatherStation.vpd_sum)
        End Get
    End Property

    Public ReadOnly Property Outside_Temperature() As String
        Get
            Dim tempTemp As Int16
            Dim tempTemp_str As String

            tempTemp = m_structWeatherStation.temperature
            ' The raw value is first converted to text by TempToView_Int and then reformatted to
            ' one decimal, for example "23.46" becomes "23.5". If that text is not numeric, CDbl
            ' throws and the converted text is returned unchanged.
            tempTemp_str = TempToView_Int(tempTemp, False)
            Try
                Outside_Temperature = FormatNumber(CDbl(tempTemp_str), 1)
            Catch ex As Exception
                Outside_Temperature = tempTemp_str
            End Try
        End Get
    End Property

    Public ReadOnly Property Outside_Humidity() As String
        Get
            Dim tempHum As Int16
            Dim tempHum_str As String

            tempHum = m_structWeatherStation.humidity
            ' This follows the same two-step pattern as the temperature: the text from
            ' HumToView_Int is shown with one decimal when numeric, otherwise as returned.
            tempHum_str = HumToView_Int(tempHum, False)
            Try
                Outside_Humidity = FormatNumber(CDbl(tempHum_str), 1)
            Catch ex As Exception
                Outside_Humidity = tempHum_str
            End Try
        End Get
    End Property

    Public ReadOnly Property Wind_Speed() As String
        Get
            ' A speed of -1 means no value and shows the placeholder. Any other value goes through
            ' WindSpeedView.
            If m_structWeatherStation.wind_speed = -1 Then
                Wind_Speed = "- - -"
            Else
                Wind_Speed = WindSpeedView(m_structWeatherStation.wind_speed)
            End If
        End Get
    End Property

    Public ReadOnly Property Wind_Direction() As String
        Get
            ' A direction of -1 shows the placeholder. Any other value is converted by
            ' WindDirToView.
            If m_structWeatherStation.wind_dir = -1 Then
                Wind_Direction = "- - -"
            Else
                Wind_Direction = WindDirToView(m_structWeatherStation.wind_dir)
            End If
        End Get
    End Property

    Public ReadOnly Property Radiation() As String
        Get
            Radiation = RadiationToView(m_structWeatherStation.radiation)
        End Get
    End Property

    Public ReadOnly Property Radiation_Sum() As String
        Get
            Radiation_Sum = RadiationToView(m_structWeatherStation.radiation_sum)
        End Get
    End Property


    Public ReadOnly Property Pressure() As String
        Get
            ' A pressure of -1 shows the placeholder, and other values go through PressureToView.
            If m_structWeatherStation.pressure = -1 Then
                Pressure = "- - -"
            Else
                Pressure = PressureToView(m_structWeatherStation.pressure)
            End If
        End Get
    End Property

    Public ReadOnly Property IsMaster() As Boolean
        Get
            ' Only a master byte of 2 counts as master. Every other value, including 0 and 1,
            ' gives False.
            IsMaster = m_structWeatherStation.master = 2
        End Get
    End Property

    Public ReadOnly Property Rain_Status() As String
        Get
            ' Values 0 and 1 map to the language keys for No and Yes, and 255 maps to the
            ' placeholder. Any other byte is returned as its number, for example 3 gives "3".
            If m_structWeatherStation.rain = 0 Then
                Rain_Status = "LangKey_No"
            ElseIf m_structWeatherStation.rain = 1 Then
                Rain_Status = "LangKey_Yes"
            ElseIf m_structWeatherStation.rain = 255 Then
                Rain_Status = "- - -"
            Else : Rain_Status = m_structWeatherStation.rain
            End If
        End Get
    End Property

    Public ReadOnly Property Rain_Flow() As String
        Get
            ' Two sentinels are used: -10 shows "- - -" and -1 shows "N/A". Other values are
            ' returned as the raw number with no scaling, for example 25 gives "25".
            If m_structWeatherStation.rain_flow = -10 Then
                Rain_Flow = "- - -"
            ElseIf m_structWeatherStation.rain_flow = -1 Then
                Rain_Flow = "N/A"
            Else
                Rain_Flow = m_structWeatherStation.rain_flow
            End If

        End Get
    End Property

    Public ReadOnly Property Daily_Rain() As String
        Get
            ' The sentinels for the daily rain quantity are the same as for rain flow: -10 shows
            ' the dashes, -1 shows "N/A", and otherwise the raw number is returned.
            If m_structWeatherStation.rain_quantity = -10 Then
                Daily_Rain = "- - -"
            ElseIf m_structWeatherStation.rain_quantity = -1 Then
                Daily_Rain = "N/A"
            Else
                Daily_Rain = m_structWeatherStation.rain_quantity
            End If
        End Get
    End Property

    Public ReadOnly Property House_No() As String
        Get
            ' A house number of 255 shows the placeholder. Any other byte is returned as its
            ' number.
            If m_structWeatherStation.house_no = 255 Then
                House_No = "- - -"
            Else : House_No = m_structWeatherStation.house_no
            End If
        End Get
    End Property

    Public Sub New()
        ' The command ID selects the weather station reply table, and the record starts
        ' zero-filled until CopyData runs.
        m_intTableCommandID = E_TABLE_TYPE.WS_reply
        m_structWeatherStation = New structWeatherStation
        m_enumTableVersion = TableVersion.Ver_1
    End Sub

    Public Overrides Function TableMenuCanBeDisplay() As String
        ' When the station is not master, a message key is returned. Otherwise an empty string is
        ' returned.
        If Not IsMaster Then
            Return "Humidity_Treatment_Define_Msg"
        End If
        Return String.Empty
    End Function

End Class
