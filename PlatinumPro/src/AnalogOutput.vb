' Configures a controller's analog output channels. It builds the device choice list and read-only
' flags for the metadata table, fills a grid with each channel's minimum and maximum output volts,
' checks edits to those volts, and packs assigned channels into a transmit buffer.
' ConvertDataFromStructureToDataTable fills the grid once and caches a copy in m_dtTempForCancel.
' UpdateStruct then turns the grid into one structure per channel in
' m_listObjAnalogOutDataForTransmit. CopyDataForTransmit serializes that list and calls
' UpdateTempDT to refresh the cached copy, so UpdateStruct must run before CopyDataForTransmit.
Imports DalnoMex
Imports DevicesGroupsManager.clsDevicesGroupsManager
Imports System.Text
Imports ControllerConfiguration
Imports SolnoLio
Public Class AnalogOutput
    Inherits cPlatinumProDevicesTableBaseClass


#Region "Declartions"


    ''' <summary>
    ''' Working slot that each loop overwrites with the channel it is handling; TableStructData
    ''' returns it, so it holds whichever channel was loaded last.
    ''' </summary>
    Protected m_structAnalogOutDataForTransmit As structAnalogOutDataForTransmit

    ''' <summary>
    ''' One entry per analog output channel in channel order, rebuilt by UpdateStruct and read by
    ''' index in CopyDataForTransmit and UpdateTempDT.
    ''' </summary>
    Protected m_listObjAnalogOutDataForTransmit As List(Of structAnalogOutDataForTransmit) = New List(Of structAnalogOutDataForTransmit)

    ''' <summary>
    ''' Grid column indexes for the volt columns: 2 + 1 = 3 for the minimum and 2 + 2 = 4 for the
    ''' maximum, after columns 0 to 2, which the base class handles; UpdateStruct reads the same
    ''' columns as literals 3 and 4.
    ''' </summary>
    Const MIN_VALUE_COLUMM As Byte = 2 + 1
    Const MAX_VALUE_COLUMM As Byte = 2 + 2

    Protected Overrides Property CardKind As CARD_KIND

    Protected Overrides Property IOType As DeviceIOType

    ''' <summary>
    ''' The getter gives Nothing and the setter discards its value, so no per-card device list is
    ''' kept here.
    ''' </summary>
    Protected Overrides Property ListDeviceDataForCard As List(Of Object)
        Get
            Return Nothing
        End Get
        Set(value As List(Of Object))

        End Set
    End Property

    ''' <summary>
    ''' Exposes the current working structure; values assigned through the setter are ignored.
    ''' </summary>
    Protected Overrides Property TableStructData As Object
        Get
            Return m_structAnalogOutDataForTransmit
        End Get
        Set(value As Object)

        End Set
    End Property

    Protected Overrides Property TypeOfIO As TypeOfIO
