''' <summary>
''' Handles the same analog output records as the single-group table, but covers every analog output
''' card: the row count is channels per card times the number of AnalogOutputGroup cards.
''' InitializeTable fixes that count, CopyData fills the list with one record per row in sequence,
''' and the grid method reads that list back by row index. The calls must therefore follow that
''' order.
''' </summary>
Public Class HK_AnalogOutoputBroilerNew
    Inherits cPlatinumProTable
    Private Structure HK_AnalogOutoput_Struct
        Public FunctionCode As Int32
        Public Output As Byte
        Public Volt As Single
    End Structure
    Private m_structHK As HK_AnalogOutoput_Struct
    Private m_listStructHK As New List(Of HK_AnalogOutoput_Struct)
    Public Sub New()
        ' Command identifier 285 separates this multi-card table from the single-group one, which
        ' uses 125.
        m_intTableCommandID = 285
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableTotalColumns = 4
        ' With 4 channels and 2 cards this gives 8 rows, numbered 1 to 8 across all cards.
        m_intTableTotalRows = m_objConfigurator.TotalAnalogOutputChannels * m_objConfigurator.TotalCards(DalnoMex.CARD_KIND.AnalogOutputGroup)
        m_intTotalTableDataSize = m_intTableTotalRows * DalnoMex.Utilities.sizeof(m_structHK)
        ' With no cards or no channels the product is 0, so the size is raised to 1.
        If m_intTotalTableDataSize = 0 Then
            m_intTotalTableDataSize = 1
        End If
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Int32 = 1
        Dim iFunctionCode As Integer
        Dim bOutput As Byte
        Dim fVolt As Single

        ' The list is rebuilt on each copy, so earlier rows never linger.
        m_listStructHK.Clear()
        For iTableRowIndex As Integer = 0 To m_intTableTotalRows - 1
            m_structHK = New HK_AnalogOutoput_Struct

            DalnoMex.Utilities.ElementConverterA(conv_buf, iFunctionCode, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, bOutput, data_direction, index)
            DalnoMex.Utilities.ElementConverterA(conv_buf, fVolt, data_direction, index)

            ' Rounded to two decimals before storing, so 2.456 becomes 2.46.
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
            dg_table(iChannelIndex, 0) = iChannelIndex + 1
            ' A function code equal to NONE_DEVICE_ID marks an unassigned channel, which takes the
            ' else branch.
            If (m_structHK.FunctionCode <> m_objDevicesGroupsManager.NONE_DEVICE_ID) Then
                Dim strGroupName As String = m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_structHK.FunctionCode))
                If strGroupName.EndsWith("Open") Then
                    str_device_name = String.Format("{0}{1}", "HelperDeviceGroup_", strGroupName)
                Else
                    str_device_name = String.Format("{0}{1}", "DeviceGroup_", strGroupName)
                End If
                ' Builds a title key from the chosen prefix and the device number, such as
                ' LangKey_ParametersOnly_2||$HelperDeviceGroup_XyzOpen||1.
                Dim str_device_title As String = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", str_device_name, "||", m_objDevicesGroupsManager.DeviceNumber(m_structHK.FunctionCode).ToString)
                dg_table(iChannelIndex, 1) = str_device_title
                dg_table(iChannelIndex, 2) = m_structHK.Output
                dg_table(iChannelIndex, 3) = m_structHK.Volt


            Else
                dg_table(iChannelIndex, 1) = "None"
                dg_table(iChannelIndex, 2) = "- - -"
                dg_table(iChannelIndex, 3) = "- - -"
            End If
        Next

    End Sub

End Class
