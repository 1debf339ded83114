' Holds water, feed and auger relay states, quantities, feed cycle values and water pressures for
' table command &H116, shown as a three-column grid. InitializeTable must run first, because it
' fills the status list and sizes the structure's arrays from the platform type and the device
' group manager. CopyData then moves fields between conv_buf and m_structHK.
' ConvertDataFromStructureToDataTable writes one row per water, feed and auger device, then six
' summary rows, using a single running row index across all sections.
Imports DalnoMex

Public Class HK_WaterAndFeed : Inherits cPlatinumProTable

    ''' <summary>
    ''' The arrays stay Nothing until the parameterised constructor runs, and the counts given there
    ''' must equal the loop counts in CopyDataVer.
    ''' </summary>
    Protected Structure HK_WaterAndFeedStruct
        Public Cycle As Byte
        Public CycleSize As Byte
        Public CycleDay As Byte
        Public WaterRelay() As SByte
        Public FeedRelay() As SByte
        Public AugerRelay() As SByte
        Public WaterQty() As Integer
        Public FeedQty() As Integer
        Public WOD_Req_Pressure As UInt32
        Public WOD_Cur_Pressure As UInt32

        ''' <summary>
        ''' Each count becomes an upper bound of count - 1, so a count of 4 gives indices 0 to 3 and
        ''' a count of 0 gives an empty array.
        ''' </summary>
        Public Sub New(ByVal TotalWaters As Integer, ByVal TotalFeeds As Integer, ByVal TotalAugers As Integer)
            ReDim WaterRelay(TotalWaters - 1)
            ReDim FeedRelay(TotalFeeds - 1)
            ReDim AugerRelay(TotalAugers - 1)
            ReDim WaterQty(TotalWaters - 1)
            ReDim FeedQty(TotalFeeds - 1)
        End Sub

    End Structure

    Protected m_structHK As HK_WaterAndFeedStruct
    ''' <summary>
    ''' Index 0 holds the no-status text, and InitializeTable appends the off and on keys at 1 and
    ''' 2. A relay value v is therefore shown as element v + 1: -1 gives no status, 0 off and 1 on.
    ''' </summary>
    Protected m_listStrStatusDisplay As List(Of String) = New List(Of String)({"- - - "})

    ''' <summary>
    ''' Serves both as the CycleSize value that marks a weekly cycle and as the number of summary
    ''' rows added after the device rows.
    ''' </summary>
    Protected Const WEEK As Byte = 6

    Protected m_strListWaterMultiLang As List(Of String) = New List(Of String)
    Protected m_strListFeedMultiLang As List(Of String) = New List(Of String)
    Protected m_strListAugerMultiLang As List(Of String) = New List(Of String)
    Protected MAX_FEEDER_FOR_READING_DATA As Byte
    Protected MAX_WATER_FOR_READING_DATA As Byte


    Public Sub New()
        m_intTableCommandID = &H116
    End Sub


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As Global.System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_listStrStatusDisplay.Add("LangKey_Off") 'Offline
        m_listStrStatusDisplay.Add("LangKey_On")
        m_structHK = New HK_WaterAndFeedStruct

        ' The listed platform types take the water count from the "Water" relay group, and every
        ' other type reads a fixed 4 water entries. Feeders are always read as 10 entries, and
        ' augers follow the "Auger" relay group.
        Select Case m_enumPlatinumType
            Case 1104, 1105, 1111 To 1113, 1115 To 1117, 1119, 1120
                MAX_WATER_FOR_READING_DATA = m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Relay)
            Case Else
                MAX_WATER_FOR_READING_DATA = 4
        End Select


        MAX_FEEDER_FOR_READING_DATA = 10
        m_structHK = New HK_WaterAndFeedStruct(MAX_WATER_FOR_READING_DATA, MAX_FEEDER_FOR_READING_DATA, m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Relay))
        struct_size = Utilities.SizeOf(m_structHK)

        m_intRecordSize = struct_size
        ' The table holds a single record, so its total data size equals the record size.
        m_intTotalTableDataSize = m_intRecordSize

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        CopyDataVer(data_direction)
    End Sub

    ''' <summary>
    ''' Conversion order is both pressures, water quantities, feed quantities, one byte per water,
    ''' feed and auger relay, then Cycle, CycleSize and CycleDay. dat_size is handed to each call in
    ''' turn, so the call order fixes the layout, and the loop counts must match the array sizes set
    ''' in InitializeTable.
    ''' </summary>
    Public Sub CopyDataVer(ByVal data_direction As DataDirection)
        Dim dat_size As Integer = 1

        Utilities.ElementConverterA(conv_buf, m_structHK.WOD_Req_Pressure, data_direction, dat_size)
        Utilities.ElementConverterA(conv_buf, m_structHK.WOD_Cur_Pressure, data_direction, dat_size)
        Dim byte_conv As Byte
        For Idx = 0 To MAX_WATER_FOR_READING_DATA - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.WaterQty(Idx), data_direction, dat_size)
        Next
        For Idx = 0 To MAX_FEEDER_FOR_READING_DATA - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.FeedQty(Idx), data_direction, dat_size)
        Next

        For I = 0 To MAX_WATER_FOR_READING_DATA - 1
            Utilities.ElementConverterA(conv_buf, byte_conv, data_direction, dat_size)
            ' A relay byte of 255 becomes -1, which maps to the no-status entry. Any other byte
            ' must be 0 to 127, because CSByte raises an OverflowException above the SByte range.
            If (byte_conv = 255) Then m_structHK.WaterRelay(I) = -1 Else m_structHK.WaterRelay(I) = CSByte(byte_conv)
        Next

        For I = 0 To MAX_FEEDER_FOR_READING_DATA - 1
            Utilities.ElementConverterA(conv_buf, byte_conv, data_direction, dat_size)
            If (byte_conv = 255) Then m_structHK.FeedRelay(I) = -1 Else m_structHK.FeedRelay(I) = CSByte(byte_conv)
        Next

        For I = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Relay) - 1
            Utilities.ElementConverterA(conv_buf, byte_conv, data_direction, dat_size)
            If (byte_conv = 255) Then m_structHK.AugerRelay(I) = -1 Else m_structHK.AugerRelay(I) = CSByte(byte_conv)
        Next

        Utilities.ElementConverterA(conv_buf, m_structHK.Cycle, data_direction, dat_size)
        Utilities.ElementConverterA(conv_buf, m_structHK.CycleSize, data_direction, dat_size)
        Utilities.ElementConverterA(conv_buf, m_structHK.CycleDay, data_direction, dat_size)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        ' Example: 4 water, 10 feed and 2 auger relays give 4 + 10 + 2 + 6 = 22 rows. That covers
        ' the device rows plus the six summary rows written in
        ' ConvertDataFromStructureToDataTable.
        m_intTableTotalRows = CShort(m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Relay) + m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Relay) + m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Relay) + WEEK)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        m_strListWaterMultiLang.Clear()
        m_strListFeedMultiLang.Clear()
        m_strListAugerMultiLang.Clear()

        ' data_idx and element_idx restart at 0 for each device section, while numeric carries the
        ' grid row across all sections.
        Dim data_idx As Integer = 0
        Dim numeric As Integer
        Dim element_idx As Byte = 0


        For numeric = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("Water", TypeOfIO.Relay) - 1
            ' For the first water relay this builds "LangKey_ParametersOnly_2||$PP_WATER||1".
            ' Adding 1 to element_idx numbers the devices from 1.
            m_strListWaterMultiLang.Add(String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", "PP_WATER", "||", element_idx + 1))

            'Water Name
            dg_table.AddData(m_strListWaterMultiLang(element_idx), numeric, 0)
            'Water Status
            dg_table.AddData(m_listStrStatusDisplay(m_structHK.WaterRelay(data_idx) + 1), numeric, 1)
            dg_table.AddData(String.Format("{0:0}", m_structHK.WaterQty(data_idx)), numeric, 2)

            data_idx += 1
            element_idx += 1
        Next
        data_idx = 0
        element_idx = 0

        ' The For bounds are evaluated once on entry, and a completed loop leaves its counter one
        ' past the end. So after 4 water rows this section starts at row 4, and with 3 feeders it
        ' leaves numeric at 7 for the augers. A group of 0 leaves numeric unchanged.
        For numeric = numeric To numeric + m_objDevicesGroupsManager.MaxDevicesInGroup("Feed", TypeOfIO.Relay) - 1
            m_strListFeedMultiLang.Add(String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", "Feeder", "||", element_idx + 1))
            'Feed Name
            dg_table.AddData(m_strListFeedMultiLang(element_idx), numeric, 0)
            'Feed Status
            dg_table.AddData(m_listStrStatusDisplay(m_structHK.FeedRelay(data_idx) + 1), numeric, 1)
            ' The feed quantity passes through WeightToViewNoFormat, and "{0:0}" then rounds the
            ' result to a whole number.
            dg_table.AddData(String.Format("{0:0}", WeightToViewNoFormat(m_structHK.FeedQty(data_idx))), numeric, 2)

            data_idx += 1
            element_idx += 1
        Next
        data_idx = 0
        element_idx = 0

        For numeric = numeric To numeric + m_objDevicesGroupsManager.MaxDevicesInGroup("Auger", TypeOfIO.Relay) - 1
            m_strListAugerMultiLang.Add(String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", "LangKey_Auger", "||", element_idx + 1))
            'Auger Name
            dg_table.AddData(m_strListAugerMultiLang(element_idx), numeric, 0)
            'Auger Status
            dg_table.AddData(m_listStrStatusDisplay(m_structHK.AugerRelay(data_idx) + 1), numeric, 1)
            dg_table.AddData("- - -", numeric, 2)
            data_idx += 1
            element_idx += 1
        Next


        'Current status
        dg_table.AddData("HK_FeedCycleStatus", numeric, 0)
        ' This is the feed cycle heading row, with placeholders in both value columns.
        dg_table.AddData("- - -", numeric, 1)
        dg_table.AddData("- - -", numeric, 2)
        numeric += 1
        dg_table.AddData("Status", numeric, 0)
        ' Cycle is appended to the key, so a Cycle of 1 gives "Ac2_Yes_No1".
        dg_table.AddData("Ac2_Yes_No" & CStr(m_structHK.Cycle), numeric, 1)
        dg_table.AddData("- - -", numeric, 2)
        numeric += 1
        dg_table.AddData("IsOnDailyFeed1", numeric, 0)

        ' A CycleSize of 6 shows the day through a parameter key plus a weekly cycle text, and 0
        ' shows no cycle. Any other size shows CycleDay as a number and the cycle length as
        ' CycleSize + 1, so a CycleSize of 2 shows 3. Each branch writes two rows, which keeps the
        ' summary at six rows.
        If (m_structHK.CycleSize = WEEK) Then
            dg_table.AddData((String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", "PP_Time_Date_Day", "||", m_structHK.CycleDay.ToString)), numeric, 1)
            dg_table.AddData("- - -", numeric, 2)
            numeric += 1
            dg_table.AddData("Cycle", numeric, 0)
            dg_table.AddData("Skip_A_Day_Options_Week", numeric, 1)
            dg_table.AddData("- - -", numeric, 2)
        ElseIf (m_structHK.CycleSize = 0) Then
            dg_table.AddData("- - -", numeric, 1)
            dg_table.AddData("- - -", numeric, 2)
            numeric += 1
            dg_table.AddData("Cycle", numeric, 0)
            dg_table.AddData("LangKey_NONE", numeric, 1)
            dg_table.AddData("- - -", numeric, 2)
        Else
            dg_table.AddData(m_structHK.CycleDay, numeric, 1)
            dg_table.AddData("- - -", numeric, 2)
            numeric += 1
            dg_table.AddData("Cycle", numeric, 0)
            dg_table.AddData(m_structHK.CycleSize + 1, numeric, 1)
            dg_table.AddData("- - -", numeric, 2)
        End If

        numeric += 1
        dg_table.AddData("PP_WOD_Request", numeric, 0)
        ' Both pressure values are written as received, without scaling.
        dg_table.AddData(m_structHK.WOD_Req_Pressure, numeric, 1)
        dg_table.AddData("- - -", numeric, 2)

        numeric += 1
        dg_table.AddData("PP_WOD_Current", numeric, 0)
        dg_table.AddData(m_structHK.WOD_Cur_Pressure, numeric, 1)
        dg_table.AddData("- - -", numeric, 2)


    End Sub

End Class