#End Region

    ''' <summary>
    ''' Init new Instance of the clase
    ''' </summary>
    Public Sub New()
        '-----------------------------------------------------
        ' SOME VERY IMPORTANT METHODS ARE NOT VIRTUAL !!!!!!!
        '-----------------------------------------------------
        CardKind = GenericsCardKind
        IOType = DeviceIOType.ANALOG_OUT
        TypeOfIO = TypeOfIO.OUTPUTS
        m_intTableCommandID = CENTERAL_TABLE_CMD.ANALOG_OUT_DEVICES_TABLE
        ' Len on the structure gives its byte size: 4 + 2 + 4 + 4 = 14 for the Integer, Short and
        ' two Single fields.
        m_intRecordSize = Len(m_structAnalogOutDataForTransmit)

        ForDisplay = True
    End Sub

#Region "Overriede Functions"

    ''' <summary>
    ''' prepare the data for the websiteapplication
    ''' </summary>
    ''' <param name="SelectedLanguage"></param>
    ''' <param name="isWeb"></param>
    ''' <returns></returns>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' Fill the combo list
            Dim ComboList As String = String.Empty
            ' If BuildCombo fails, ComboList stays empty and the function row gets an empty list
            ' of values.
            BuildCombo(ComboList)

            Dim r As DataRow
            'Find the relevant row and change its list of values
            r = Me.MetadataTable.Select(String.Format("{0} like '{1}'", "FieldName", m_strFunctionField)).FirstOrDefault
            ' If no metadata row matches, FirstOrDefault gives Nothing, this assignment throws,
            ' and the Catch below logs the error and returns False.
            r("ListOfValues") = ComboList

            ' For the web application the function row and the three named rows are all made
            ' read-only; each further lookup uses an exact match instead of like.
            If isWeb Then
                'force output functions for web application
                r("IsReadOnly") = "TRUE"
                r = Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "AnalogOutput_OutputFunctionNo")).FirstOrDefault
                r("IsReadOnly") = "TRUE"
                r = Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "AnalogOutput_MinVoltOut")).FirstOrDefault
                r("IsReadOnly") = "TRUE"
                r = Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "AnalogOutput_MaxVoltOut")).FirstOrDefault
                r("IsReadOnly") = "TRUE"
            End If

            Return True
        Catch ex As Exception
            WriteErrorToFile("AnalogOutput", "PrepareMDT", 0, 0, ex.Message, 0, False)
            Return False
        End Try


    End Function


    ''' <summary>
    ''' Builds a "key:id" list separated by semicolons, always starting with LANG_KEY_NONE mapped to
    ''' 0. For example, the pairs (11, "A") and (20, "B") give
    ''' LANG_KEY_NONE:0;DeviceGroup_Vent:11;B:20.
    ''' </summary>
    Private Function BuildCombo(ByRef ComboList As String) As Boolean
        Dim str As New StringBuilder
        Try
            ' A Nothing list is logged and returns False, leaving ComboList unchanged; an empty
            ' list still yields the single none entry.
            If m_listDevicesIDsNames Is Nothing Then
                WriteLoggerFile("AnalogOutput", "BuildCombo", 0, 0, "m_listDevicesIDsNames is empty", 0, False)
                Return False
            End If

            ' A separator follows the none entry only when more entries come after it, so the
            ' string never ends in a semicolon.
            If m_listDevicesIDsNames.Count > 0 Then
                str.Append(LANG_KEY_NONE & ":0;")
            Else
                str.Append(LANG_KEY_NONE & ":0")
            End If

            For i As Integer = 1 To m_listDevicesIDsNames.Count
                Dim currentDeviceID As Integer = m_listDevicesIDsNames(i - 1).Key
                Dim currentKeyName As String = m_listDevicesIDsNames(i - 1).Value
                ' These five IDs get fixed key names in place of the names stored in the list.
                If currentDeviceID = 11 Then
                    currentKeyName = "DeviceGroup_Vent"
                End If
                If currentDeviceID = 13 Then
                    currentKeyName = "DeviceGroup_TunnelCurtain"
                End If
                If currentDeviceID = 15 Then
                    currentKeyName = "DeviceGroup_Curtin"
                End If
                If currentDeviceID = 17 Then
                    currentKeyName = "DeviceGroup_ZoneInletOpen"
                End If
                If currentDeviceID = 45 Then
                    currentKeyName = "DeviceGroup_FloorHeat"
                End If
                If i <> m_listDevicesIDsNames.Count Then
                    str.Append(currentKeyName & ":" & currentDeviceID & ";")
                Else
                    str.Append(currentKeyName & ":" & currentDeviceID)
                End If
            Next
            ComboList = str.ToString()
            Return True
        Catch ex As Exception
            WriteErrorToFile("AnalogOutput", "BuildCombo", 0, 0, ex.Message, 0, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Writes DeviceID, ChannelNumber, minimum and maximum volts of every channel that has a device
    ''' into conv_buf, in that field order, with i starting at 1 as the position passed to each
    ''' conversion. Channels whose ID is 0 or NONE_DEVICE_ID are skipped entirely, so the buffer
    ''' holds only assigned channels.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Dim i As Integer
        Dim intDeviceNum As Integer
        Dim intChannelNum As Integer
        Dim io As DeviceIOType
        Dim d As String
        Dim groupID As Integer
        i = 1
        WriteLoggerFile("Platinum Pro/Install/AnalogOut", "CopyDataForTransmit", m_intControllerID, m_intTableCommandID, "Update Analog Device.", 0, True, False, "", False, True)
        ' Indexes the list up to TotalAnalogOutputChannels - 1, so the list must already hold that
        ' many entries from UpdateStruct or the indexer throws.
        For l As Integer = 0 To m_objConfigurator.TotalAnalogOutputChannels - 1

            m_structAnalogOutDataForTransmit = m_listObjAnalogOutDataForTransmit(l)

            If (m_structAnalogOutDataForTransmit.DeviceID <> 0) And
                (m_structAnalogOutDataForTransmit.DeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID) Then

                ' The group name, group ID, device number and IO type gathered here only feed the
                ' log message.
                d = m_objDevicesGroupsManager.GroupKeyName(m_structAnalogOutDataForTransmit.DeviceID)
                groupID = m_objDevicesGroupsManager.GetGroupID(d, TypeOfIO.OUTPUTS)
                intDeviceNum = m_objDevicesGroupsManager.DeviceNumber(m_structAnalogOutDataForTransmit.DeviceID)
                intChannelNum = m_structAnalogOutDataForTransmit.ChannelNumber
                io = m_objDevicesGroupsManager.GroupIOType(m_structAnalogOutDataForTransmit.DeviceID)


                ElementConverterA(conv_buf, m_structAnalogOutDataForTransmit.DeviceID, DataDirection.OBJECT_TO_BUFFER, i)
                ElementConverterA(conv_buf, m_structAnalogOutDataForTransmit.ChannelNumber, DataDirection.OBJECT_TO_BUFFER, i)

                Dim LogMsg As String = $"[Channel: {intChannelNum}] , [Group: Name-{d} ID-{groupID}] , [Device Number:{intDeviceNum}] , [IO Type:{io}]"


                ElementConverterA(conv_buf, m_structAnalogOutDataForTransmit.MinimumVolt_Out, DataDirection.OBJECT_TO_BUFFER, i)
                ElementConverterA(conv_buf, m_structAnalogOutDataForTransmit.MaximumVolt_Out, DataDirection.OBJECT_TO_BUFFER, i)
                WriteLoggerFile("Platinum Pro/Install/AnalogOut", "CopyDataForTransmit", m_intControllerID, m_intTableCommandID, "Update Analog Device: " & LogMsg, 0)

            End If
        Next

        ' Refreshes the cached table so a later display shows the transmitted assignments.
        UpdateTempDT()

    End Sub

    ''' <summary>
    ''' For each assigned channel, writes the group ID into column 1 of the matching row of
    ''' m_dtTempForCancel and the device number plus one into column 2, both read back from a
    ''' DeviceID value after its DeviceID is set. Columns 3 and 4 get the volts from the
    ''' configurator rather than from the list. m_dtTempForCancel must already exist.
    ''' </summary>
    Public Sub UpdateTempDT()
        Dim ObjDevIDAndName As DeviceID
        For i = 0 To m_objConfigurator.TotalAnalogOutputChannels - 1

            m_structAnalogOutDataForTransmit = m_listObjAnalogOutDataForTransmit(i)

            If (m_structAnalogOutDataForTransmit.DeviceID <> 0) And
                (m_structAnalogOutDataForTransmit.DeviceID <> m_objDevicesGroupsManager.NONE_DEVICE_ID) Then

                ObjDevIDAndName.DeviceID = m_structAnalogOutDataForTransmit.DeviceID

                m_dtTempForCancel.AsEnumerable(i).Item(1) = ObjDevIDAndName.GroupID
                m_dtTempForCancel.AsEnumerable(i).Item(2) = ObjDevIDAndName.DeviceNumber + 1
                Dim minVOlt As Single = m_objConfigurator.DeviceSpecailDataValue _
                      (i + 1, ControllerConfiguration.clsControllerConfiguratorManager.DeviceSpecailData.MIN_VOLT_OUT)
                Dim maxVolt As Single = m_objConfigurator.DeviceSpecailDataValue _
                        (i + 1, ControllerConfiguration.clsControllerConfiguratorManager.DeviceSpecailData.MAX_VOLT_OUT)
                ' A stored maximum of 0 shows as "10.0"; a minimum of 2.5 shows as "2.5" with the
                ' N1 format.
                If maxVolt = 0 Then maxVolt = 10.0
                m_dtTempForCancel.AsEnumerable(i).Item(3) = minVOlt.ToString("N1")
                m_dtTempForCancel.AsEnumerable(i).Item(4) = maxVolt.ToString("N1")
            End If
        Next
    End Sub

    ''' <summary>
    ''' An InvalidOperationException from the base setup is ignored when there are no cards of
    ''' GenericsCardKind and rethrown otherwise.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        Try
            MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Catch ex As InvalidOperationException
            If m_objConfigurator.TotalCards(GenericsCardKind) = 0 Then
                Return
            Else
                Throw ex
            End If
        End Try
    End Sub

    ''' <summary>
    ''' fills the table and adds the minimum and maximum volt of each channel
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <param name="SelectedLanguage"></param>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        ' Update the devices in the help table
        UpdateDevices()
        ' Without a helper there is no channel-to-device mapping, so the grid is left untouched.
        If m_objHelper Is Nothing Then
            Return
        End If

        ' Only the first call builds the grid. Later calls reuse the cached table, so values
        ' written there by UpdateTempDT are what is shown.
        If m_dtTempForCancel Is Nothing Then
            Dim intCurrentDeviceID As Integer
            FillCommonData(dg_table)

            Dim minVOlt As Single
            Dim maxVolt As Single

            For i As Int16 = 0 To m_intTableTotalRows - 1
                minVOlt = CSng(m_objConfigurator.DeviceSpecailDataValue _
                                  (i + 1, ControllerConfiguration.clsControllerConfiguratorManager.DeviceSpecailData.MIN_VOLT_OUT))
                maxVolt = CSng(m_objConfigurator.DeviceSpecailDataValue _
                                   (i + 1, ControllerConfiguration.clsControllerConfiguratorManager.DeviceSpecailData.MAX_VOLT_OUT))
                intCurrentDeviceID = CInt(m_objHelper.SelectedDeviceIDByChannel(i + 1))
                ' The maximum defaults to 10.0 only for channels with no device: device 0 with a
                ' stored maximum of 0 shows "10.0", while device 5 with 0 shows "0.0".
                If (intCurrentDeviceID = 0) AndAlso (maxVolt = 0) Then maxVolt = 10.0

                dg_table.AddData(minVOlt.ToString("N1"), i, MIN_VALUE_COLUMM)
                dg_table.AddData(maxVolt.ToString("N1"), i, MAX_VALUE_COLUMM)
            Next

            m_dtTempForCancel = New DataTable
            ' The copy becomes the snapshot that later calls return, and the empty table created
            ' on the line above is discarded.
            m_dtTempForCancel = dg_table.TheDataTable.Copy

            ' The help array and change tracker start from the filled grid, so CheckValidation can
            ' roll cells back to these values.
            MyBase.UpdateHelpArray(dg_table)
            UpdateChangesMonitorTracker(dg_table)
        Else

            dg_table.TheDataTable = m_dtTempForCancel
        End If

    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        MyBase.SetRowsAndColsNum()
        ' Adds the two volt columns, indexes 3 and 4, after the base class columns.
        m_intTableTotalColumns += 2
    End Sub

    ''' <summary>
    ''' Rebuilds the list from scratch: channel i (1-based) reads grid row i - 1 and gets
    ''' ChannelNumber i - 1, so channel 1 is row 0 with ChannelNumber 0. CSng throws if a volt cell
    ''' is not numeric.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_listObjAnalogOutDataForTransmit.Clear()

        For i As Integer = 1 To m_objConfigurator.TotalAnalogOutputChannels
            m_structAnalogOutDataForTransmit = New structAnalogOutDataForTransmit

            m_intChannelNumber = i

            ' structured table
            m_structAnalogOutDataForTransmit.ChannelNumber = (m_intChannelNumber - 1)
            m_structAnalogOutDataForTransmit.DeviceID = m_objHelper.SelectedDeviceIDByChannel(m_intChannelNumber)
            m_structAnalogOutDataForTransmit.MinimumVolt_Out = CSng(dg_table.Item(m_intChannelNumber - 1, 3))
            m_structAnalogOutDataForTransmit.MaximumVolt_Out = CSng(dg_table.Item(m_intChannelNumber - 1, 4))

            m_listObjAnalogOutDataForTransmit.Add(m_structAnalogOutDataForTransmit)
        Next
    End Sub

    ''' <summary>
    ''' Columns 3 and up get a fixed range of 0 to 10. Columns 0 to 2 take the object the base class
    ''' returns in place of the reset one.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject


        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' Columns from 3 up get the range 0 to 10; columns up to 2 use the base class ranges.
        If col_num >= MIN_VALUE_COLUMM Then
            m_objNumricMinMaxValue.MinValue = 0
            m_objNumricMinMaxValue.MaxValue = 10
            Return m_objNumricMinMaxValue
        ElseIf col_num <= 2 Then
            m_objNumricMinMaxValue = MyBase.GetMinMaxValue(row_num, col_num, dt_table, UserUnitSettings)
        End If


        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Validates against a copy of the table taken before the change. For the volt columns, a bad
    ''' entry restores the cell from help_array, and an accepted entry updates both help_array and
    ''' the copy. Other columns go to the base class.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0

        'reset the CheckValidationResult object
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.VALID_OK
        m_objCheckValidationResult.ErrorMsg = ""

        If col_num >= MIN_VALUE_COLUMM Then
            ' Validate that the user input only number
            If MyBase.CheckDefaultValidation(value) <> CheckValidErrorCodes.VALID_OK Then
                ' Input that is not numeric is reverted while ErrorCode stays VALID_OK.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult
            End If
            'the minimum and maximum value
            MinValue = 0
            MaxValue = 10

            'validate the minimum and maximum value
            If CheckMinMaxValue(value, MinValue, MaxValue) Then
                help_array(row_num, col_num) = value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            Else
                '-----------------------------------------------------------------------------
                ' wrong value !!!
                ' abort and inform the function that activates CheckValidation.
                '-----------------------------------------------------------------------------
                m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.VALID_WRONG_INPUT
                m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult
            End If
        ElseIf col_num <= 2 Then
            'if we could't find any numric error we will check the basecollect for other errors like list of values
            m_objCheckValidationResult = MyBase.CheckValidation(value, row_num, col_num, TableDataBeforeChange)
        End If

        Return m_objCheckValidationResult
    End Function

    Public Overrides Function TableMenuCanBeDisplay() As String

        ' Gives the message key when there are no virtual analog output cards and an empty string
        ' otherwise.
        TableMenuCanBeDisplay = IIf(m_objConfigurator.TotalCards(ControllerConfiguration.clsControllerConfiguratorManager.eCardkind.VIRTUAL_ANALOG_OUT) = 0, "PP_Message_AnalogOut", String.Empty)


    End Function

#End Region


#Region " structure "


    ''' <summary>
    ''' Field order matches the order CopyDataForTransmit writes into the buffer and the size given
    ''' by Len in the constructor.
    ''' </summary>
    Protected Structure structAnalogOutDataForTransmit

        Dim DeviceID As Integer
        Dim ChannelNumber As Short
        Dim MinimumVolt_Out As Single
        Dim MaximumVolt_Out As Single
    End Structure

#End Region


End Class
