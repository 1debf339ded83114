' Holds one fixed-layout air status record for table command &H139 and shows it as a two-column,
' 23-row grid. CopyData moves the record's fields between conv_buf and m_structHK in either
' direction. ConvertDataFromStructureToDataTable then reads whatever CopyData last stored. That
' display step scales the temperatures, humidity, weight and offset, blanks sentinel values, and
' lays out the current, minimum and maximum air settings in three blocks of six rows.
Imports DalnoMex


Public Class HK_AirStatusVer27 : Inherits cPlatinumProTable

    ''' <summary>
    ''' One air setting. The same five fields are converted in the same order for the minimum,
    ''' maximum and current blocks, and a cycle time of -1 is displayed as "- - -".
    ''' </summary>
    Private Structure AirProperty
        Public Level As UShort
        Public CycleOnTime As Integer
        Public CycleOffTime As Integer
        Public TotalAir As Integer
        Public AirPerKg As Single
    End Structure

    ''' <summary>
    ''' Field order here matches the order CopyData converts them in: sensors and weight, then the
    ''' minimum, maximum and current blocks, then the fan flag.
    ''' </summary>
    Private Structure HK_AirStatusStruct
        Public AverageTemperature As Short
        Public OutsideTemperature As Short
        Public InsideHumidiy As Short
        Public Offset As Short
        Public Weight As Integer

        Public MinimumAir As AirProperty
        Public MaxsimumAir As AirProperty
        Public CurrentAir As AirProperty
        Public FanDefineInCurrentLevel As Byte
    End Structure

    Private m_structHK As HK_AirStatusStruct

    ''' <summary>
    ''' The record size is taken from Utilities.SizeOf on a freshly built structure, so adding or
    ''' removing a field changes m_intRecordSize as well as the CopyData sequence.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = &H139
        m_structHK = New HK_AirStatusStruct
        struct_size = Utilities.SizeOf(m_structHK)
        m_intRecordSize = struct_size
    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As Global.System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub


    ''' <summary>
    ''' One call sequence serves both directions chosen by data_direction. dat_size is handed to
    ''' every converter call in turn, so the order of the calls alone fixes which part of conv_buf
    ''' each field maps to, and moving one line shifts every field after it.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim dat_size As Integer = 1


        Utilities.ElementConverterA(conv_buf, m_structHK.AverageTemperature, data_direction, dat_size)
        Utilities.ElementConverterA(conv_buf, m_structHK.OutsideTemperature, data_direction, dat_size)

        Utilities.ElementConverterA(conv_buf, m_structHK.InsideHumidiy, data_direction, dat_size)
        Utilities.ElementConverterA(conv_buf, m_structHK.Offset, data_direction, dat_size)
        Utilities.ElementConverterA(conv_buf, m_structHK.Weight, data_direction, dat_size)


        '03 Minimum
        With m_structHK.MinimumAir
            Utilities.ElementConverterA(conv_buf, .Level, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .CycleOnTime, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .CycleOffTime, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .TotalAir, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .AirPerKg, data_direction, dat_size)
        End With

        '02 Max
        With m_structHK.MaxsimumAir
            Utilities.ElementConverterA(conv_buf, .Level, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .CycleOnTime, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .CycleOffTime, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .TotalAir, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .AirPerKg, data_direction, dat_size)
        End With

        'Current Values
        With m_structHK.CurrentAir
            Utilities.ElementConverterA(conv_buf, .Level, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .CycleOnTime, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .CycleOffTime, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .TotalAir, data_direction, dat_size)
            Utilities.ElementConverterA(conv_buf, .AirPerKg, data_direction, dat_size)
        End With

        ' The fan flag is converted last and decides whether the current on and off cycle times
        ' are displayed.
        Utilities.ElementConverterA(conv_buf, m_structHK.FanDefineInCurrentLevel, data_direction, dat_size)

    End Sub

    ''' <summary>
    ''' The row count matches rows 0 through 22 written by ConvertDataFromStructureToDataTable, and
    ''' every value goes to column 1.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 23 'Generally
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' The / operator yields a Double, so a raw 2350 shows as 23.5. A raw 10000 divides to
        ' exactly 100 and is shown as "---". IIf evaluates both branches before choosing one.
        dg_table.Item(0, 1, -1) = IIf(m_structHK.AverageTemperature / 100 = 100, "---", m_structHK.AverageTemperature / 100)
        dg_table.Item(1, 1, -1) = IIf(m_structHK.OutsideTemperature / 100 = 100, "---", m_structHK.OutsideTemperature / 100)
        ' A raw humidity of -100 divides to -1 and is shown as 0 rather than as a negative
        ' reading.
        dg_table.Item(2, 1, -1) = IIf(m_structHK.InsideHumidiy / 100 = -1, 0, m_structHK.InsideHumidiy / 100)

        ' Weight and offset are scaled by 1000, so a raw 12500 shows as 12.5.
        dg_table.Item(3, 1, -1) = m_structHK.Weight / 1000
        dg_table.Item(4, 1, -1) = m_structHK.Offset / 1000

        'Current status

        dg_table.Item(5, 1, -1) = m_structHK.CurrentAir.Level
        ' Rows 6, 12 and 18 are fixed placeholders, one in each air block.
        dg_table.Item(6, 1, -1) = "- - -"

        ' The current on and off times are shown only when the fan flag equals exactly 1. Any
        ' other flag value blanks both rows whatever the times hold.
        If (m_structHK.FanDefineInCurrentLevel = 1) Then
            If (m_structHK.CurrentAir.CycleOnTime = -1) Then

                dg_table.Item(7, 1, -1) = "- - -"
            Else
                dg_table.Item(7, 1, -1) = m_structHK.CurrentAir.CycleOnTime
            End If

            If (m_structHK.CurrentAir.CycleOffTime = -1) Then
                dg_table.Item(8, 1, -1) = "- - -"
            Else
                dg_table.Item(8, 1, -1) = m_structHK.CurrentAir.CycleOffTime
            End If

        Else
            dg_table.Item(7, 1, -1) = "- - -"
            dg_table.Item(8, 1, -1) = "- - -"
        End If

        dg_table.Item(9, 1, -1) = CapacityToView(m_structHK.CurrentAir.TotalAir)
        dg_table.Item(10, 1, -1) = m_structHK.CurrentAir.AirPerKg

        'Minimum air

        dg_table.Item(11, 1, -1) = m_structHK.MinimumAir.Level
        dg_table.Item(12, 1, -1) = "- - -"
        ' Unlike the current block, the minimum and maximum cycle times are not gated by the fan
        ' flag; only a value of -1 blanks them.
        If (m_structHK.MinimumAir.CycleOnTime = -1) Then
            dg_table.Item(13, 1, -1) = "- - -"
        Else
            dg_table.Item(13, 1, -1) = m_structHK.MinimumAir.CycleOnTime
        End If
        If (m_structHK.MinimumAir.CycleOffTime = -1) Then
            dg_table.Item(14, 1, -1) = "- - -"
        Else
            dg_table.Item(14, 1, -1) = m_structHK.MinimumAir.CycleOffTime
        End If



        dg_table.Item(15, 1, -1) = CapacityToView(m_structHK.MinimumAir.TotalAir)
        dg_table.Item(16, 1, -1) = m_structHK.MinimumAir.AirPerKg

        'Maximum air
        dg_table.Item(17, 1, -1) = m_structHK.MaxsimumAir.Level
        dg_table.Item(18, 1, -1) = "- - -"
        If (m_structHK.MaxsimumAir.CycleOnTime = -1) Then
            dg_table.Item(19, 1, -1) = "- - -"
        Else
            dg_table.Item(19, 1, -1) = m_structHK.MaxsimumAir.CycleOnTime
        End If
        If (m_structHK.MaxsimumAir.CycleOffTime = -1) Then
            dg_table.Item(20, 1, -1) = "- - -"
        Else
            dg_table.Item(20, 1, -1) = m_structHK.MaxsimumAir.CycleOffTime
        End If
        dg_table.Item(21, 1, -1) = CapacityToView(m_structHK.MaxsimumAir.TotalAir)
        dg_table.Item(22, 1, -1) = m_structHK.MaxsimumAir.AirPerKg

    End Sub

    ''' <summary>
    ''' The Try body just returns True. The Catch path logs the exception with the controller and
    ''' command IDs and returns False.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("HK_AirStatus", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString(), 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function

End Class
