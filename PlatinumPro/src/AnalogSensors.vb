' Builds the analog input sensor table that is sent to the controller. UpdateStruct fills a list
' with one device/channel record for each analog input channel. CopyDataForTransmit writes the
' assigned records into conv_buf, logs each one, and then calls UpdateTempDT to copy group and
' device numbers back into the cancel-copy table. PrepareMDT sets the function column's list of
' values in the metadata table and, for web use, makes the columns read-only. UpdateStruct has to
' run before the other two list readers, because they index the list for every channel up to
' TotalAnalogInChannels.
Imports DalnoMex.Utilities
Imports ControllerConfiguration.clsControllerConfiguratorManager

Public Class AnalogSensors
    Inherits cPlatinumProDevicesTableBaseClass

    ''' <summary>
    ''' One record per analog input channel: the combined device ID and the zero-based channel
    ''' number, written in that order.
    ''' </summary>
    Private Structure structAnalogSensors
        Public DeviceID As Integer
        Public ChannelNumber As Short
    End Structure
    ''' <summary>
    ''' Working record reused by every loop, so after a loop it holds the last channel visited;
    ''' TableStructData returns it.
    ''' </summary>
    Private m_structAnalogSensor As structAnalogSensors
    ''' <summary>
    ''' Filled in channel order, so index 0 holds the first channel's record.
    ''' </summary>
    Private m_listObjAnalogSensors As New List(Of structAnalogSensors)
    Private Const MIN_VALUE_COLUMM As Byte = 3
    Private Const MAX_VALUE_COLUMM As Byte = 4

    Protected Overrides Property CardKind As DalnoMex.CARD_KIND
    Protected Overrides Property IOType As DalnoMex.DeviceIOType
    ''' <summary>
    ''' The getter always yields Nothing and the setter discards its value.
    ''' </summary>
    Protected Overrides Property ListDeviceDataForCard As List(Of Object)
        Get
            Return Nothing
        End Get
        Set(value As List(Of Object))

        End Set
    End Property


    Protected Overrides Property TableStructData As Object
        Get
            Return m_structAnalogSensor
        End Get
        Set(value As Object)

        End Set
    End Property
    Protected Overrides Property TypeOfIO As DalnoMex.TypeOfIO

    Public Sub New()

        MyBase.New()

        'Per table 
        Me.CardKind = DalnoMex.CARD_KIND.ANALOG_IN_CARD
        IOType = DalnoMex.DeviceIOType.AnalogSensor
        TypeOfIO = DalnoMex.TypeOfIO.Analog
        ' Table command ID 51; DigitalSensorsBroiler uses 52 and RelayLayout uses 50.
        m_intTableCommandID = 51

        ' Len of the structure gives the size of one record, 4 bytes for the Integer plus 2 for
        ' the Short.
        m_intRecordSize = Len(m_structAnalogSensor)

    End Sub


    ''' <summary>
    ''' CopyDataForTransmit
    ''' </summary>
    ''' <remarks>Copy analog sensor data to Struct for Transmission</remarks>
    Protected Overrides Sub CopyDataForTransmit()

        Dim iStruct As Integer
        MyBase.CopyDataForTransmit()

        Dim groupKeyName As String
        Dim dvcNum As Short
        ' Buffer position handed to every ElementConverterA call; it starts at 1 on each call of
        ' this method.
        Dim i As Integer = 1

        ' Needs one list entry per channel; if the channel count is larger than the list, the
        ' index lookup throws.
        For iStruct = 0 To Me.m_objConfigurator.TotalAnalogInChannels - 1
            m_structAnalogSensor = m_listObjAnalogSensors(iStruct)

            ' A DeviceID of 0, or one equal to NONE_DEVICE_ID (the empty branch), writes nothing,
            ' so only assigned channels reach the buffer, packed back to back.
            If m_structAnalogSensor.DeviceID = 0 Then
                Continue For
            ElseIf m_structAnalogSensor.DeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID Then
            Else

                groupKeyName = m_objDevicesGroupsManager.GroupKeyName(m_structAnalogSensor.DeviceID)
                dvcNum = m_objDevicesGroupsManager.DeviceNumber(m_structAnalogSensor.DeviceID)

                ' DeviceID is written before ChannelNumber, matching the field order of the
                ' record.
                Call ElementConverterA(conv_buf, m_structAnalogSensor.DeviceID, DalnoMex.DataDirection.Write, i)
                Call ElementConverterA(conv_buf, m_structAnalogSensor.ChannelNumber, DalnoMex.DataDirection.Write, i)

                ' The log shows the channel one-based, so ChannelNumber 0 is logged as Channel 1.
                Call WriteLoggerFile("AnalogSensor", "CopyDataForTransmit", CByte(m_intControllerID), 0, "[Group: " & groupKeyName & "],[Number: " & dvcNum.ToString & "],[Channel: " & (m_structAnalogSensor.ChannelNumber + 1).ToString & "]", 0, True)
            End If
        Next

        ' Brings the cancel copy in line with the list that was just serialized.
        UpdateTempDT()
    End Sub

    ''' <summary>
    ''' For every channel, including unassigned ones, the combined ID is split into its group
    ''' (column 1) and its one-based device number (column 2) in the cancel-copy row with the same
    ''' index.
    ''' </summary>
    Public Sub UpdateTempDT()
        Dim DeviceID As DalnoMex.DeviceID

        For i = 0 To Me.m_objConfigurator.TotalAnalogInChannels - 1
            m_structAnalogSensor = m_listObjAnalogSensors(i)

            ' Loading the combined ID into the DeviceID structure lets its GroupID and
            ' DeviceNumber be read back.
            DeviceID.DeviceID = m_structAnalogSensor.DeviceID

            m_dtTempForCancel(i)(1) = DeviceID.GroupID
            m_dtTempForCancel(i)(2) = DeviceID.DeviceNumber + 1

        Next
    End Sub


    ''' <summary>
    ''' Rebuilds the list from the helper's selection and does not read dg_table; the helper gets
    ''' one-based channels while the record stores zero-based ones, so channel_index 3 is stored as
    ''' ChannelNumber 2.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_listObjAnalogSensors.Clear()
        For channel_index = 1 To m_objConfigurator.TotalAnalogInChannels
            m_structAnalogSensor = New structAnalogSensors
            m_intChannelNumber = channel_index

            m_structAnalogSensor.ChannelNumber = m_intChannelNumber - 1
            m_structAnalogSensor.DeviceID = m_objHelper.SelectedDeviceIDByChannel(m_intChannelNumber)

            m_listObjAnalogSensors.Add(m_structAnalogSensor)


        Next


    End Sub


    ''' <summary>
    ''' PrepareMDT
    ''' </summary>
    ''' <remarks>For Device column, fill ddl (=data grid combo box) source by data source with groups.
    ''' Make ddl 'visible' and set it's values . This function is executed before visual settings (in SettingForm.GetMDT</remarks>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Dim currentRow As DataRow
        Dim list_of_analog_in_functions As String = String.Empty
        Dim result As Boolean
        Try

            ' BuildCombo receives the string; whatever it holds afterwards becomes the function
            ' column's ListOfValues.
            Call BuildCombo(list_of_analog_in_functions)


            ' A like pattern with no wildcards matches the field name exactly; if no row matches,
            ' currentRow is Nothing, and the next line throws into the Catch, which returns False.
            currentRow = MetadataTable.Select(String.Format("{0} like '{1}'", "FieldName", m_strFunctionField)).FirstOrDefault
            currentRow.Item("ListOfValues") = list_of_analog_in_functions

            If isWeb Then
                ' For web use, the function row and the three named columns become read-only.
                currentRow.Item("IsReadOnly") = "TRUE"
                currentRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "AnalogSensors_InputNo")).FirstOrDefault
                currentRow.Item("IsReadOnly") = "TRUE"
                currentRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "AnalogSensors_Function")).FirstOrDefault
                currentRow.Item("IsReadOnly") = "TRUE"
                currentRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "AnalogSensors_SensorNo")).FirstOrDefault
                currentRow.Item("IsReadOnly") = "TRUE"
            End If
            result = True
        Catch ex As Exception
            ' Any failure is logged and reported as False instead of being rethrown.
            WriteErrorToFile("AnalogSensors", "PrepareMDT", 0, 0, ex.Message)
            result = False
        End Try

        Return result
    End Function


End Class
