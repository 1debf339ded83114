Imports System.Windows.Forms
Imports DalnoMex

''' <summary>
''' Configuration table that assigns each UNI_IO channel to an exhaust or tunnel fan. Each row has
''' four columns: fan id, fan kind, fan number and fan type.
''' </summary>
Public Class JalberaDrive
    Inherits cPlatinumProTable

#Region "JalberaDriveStruct"
    ''' <summary>
    ''' The field order sets the record length and the order in which each row is read and sent.
    ''' Keep it in step with CopyDataForReceive and CopyDataForTransmit.
    ''' </summary>
    Private Structure JalberaDriveStruct
        Dim FanID As Short
        Dim FanDev As Integer
        Dim FanType As Short
    End Structure
#End Region

#Region "Class Properties"
    Private m_structMDF As JalberaDriveStruct
#End Region

#Region "Public Properties"
    Public ReadOnly Property JalberaDriveList As Object
        Get
            Return m_listStructJalberaDrive
        End Get
    End Property
#End Region
    Protected ReadOnly Property TableStructData As Object
        Get
            Return m_structMDF
        End Get
    End Property
#Region "Class Members"
    ''' <summary>
    ''' Working lists for one CheckValidation call. GetConnectedDevices and
    ''' GetDtJalberaDriveDevices only append to them, and CheckValidation clears them before it
    ''' returns.
    ''' </summary>
    Private m_listStructJalberaDrive As New List(Of JalberaDriveStruct)
    Private m_listConnectedTunnelFans As New List(Of Short)
    Private m_listDtJalberaDriveTunnelFans As New List(Of Short)
    Private m_listDtJalberaDriveExhaustFans As New List(Of Short)
    Private m_listConnectedExhaustFans As New List(Of Short)
    Dim NumberOfTunnelFansConnectedInGroup As Short
    Dim NumberOfExhaustFansConnectedInGroup As Short
#End Region

    Sub New()
        MyBase.New()
        m_intTableCommandID = 257
        ' The row count comes from the controller configuration rather than a fixed size. See
        ' CopyDataForReceive.
        m_boolReadTableSizeFromController = True

        'Calculate each structure length
        m_intRecordSize = Len(m_structMDF)
    End Sub

    Public Overrides Function TableMenuCanBeDisplay() As String
        Dim ErrorMessage As String = String.Empty

        ' The table can only be shown when a UNI_IO card exists. An empty string means the menu
        ' may be displayed; otherwise the message key is returned.
        If (Not m_objConfigurator.CardExist(CARD_KIND.UNI_IO_CARD)) Then
            ErrorMessage = "COMMON_Message_JalberaDrive"
        End If

        Return ErrorMessage
    End Function
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, _
                                          Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
#Region "Copy Methods"
    Protected Overrides Sub CopyDataForReceive()
        ' byte_num is shared by every row and never reset. The three fields are read one after
        ' another in structure order, row after row.
        Dim byte_num As Integer = 1
        Dim i As Integer

        ' There is one row per channel on the UNI_IO card.
        m_intTableTotalRows = m_objConfigurator.TotalCardChannels(CARD_KIND.UNI_IO_CARD)
        m_listStructJalberaDrive.Clear()
        For i = 0 To m_intTableTotalRows - 1
            'Getting the fan id
            m_structMDF = New JalberaDriveStruct()
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanID, DataDirection.FromControllerToPC, byte_num)
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanDev, DataDirection.FromControllerToPC, byte_num)
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanType, DataDirection.FromControllerToPC, byte_num)
            m_listStructJalberaDrive.Add(m_structMDF)
        Next
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        Dim byte_num As Integer = 1
        Dim i As Integer
        ' Rows go out in list order with the same field order as CopyDataForReceive. The list must
        ' hold at least m_intTableTotalRows entries.
        For i = 0 To m_intTableTotalRows - 1
            m_structMDF = m_listStructJalberaDrive(i)
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanID, DataDirection.FromPCToController, byte_num)
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanDev, DataDirection.FromPCToController, byte_num)
            Utilities.ElementConverterA(conv_buf, m_structMDF.FanType, DataDirection.FromPCToController, byte_num)
        Next
    End Sub

#Region "Set Rows and Cols - Abstract Methods"
    Public Overrides Sub SetRowsAndColsNum()
        'Set No of Cols
        m_intTableTotalColumns = 4
    End Sub
#End Region
#Region "Convert Data"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, _
                                                             ByVal SelectedLanguage As Lang)
        Dim i As Integer
        Dim device_name As String

        For i = 0 To m_intTableTotalRows - 1
            m_structMDF = m_listStructJalberaDrive(i)
            'Display the Fan Id
            dg_table.AddData(m_structMDF.FanID, i, 0)

            'Display Fan Type And Fan Num
            If m_structMDF.FanDev <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                ' Only the "ExhaustFan" and "TunnelFan" group names set the kind column. Any other
                ' group name leaves column 1 unset for this row.
                device_name = m_objDevicesGroupsManager.GroupNameForDisplay(CType(m_structMDF.FanDev, UInteger))
                Select Case device_name
                    Case "ExhaustFan"
                        dg_table.AddData(JalberaDriveDevice.ExhaustFan, i, 1) 'munter drive
                    Case "TunnelFan"
                        dg_table.AddData(JalberaDriveDevice.TunnelFan, i, 1) 'munter drive
                End Select
                dg_table.AddData(m_objDevicesGroupsManager.DeviceNumber(m_structMDF.FanDev), i, 2) 'device
            Else
                ' NONE_DEVICE_ID is shown as 0 in both the kind and the number column.
                dg_table.AddData(0, i, 1) ' not in use
                dg_table.AddData(0, i, 2) ' not in use
            End If

            dg_table.AddData(m_structMDF.FanType, i, 3)

        Next
        Me.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
                                      Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer
        Dim device_id As DeviceID

        For i = 0 To m_intTableTotalRows - 1
            m_structMDF = m_listStructJalberaDrive(i)
            device_id.DeviceID = m_structMDF.FanDev
            ' The list holds structures, so the indexer returns a copy. The row is removed here
            ' and the changed copy is inserted back at the same index, which keeps the row order.
            m_listStructJalberaDrive.RemoveAt(i)

            ' Kind 0 means not in use. The device is cleared and the fan type is reset to 0.
            If Convert.ToInt32(dg_table.Item(i, 1)) = 0 Then 'fan device not exist
                m_structMDF.FanDev = m_objDevicesGroupsManager.NONE_DEVICE_ID
                m_structMDF.FanType = 0
            Else
                ' The kind is read from the copy that the last GetMinMaxValue or CheckValidation
                ' call kept, not from dg_table.
                Dim fan_kind As JalberaDriveDevice = CType(Convert.ToInt32(m_objCheckValidationResult.CheckValidationChanges.Rows(i).Item(1)), JalberaDriveDevice)
                device_id.GroupID = CType(m_objDevicesGroupsManager.GetGroupID(fan_kind.ToString, TypeOfIO.Output), Byte)

                ' The grid shows fan numbers from 1, and the stored number is one lower. For
                ' example, 3 in the grid is stored as 2.
                device_id.DeviceNumber = CShort(dg_table.Item(i, 2) - 1)
                m_structMDF.FanDev = device_id.DeviceID
                m_structMDF.FanType = CType(dg_table.Item(i, 3), Byte)
            End If
            m_listStructJalberaDrive.Insert(i, m_structMDF)
        Next
    End Sub
#End Region
#End Region

#Region "Check Validation"

    ''' <summary>
    ''' Call this only with empty lists. Each call adds the connected fan numbers again.
    ''' </summary>
    Protected Sub GetConnectedDevices()
        Dim i As Integer

        'All tunnel fans that was configured using the Iomanager
        NumberOfTunnelFansConnectedInGroup = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Output)
        NumberOfExhaustFansConnectedInGroup = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output)

        'Set the list with all the tunnel fans that was define and connected in the IO_manager
        For i = 0 To NumberOfTunnelFansConnectedInGroup - 1  'Get the list of all tunnel fan that is connected
            m_listConnectedTunnelFans.Add(m_objDevicesGroupsManager.ConnectedDeviceNumber("TunnelFan", i))
        Next

        'Set the list with all the exhaust fans that was define and connected in the IO_manager
        For i = 0 To NumberOfExhaustFansConnectedInGroup - 1 'Get the list of all EXHAUST fan that is connected
            m_listConnectedExhaustFans.Add(m_objDevicesGroupsManager.ConnectedDeviceNumber("ExhaustFan", i))
        Next
    End Sub

    ''' <summary>
    ''' Collects the fan numbers already used by every row except row_num, so a row is never counted
    ''' as clashing with itself. Kinds are compared as text.
    ''' </summary>
    Protected Sub GetDtJalberaDriveDevices(ByVal row_num As Integer, ByRef dg_table As DataTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            'Check if the row contains priority.. 
            If Convert.ToString(dg_table.Rows(i).Item(1)) = CInt(JalberaDriveDevice.TunnelFan).ToString() AndAlso i <> row_num Then 'Jalbera drive is a value from Munterdrive ENUM
                m_listDtJalberaDriveTunnelFans.Add(CShort(dg_table.Rows(i).Item(2)))
            ElseIf Convert.ToString(dg_table.Rows(i).Item(1)) = CInt(JalberaDriveDevice.ExhaustFan).ToString() AndAlso i <> row_num Then 'Jalbera drive is a value from Munterdrive ENUM
                m_listDtJalberaDriveExhaustFans.Add(CShort(dg_table.Rows(i).Item(2)))
            End If
        Next
    End Sub

    ''' <summary>
    ''' Only column 2 gets a range. All other columns keep the 0..0 default.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, _
                                             ByVal col_num As Integer, _
                                             ByVal dt_table As DataTable, _
                                             ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        'Set Default Value
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' The copy is kept so that UpdateStruct can read the row kinds from it later.
        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""

        ' Platinum2000 allows up to 20 fans of each list. Other models allow 30 in
        ' max_exhaust_fans_list.
        Dim selected_equiment_type As JalberaDriveDevice = CType(Convert.ToInt32(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1)), JalberaDriveDevice)

        'The max value it the number of machinues kinds
        Dim max_tunnel_fans_list As Short = 20
        Dim max_exhaust_fans_list As Short
        If m_enumPlatinumType = DalnoMex.PlatinumType.Platinum2000 Then
            max_exhaust_fans_list = 20
        Else
            max_exhaust_fans_list = 30
        End If

        ' For column 2, exhaust rows get 1..20 and tunnel rows get 1..max_exhaust_fans_list.
        ' NotInUse rows get 0..0.
        Select Case col_num
            Case 2 ' device column 
                Select Case selected_equiment_type
                    Case JalberaDriveDevice.NotInUse
                        m_objNumricMinMaxValue.MaxValue = 0
                    Case JalberaDriveDevice.ExhaustFan
                        m_objNumricMinMaxValue.MaxValue = max_tunnel_fans_list
                        m_objNumricMinMaxValue.MinValue = 1
                    Case JalberaDriveDevice.TunnelFan
                        m_objNumricMinMaxValue.MaxValue = max_exhaust_fans_list
                        m_objNumricMinMaxValue.MinValue = 1
                End Select
        End Select
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String, _
                                              ByVal row_num As Integer, _
                                              ByVal col_num As Integer, _
                                              ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim DefaultValidation As CheckValidErrorCodes


        'Set default value for return value m_objCheckValidationResult
        'Get Default Result - copy the table, default error code and update no error
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""

        Dim selected_equiment_type As JalberaDriveDevice = CType(Convert.ToInt32(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1)), JalberaDriveDevice) 'first column

        'Set Local Default Value
        Dim Num_Of_Valid_Devices As Short = 0
        Dim max_tunnel_fans_list As Short = 20
        Dim max_exhaust_fans_list As Short

        If m_enumPlatinumType = DalnoMex.PlatinumType.Platinum2000 Then
            max_exhaust_fans_list = 20
        Else
            max_exhaust_fans_list = 30
        End If
        Dim i As Integer

        'Check Default Validation i.e. Entry Value is a legal value ""
        DefaultValidation = CheckDefaultValidation(value)
        If DefaultValidation <> CheckValidErrorCodes.NoError Then
            ' The result still holds the unchanged copy of the table, so nothing is applied.
            Return m_objCheckValidationResult
        End If

        ' Both the connected fans and the fans used by other rows must be loaded before any column
        ' check.
        GetConnectedDevices() 'all devices from config(configure) and connected
        GetDtJalberaDriveDevices(row_num, TableDataBeforeChange)

        'Check the input value For each Cell according to business rules
        Select Case col_num
            Case 1 'Check if he select Tunnel fan or exhaust fan..
                Select Case CType(Convert.ToInt32(value), JalberaDriveDevice)
                    Case JalberaDriveDevice.ExhaustFan
                        'check in there are max exhust fan allowed
                        If NumberOfExhaustFansConnectedInGroup < max_tunnel_fans_list Then
                            ' Picks the lowest fan number from 1 up that is neither connected on
                            ' the hardware nor used by another row, and puts it in the number
                            ' column. List.Find returns 0 when nothing matches, so 0 stands for
                            ' "absent" and the search cannot start at 0.
                            For i = 1 To max_tunnel_fans_list
                                Dim fan As Integer = i

                                'Get the device from type fan that is on the HW
                                Dim res As Short = m_listConnectedExhaustFans.Find(Function(x) x = fan)
                                'Get the device type fans that is in the munter drive struct
                                Dim res_dt As Short = m_listDtJalberaDriveExhaustFans.Find(Function(x) x = fan)

                                'There is no device and it not exist at the DT
                                If res = 0 AndAlso res_dt = 0 Then 'there is no device
                                    ' help_array is updated together with the table so both show
                                    ' the same fan number.
                                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + 1) = fan
                                    help_array(row_num, (col_num + 1)) = fan
                                    Exit For
                                End If
                            Next
                        End If

                        'Select the requested value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    ' The search only runs when fewer fans are connected than the limit. Otherwise
                    ' the number column keeps its earlier value.
                    Case JalberaDriveDevice.TunnelFan
                        'in Platinum 2000, there is a device.. In Platinum p the number of devices are from the HW
                        If NumberOfTunnelFansConnectedInGroup < max_exhaust_fans_list Then
                            ' Same lowest-free-number search as for exhaust fans, but over the
                            ' tunnel lists and up to max_exhaust_fans_list.
                            For i = 1 To max_exhaust_fans_list
                                Dim fan As Integer = i

                                'Get the device from type fan that is on the HW
                                Dim res As Short = m_listConnectedTunnelFans.Find(Function(x) x = fan)
                                'Get the device type fans that is in the munter drive struct
                                Dim res_dt As Short = m_listDtJalberaDriveTunnelFans.Find(Function(x) x = fan)

                                'There is no device and it not exist at the DT
                                If res = 0 AndAlso res_dt = 0 Then 'there is no device
                                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + 1) = fan
                                    help_array(row_num, (col_num + 1)) = fan
                                    Exit For
                                End If
                            Next
                        End If

                        'Select the requested value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    Case JalberaDriveDevice.NotInUse
                        ' A row that is not in use holds fan number 0.
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num + 1) = 0
                        'Select the requested value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                End Select

            ' A typed fan number is accepted only when it is neither connected on the hardware nor
            ' used by another row of the same kind. Otherwise the cell keeps its earlier value.
            Case 2 ' Fan address
                Select Case selected_equiment_type
                    Case JalberaDriveDevice.ExhaustFan
                        'Get the device from type fan that is on the HW
                        Dim res As Short = m_listConnectedExhaustFans.Find(Function(x) x = value)
                        'Get the device type fans that is in the munter drive struct
                        Dim res_dt As Short = m_listDtJalberaDriveExhaustFans.Find(Function(x) x = value)

                        If res = 0 AndAlso res_dt = 0 Then
                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                            help_array(row_num, col_num) = value
                        End If
                    Case JalberaDriveDevice.TunnelFan
                        'Get the device from type fan that is on the HW
                        Dim res As Short = m_listConnectedTunnelFans.Find(Function(x) x = value)
                        'Get the device type fans that is in the munter drive struct
                        Dim res_dt As Short = m_listDtJalberaDriveTunnelFans.Find(Function(x) x = value)

                        If res = 0 AndAlso res_dt = 0 Then 'no device
                            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                            help_array(row_num, col_num) = value
                        End If
                End Select
            ' The fan type is taken as entered, with no check beyond CheckDefaultValidation.
            Case 3 ' fan device
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        End Select

        ' The lists are cleared so the next call does not add to stale entries. The early return
        ' above skips this step, but the lists are still empty at that point.
        m_listConnectedTunnelFans.Clear()
        m_listDtJalberaDriveTunnelFans.Clear()
        m_listDtJalberaDriveExhaustFans.Clear()
        m_listConnectedExhaustFans.Clear()

        Return m_objCheckValidationResult
    End Function
#End Region

End Class
