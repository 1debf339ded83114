' Holds one block of temperature, brood, CO2, humidity and ammonia readings exchanged with the
' controller under command 80, and turns it into a two-column grid. The constructor sizes the
' record from the inner class, CopyData moves fields between conv_buf and that instance in a fixed
' order, SetRowsAndColsNum sets the grid size, and ConvertDataFromStructureToDataTable fills
' column 1 of each row. Table_Version, the hardware type and m_boolShowWindChill together decide
' which fields are converted and which rows appear, so these three methods must test the same
' conditions.
Imports DalnoMex
Imports SolnoLio
Public Class HK_TempAndHumidity
    Inherits cPlatinumTable
    Private Class HK_TempAndHumidity_Struct
        Public AvgTemp As Short
        Public OutTemp As Short
        Public AtticTemp As Short
        Public TunnelTemp As Short
        Public WindChillTemp As Short
        ''' <summary>
        ''' The bound 3 gives four elements, indices 0 to 3, and both CopyData and the grid loop
        ''' walk the full length.
        ''' </summary>
        Public BroodTemp(3) As Short
        Public CO2 As Short
        Public InsideRH_1 As Short
        Public InsideRH_2 As Short
        Public OutsideRH As Short
        ''' <summary>
        ''' Converted and shown only when Table_Version is 2 or higher.
        ''' </summary>
        Public AmmoniaLevel As Short

        ''' <summary>
        ''' The constructor sets nothing, so every field starts at zero until CopyData fills it.
        ''' </summary>
        Sub New(ByVal dummy As Integer)
        End Sub
    End Class
    Dim m_structHK As HK_TempAndHumidity_Struct
    ''' <summary>
    ''' When False, the wind chill row is left out of the grid and the row count drops by one;
    ''' nothing in this class changes it from True.
    ''' </summary>
    Private m_boolShowWindChill As Boolean = True
    Sub New()
        m_intTableCommandID = 80
        m_structHK = New HK_TempAndHumidity_Struct(0)
        ' struct_size and m_intRecordSize both come from the size of the whole inner instance.
        struct_size = Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Reading starts at 1 in conv_buf and the same index is handed to every call in turn, so
        ' the order of these calls is the byte layout; moving one line shifts every later field.
        Dim index As Integer = 1


        Utilities.ElementConverterA(conv_buf, m_structHK.AvgTemp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.OutTemp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.AtticTemp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.TunnelTemp, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.WindChillTemp, data_direction, index)
        For i As Integer = 0 To m_structHK.BroodTemp.Length - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.BroodTemp(i), data_direction, index)
        Next
        Utilities.ElementConverterA(conv_buf, m_structHK.CO2, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.InsideRH_1, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.InsideRH_2, data_direction, index)
        Utilities.ElementConverterA(conv_buf, m_structHK.OutsideRH, data_direction, index)
        ' Older table versions carry no ammonia field, so it is neither read nor written for them.
        If Me.Table_Version >= 2 Then

            Utilities.ElementConverterA(conv_buf, m_structHK.AmmoniaLevel, data_direction, index)
        End If

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Column 1 holds the values written by ConvertDataFromStructureToDataTable.
        m_intTableTotalColumns = 2


        If Me.Table_Version < 2 Then

            ' The horizontal steel and four-fan types get fewer rows, matching the grid, which
            ' omits the four brood temperatures and outside humidity for them.
            If (m_enumPlatinumType = PlatinumProHardware.PlatinumPro_Horizontal_Steel Or m_enumPlatinumType = PlatinumProHardware.PlatinumPro_With4_Fans) Then
                m_intTableTotalRows = 9
            Else
                m_intTableTotalRows = 14
            End If
        Else

            ' Version 2 adds one row over the matching branch above, for the ammonia level.
            If (m_enumPlatinumType = PlatinumProHardware.PlatinumPro_Horizontal_Steel Or m_enumPlatinumType = PlatinumProHardware.PlatinumPro_With4_Fans) Then
                m_intTableTotalRows = 10
            Else
                m_intTableTotalRows = 15
            End If

        End If
        If Not m_boolShowWindChill Then
            m_intTableTotalRows -= 1
        End If
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim index As Integer = 0

        ' Rows are addressed only through increase(index), so the order of these writes is the row
        ' order, and every skipped branch moves later readings up one row. Average temperature has
        ' no placeholder check.
        dg_table(increase(index), 1, -1) = TempToView_Int(m_structHK.AvgTemp, False)

        ' A stored 10000 is shown as "----" instead of a converted temperature; the same test
        ' applies to attic, tunnel, wind chill and brood values.
        If m_structHK.OutTemp = 10000 Then
            dg_table(increase(index), 1, -1) = "----"
        Else
            dg_table(increase(index), 1, -1) = TempToView_Int(m_structHK.OutTemp, False)
        End If
        If m_structHK.AtticTemp = 10000 Then
            dg_table(increase(index), 1, -1) = "----"
        Else
            dg_table(increase(index), 1, -1) = TempToView_Int(m_structHK.AtticTemp, False)
        End If
        If m_structHK.TunnelTemp = 10000 Then
            dg_table(increase(index), 1, -1) = "----"
        Else
            dg_table(increase(index), 1, -1) = TempToView_Int(m_structHK.TunnelTemp, False)
        End If

        If m_boolShowWindChill Then
            If m_structHK.WindChillTemp = 10000 Then
                dg_table(increase(index), 1, -1) = "----"
            Else
                dg_table(increase(index), 1, -1) = TempToView_Int(m_structHK.WindChillTemp, False)
            End If
        End If

        'BROOD TEMP_AND_HIMIDITY
        If Not (m_enumPlatinumType = PlatinumProHardware.PlatinumPro_Horizontal_Steel) And Not (m_enumPlatinumType = PlatinumProHardware.PlatinumPro_With4_Fans) Then
            ' Brood values are divided by 100 before TempToView, so 2350 becomes 23.5; the other
            ' temperatures go to TempToView_Int unscaled.
            For i As Integer = 0 To m_structHK.BroodTemp.Length - 1
                If m_structHK.BroodTemp(i) = 10000 Then
                    dg_table(increase(index), 1, -1) = "----"
                Else
                    dg_table(increase(index), 1, -1) = TempToView(m_structHK.BroodTemp(i) / 100, False)
                End If
            Next
        End If

        ' &HFFFFS is a Short literal equal to -1, so a CO2 of -1 is shown as "----"; any other
        ' value prints as a whole number.
        If m_structHK.CO2 = &HFFFFS Then
            dg_table(increase(index), 1, -1) = "----"
        Else
            dg_table(increase(index), 1, -1) = String.Format("{0:0}", m_structHK.CO2)
        End If
        If m_structHK.InsideRH_1 = -100 Then
            dg_table(increase(index), 1, -1) = "----"
        Else
            ' Dividing by 100 gives a Double and the format rounds to a whole number, so 4560
            ' shows as "46"; a stored -100 is shown as "----".
            dg_table(increase(index), 1, -1) = String.Format("{0:0}", m_structHK.InsideRH_1 / 100)
        End If
        If m_structHK.InsideRH_2 = -100 Then
            dg_table(increase(index), 1, -1) = "----"
        Else
            dg_table(increase(index), 1, -1) = String.Format("{0:0}", m_structHK.InsideRH_2 / 100)
        End If

        If Not (m_enumPlatinumType = PlatinumProHardware.PlatinumPro_Horizontal_Steel) And Not (m_enumPlatinumType = PlatinumProHardware.PlatinumPro_With4_Fans) Then
            If m_structHK.OutsideRH = -100 Then
                dg_table(increase(index), 1, -1) = "----"
            Else
                dg_table(increase(index), 1, -1) = String.Format("{0:0}", m_structHK.OutsideRH / 100)
            End If

        End If

        If Me.Table_Version >= 2 Then
            ' The ammonia level has no placeholder check and is shown as a whole number.
            dg_table(increase(index), 1, -1) = String.Format("{0:0}", m_structHK.AmmoniaLevel)
        End If

    End Sub
End Class
