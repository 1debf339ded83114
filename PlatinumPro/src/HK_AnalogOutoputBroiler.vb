''' <summary>
''' Moves one record per analog output channel between the shared conversion buffer and a list, then
''' fills a four-column grid from that list. InitializeTable must run first, because it sets the row
''' count that both other methods loop over. ConvertDataFromStructureToDataTable reads the list that
''' CopyData built, so CopyData must have run for the same row count.
''' </summary>
Public Class HK_AnalogOutoputBroiler
    Inherits cPlatinumProTable
    ''' <summary>
    ''' One channel record, whose fields are converted in this order: function code, output, volt.
    ''' </summary>
    Private Structure HK_AnalogOutoput_Struct
        Public FunctionCode As Int32
        Public Output As Byte
        Public Volt As Single
    End Structure
    Private m_structHK As HK_AnalogOutoput_Struct
    Private m_listStructHK As New List(Of HK_AnalogOutoput_Struct)
    Public Sub New()
        ' Command identifier for this table; the card-grouped variant uses 285 instead.
        m_intTableCommandID = 125
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableTotalColumns = 4
        m_intTableTotalRows = m_objConfigurator.TotalAnalogOutputChannels
        ' Size is rows times record size, and with zero channels it would be 0, so the next check
        ' keeps it at 1.
        m_intTotalTableDataSize = m_intTableTotalRows * DalnoMex.Utilities.sizeof(m_structHK)
        If m_intTotalTableDataSize = 0 Then
            m_intTotalTableDataSize = 1
        End If
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Position handed to every converter call; one variable serves all three fields of every
        ' row.
        Dim index As Int32 = 1
        Dim iFunctionCode As Integer
        Dim bOutput As Byte
        Dim fVolt As Single

        m_listStructHK.Clear()
        For iTableRowIndex As Integer = 0 To m_intTableTotalRows - 1
            m_structHK = New HK_AnalogOutoput_Struct

            DalnoMex.Utilities.ElementConverterA(conv_buf, iFunctionCode, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, bOutput, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, fVolt, data_direction, index)

            ' Volt is kept to two decimals, so 3.14159 becomes 3.14.
            m_structHK.Volt = Math.Round(fVolt, 2)
            m_structHK.FunctionCode = iFunctionCode
            m_structHK.Output = bOutput
            m_listStructHK.Add(m_structHK)
        Next
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Dim str_device_name As String
        For iChannelIndex As Integer = 0 To m_intTableTotalRows - 1
            m_structHK = m_listStructHK(iChannelIndex)
            ' Column 0 holds a 1-based channel number, so row 0 shows 1.
            dg_table(iChannelIndex, 0) = iChannelIndex + 1
            If (m_structHK.FunctionCode <> m_objDevicesGroupsManager.NONE_DEVICE_ID) Then
                Dim strGroupName As String = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_structHK.FunctionCode))
                ' Group names ending in Open take the HelperDeviceGroup_ prefix and others take
                ' DeviceGroup_; a group Xyz with device number 3 gives the title
                ' LangKey_ParametersOnly_2||$DeviceGroup_Xyz||3.
                If strGroupName.EndsWith("Open") Then
                    str_device_name = String.Format("{0}{1}", "HelperDeviceGroup_", strGroupName)
                Else
                    str_device_name = String.Format("{0}{1}", "DeviceGroup_", strGroupName)
                End If
                Dim str_device_title As String = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", str_device_name, "||", m_objDevicesGroupsManager.DeviceNumber(m_structHK.FunctionCode).ToString)
                dg_table(iChannelIndex, 1) = str_device_title
                dg_table(iChannelIndex, 2) = m_structHK.Output
                dg_table(iChannelIndex, 3) = m_structHK.Volt


            Else
                ' A channel with no assigned device shows None and dashes in place of output and
                ' volt.
                dg_table(iChannelIndex, 1) = "None"
                dg_table(iChannelIndex, 2) = "- - -"
                dg_table(iChannelIndex, 3) = "- - -"
            End If
        Next

    End Sub

End Class
