' Builds the digital input sensor table for the controller. UpdateStruct fills a list with the
' selected device for each digital input channel, CopyDataForTransmit writes the assigned records
' into conv_buf, and PrepareMDT fills the function column's values and, for web use, makes the
' columns read-only. Unlike the analog table, its CopyDataForTransmit neither calls the base
' version nor updates a cancel copy. The list has to be filled before it is serialized, because
' serialization indexes it for every channel up to TotalDigitalInChannels.
Imports DalnoMex.Utilities

Public Class DigitalSensorsBroiler
    Inherits cPlatinumProDevicesTableBaseClass

    ''' <summary>
    ''' Declared Protected, so derived classes can work with the records; the field order is
    ''' DeviceID, then Channel.
    ''' </summary>
    Protected Structure structDigitalSensors
        Public DeviceID As Integer
        Public Channel As Short
    End Structure

    ''' <summary>
    ''' Holds one record per digital input channel, in channel order.
    ''' </summary>
    Protected m_listStructDigitalSensorsData As New List(Of structDigitalSensors)
    Protected m_structDigitalSensorsData As structDigitalSensors
    Protected m_intTotalDevicesInstalled As Byte

    Protected Overrides Property CardKind As DalnoMex.CARD_KIND
    Protected Overrides Property IOType As DalnoMex.DeviceIOType
    Protected Overrides Property ListDeviceDataForCard As List(Of Object)
    Protected Overrides Property TableStructData As Object
    Protected Overrides Property TypeOfIO As DalnoMex.TypeOfIO


    Public Sub New()

        MyBase.New()

        'Per table 
        Me.CardKind = DalnoMex.CARD_KIND.DIGITAL_IN_CARD
        IOType = DalnoMex.DeviceIOType.DigitalSensor
        TypeOfIO = DalnoMex.TypeOfIO.Analog
        ' Table command ID 52 identifies this table in the transfer.
        m_intTableCommandID = 52

        _ShowColumnsHeader = True

        ' The record size comes from [sizeof] on the structure, while the analog and relay tables
        ' use Len.
        m_intRecordSize = [sizeof](m_structDigitalSensorsData)

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    ''' <summary>
    ''' CopyDataForTransmit
    ''' </summary>
    ''' <remarks>Copy digital Data to Struct for Transmission. Called from SaveTableNBLParams</remarks>
    Protected Overrides Sub CopyDataForTransmit()
        Dim i As Integer
        ' Buffer position for ElementConverterA, starting at 1 on each call.
        i = 1

        ' Indexes the list for every channel, so UpdateStruct must first have filled it for the
        ' current channel count.
        For objIndex As Integer = 0 To m_objConfigurator.TotalDigitalInChannels - 1
            m_structDigitalSensorsData = m_listStructDigitalSensorsData(objIndex)

            ' Channels with no device (0) or NONE_DEVICE_ID are skipped, so the buffer holds only
            ' assigned channels.
            If m_structDigitalSensorsData.DeviceID = 0 Then
                Continue For
            ElseIf m_structDigitalSensorsData.DeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                Continue For
            Else
                ' DeviceID is written before Channel, matching the structure layout.
                Call ElementConverterA(conv_buf, m_structDigitalSensorsData.DeviceID, DalnoMex.DataDirection.Write, i)
                Call ElementConverterA(conv_buf, m_structDigitalSensorsData.Channel, DalnoMex.DataDirection.Write, i)
            End If
        Next

    End Sub


    ''' <summary>
    ''' Ignores dg_table and takes each channel's device from the helper, using one-based channel
    ''' numbers; e.g. index 1 is stored as Channel 0.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        m_listStructDigitalSensorsData.Clear()

        For index = 1 To m_objConfigurator.TotalDigitalInChannels
            m_structDigitalSensorsData = New structDigitalSensors
            m_intChannelNumber = index
            m_structDigitalSensorsData.Channel = m_intChannelNumber - 1
            m_structDigitalSensorsData.DeviceID = m_objHelper.SelectedDeviceIDByChannel(m_intChannelNumber)

            m_listStructDigitalSensorsData.Add(m_structDigitalSensorsData)

        Next

    End Sub


    ''' <summary>
    ''' PrepareMDT
    ''' </summary>
    ''' <remarks>For Device column, fill ddl (=data grid combo box) source by data source with groups.
    ''' Make ddl 'visible' and set it's values . This function is executed before visual settings (in SettingForm.GetMDT</remarks>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Dim currentRow As DataRow

        Dim list_of_digital_in_functions As String = String.Empty
        Dim result As Boolean

        Try

            BuildCombo(list_of_digital_in_functions)

            ' Exact field-name match; a missing row leaves currentRow as Nothing, and the next
            ' line throws into the Catch.
            currentRow = MetadataTable.Select(String.Format("{0} like '{1}'", "FieldName", m_strFunctionField)).FirstOrDefault
            currentRow.Item("ListOfValues") = list_of_digital_in_functions

            If isWeb Then
                ' For web use, the function row and the three named columns become read-only.
                currentRow.Item("IsReadOnly") = "TRUE"
                currentRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "DigitalSensorsBroiler_InputNo")).FirstOrDefault
                currentRow.Item("IsReadOnly") = "TRUE"
                currentRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "DigitalSensorsBroiler_Function")).FirstOrDefault
                currentRow.Item("IsReadOnly") = "TRUE"
                currentRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "DigitalSensorsBroiler_SensorNo")).FirstOrDefault
                currentRow.Item("IsReadOnly") = "TRUE"
            End If
            result = True
        Catch ex As Exception
            ' Errors are logged and returned as False.
            WriteErrorToFile("DigitalSensorsBroiler", "PrepareMDT", 0, 0, ex.Message)
            result = False
        End Try

        Return result
    End Function

End Class
