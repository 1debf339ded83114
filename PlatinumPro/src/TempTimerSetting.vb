' Maps a controller table of temperature-driven device settings between its byte form, an
' in-memory list of records and an editable grid. InitializeTable must run first, because it
' counts the records to expect from program setup and the connected relay groups and fixes the
' grid column layout for the memory version. CopyDataForReceive decodes the buffer into
' m_listObjTempTimer and captures the set-temperature on value.
' ConvertDataFromStructureToDataTable shows that list in the grid, and UpdateStruct writes grid
' edits back into the same records before CopyDataForTransmit encodes them. GetMinMaxValue and
' CheckValidation bound and adjust the on and off values per row by each record's DeviceName, and
' the MDT methods add value lists and per-row entries.
Imports DalnoMex
Public Class TempTimerSetting
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds one record per grid row, in buffer order, so list index j is also grid row j in every
    ''' method below.
    ''' </summary>
    Private m_listObjTempTimer As New List(Of TempTimerStruct)
    ''' <summary>
    ''' Scratch record shared by the loops; each loop loads or resets it, fills it, then stores it
    ''' back into the list.
    ''' </summary>
    Private m_ObjTempTimer As TempTimerStruct
    ''' <summary>
    ''' Number of records CopyDataForReceive reads and the grid row count; set only by
    ''' InitializeTable.
    ''' </summary>
    Protected m_intTotalDevicesForRead As Int16
    ''' <summary>
    ''' On value of the SET_TEMPERATURE record from the last receive, used by GetMinMaxValue as the
    ''' upper bound of the on value for Heat and RadiantLow rows.
    ''' </summary>
    Protected Set_Temp_On As Single
    ''' <summary>
    ''' Device names whose rows show their Ooption value in the grid and that PrepareSecondaryMDT
    ''' skips when adding option and mode entries.
    ''' </summary>
    Private m_listStrDevicename As List(Of String)


    Public Sub New()
        ' The base constructor runs before the table's command id and send/read flags are set, so
        ' these values are the ones in effect for this table.
        MyBase.New()
        Me.m_intTableCommandID = 247
        Me.enable_send_to = True
        Me.m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Equals the native sizes of the five fields each record carries: Device (UInt32, 4) plus
        ' Temp_On and Temp_Of (Single, 4 each) plus Mode and Ooption (Byte, 1 each), 4+4+4+1+1 =
        ' 14.
        Me.m_intRecordSize = 14
        ' Starts from one fixed record and adds one more when tunnel ventilation is on, then one
        ' per connected relay in each listed group; for example tunnel on, two StirFan relays,
        ' three TunnelFan relays and one Heat relay on version 16 give 1+1+2+3+1 = 8 records.
        Me.m_intTotalDevicesForRead = 1
        If Me.m_objProgramSetup.TunnelVentilation = YES_NO.YES Then
            Me.m_intTotalDevicesForRead += 1
        End If
        Me.m_intTotalDevicesForRead += Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Relay) + Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Relay) + Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Relay)
        Me.m_intTotalDevicesForRead += Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Heat", TypeOfIO.Relay)
        Me.m_intTotalDevicesForRead += Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("RadiantLow", TypeOfIO.Relay)
        Me.m_intTotalDevicesForRead += Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CoolPad", TypeOfIO.Relay)
        Me.m_intTotalDevicesForRead += Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("Fogger", TypeOfIO.Relay)
        ' From memory version 17 curtain relays and a natural-ventilation record are counted, and
        ' the grid gains a Natural column, pushing Tunnel and Option one place right.
        If Me.MemoryVersion >= 17 Then
            Me.m_intTotalDevicesForRead += Me.m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CurtainOpen", TypeOfIO.Relay)
            If Me.m_objProgramSetup.NaturalVentilation = NaturalVent.Natural Or Me.m_objProgramSetup.NaturalVentilation = NaturalVent.Direct_Natural Then
                Me.m_intTotalDevicesForRead += 1
            End If
            Me.naturalColumnIdx = 5
            Me.tunnelColumnIdx = 6
            Me.optionColumnIdx = 7
        Else
            ' Below version 17 naturalColumnIdx keeps its default of 0; it is read only on paths
            ' guarded by a version-17 check.
            Me.tunnelColumnIdx = 5
            Me.optionColumnIdx = 6
        End If

        ' Rebuilt on every initialization; Heat and RadiantLow are left out of it.
        Me.m_listStrDevicename = New List(Of String)({"StirFan", "TunnelFan", "ExhaustFan", "CoolPad", "Fogger", "CurtainOpen"})

    End Sub

    ''' <summary>
    ''' Values 0 to 7 match the version-17 column layout; CheckValidation uses OFF (3), which equals
    ''' offColumnIdx in both layouts.
    ''' </summary>
    Protected Enum COULMNS_NAME As Integer
        DUMMY
        DEVICE
        ONN
        OFF
        MIN_VENT
        NATURAL
        TUNNEL
        OPTIONN
    End Enum

    ''' <summary>
    ''' The first five column indexes are fixed for every version; the last three are set in
    ''' InitializeTable.
    ''' </summary>
    Private dummyColumnIdx As Integer = 0
    Private deviceColumnIdx As Integer = 1
    Private onColumnIdx As Integer = 2
    Private offColumnIdx As Integer = 3
    Private minventColumnIdx As Integer = 4
    Private naturalColumnIdx As Integer
    Private tunnelColumnIdx As Integer
    Private optionColumnIdx As Integer


    Protected Overrides Sub CopyDataForReceive()
        Dim dwTemp As UInt32
        ' Read offset into conv_buf, starting at 1; the loop never advances it itself, so each
        ' ElementConverterA call is relied on to move it past the field it reads.
        Dim i As Int32 = 1
        Dim j As Int32
        Dim deviceName As String = ""
        Dim group_key_name As String
        Try


            ' Reads exactly the count from InitializeTable, so a buffer with a different number of
            ' records is decoded against that count.
            For j = 0 To Me.m_intTotalDevicesForRead - 1
                ' Resets the record to default values, so booleans start False and both name
                ' strings Nothing for any device name the Select below does not handle.
                Me.m_ObjTempTimer = Nothing
                Utilities.ElementConverterA(Me.conv_buf, dwTemp, DataDirection.Receive, i)
                Me.m_ObjTempTimer.Device = dwTemp
                Utilities.ElementConverterA(Me.conv_buf, Me.m_ObjTempTimer.Temp_On, DataDirection.Receive, i)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_ObjTempTimer.Temp_Of, DataDirection.Receive, i)

                Utilities.ElementConverterA(Me.conv_buf, Me.m_ObjTempTimer.Mode, DataDirection.Receive, i)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_ObjTempTimer.Ooption, DataDirection.Receive, i)

                ' The device codes for the special records depend on memory version: 1 to 10 use
                ' 46 and 48, 11 to 15 use 100 and 102, and any other version, including 16 and up,
                ' also maps 101 to the natural record; every other code is looked up as a device
                ' group key.
                Select Case Me.m_intMemoryVersion
                    Case 1 To 10
                        Select Case dwTemp
                            Case 46
                                deviceName = "SET_TEMPERATURE"
                            Case 48
                                deviceName = "TUNNEL_SETTING"
                            Case Else
                                deviceName = Me.m_objDevicesGroupsManager.GroupKeyName(dwTemp)
                        End Select
                    Case 11 To 15
                        Select Case dwTemp
                            Case 100
                                deviceName = "SET_TEMPERATURE"
                            Case 102
                                deviceName = "TUNNEL_SETTING"
                            Case Else
                                deviceName = Me.m_objDevicesGroupsManager.GroupKeyName(dwTemp)
                        End Select
                    Case Else
                        Select Case dwTemp
                            Case 100
                                deviceName = "SET_TEMPERATURE"
                            Case 101
                                deviceName = "NATURAL_SETTING"
                            Case 102
                                deviceName = "TUNNEL_SETTING"
                            Case Else
                                deviceName = Me.m_objDevicesGroupsManager.GroupKeyName(dwTemp)
                        End Select
                End Select
                ' Prefix that forms the group's language key inside DeviceName_Num.
                group_key_name = "DeviceGroup_" & deviceName

                ' Sets which mode and option cells are editable and builds the display key; for
                ' example parameterized StirFan device 2 gives "LangKey_ParametersOnly_3||*
                ' ||$DeviceGroup_StirFan||2", and a non-parameterized one has a space in place of
                ' the "*".
                Select Case deviceName
                    Case "StirFan", "TunnelFan", "ExhaustFan", "CoolPad", "Fogger"
                        Me.m_ObjTempTimer.CheckBox1 = True
                        Me.m_ObjTempTimer.CheckBox2 = True
                        Me.m_ObjTempTimer.ComboBox = True
                        If Me.m_objDevicesGroupsManager.GroupIOType(dwTemp) = DeviceIOType.Parameterized Then
                            Me.m_ObjTempTimer.DeviceName_Num = $"LangKey_ParametersOnly_3{"||"}* {"||"}${group_key_name}{"||"}{Me.m_objDevicesGroupsManager.DeviceNumber(dwTemp)}"
                        Else
                            Me.m_ObjTempTimer.DeviceName_Num = $"LangKey_ParametersOnly_3{"||"} {"||"}${group_key_name}{"||"}{Me.m_objDevicesGroupsManager.DeviceNumber(dwTemp)}"
                        End If

                        Me.m_ObjTempTimer.DeviceName = deviceName
                    ' Heat and RadiantLow rows have no mode or option cells and always carry the
                    ' "*" marker in their key.
                    Case "Heat", "RadiantLow"
                        Me.m_ObjTempTimer.CheckBox1 = False
                        Me.m_ObjTempTimer.CheckBox2 = False
                        Me.m_ObjTempTimer.ComboBox = False
                        Me.m_ObjTempTimer.DeviceName_Num = $"LangKey_ParametersOnly_3{"||"}* {"||"}${group_key_name}{"||"}{Me.m_objDevicesGroupsManager.DeviceNumber(dwTemp)}"
                        ' For Korean display any "Low " text is removed from the key before it is
                        ' stored.
                        If Me.m_objDevicesGroupsManager.GetLanguageForDisplay = Lang.KOREAN Then
                            If Me.m_ObjTempTimer.DeviceName_Num.Contains("Low") Then
                                Me.m_ObjTempTimer.DeviceName_Num = Replace(Me.m_ObjTempTimer.DeviceName_Num, "Low ", "")
                            End If
                        End If
                        Me.m_ObjTempTimer.DeviceName = deviceName
                    Case "CurtainOpen"
                        ' Before version 17 a CurtainOpen record keeps its reset flags and Nothing
                        ' names, since that layout has no curtain rows.
                        If Me.MemoryVersion < 17 Then
                            Exit Select
                        End If
                        Me.m_ObjTempTimer.CheckBox1 = True
                        Me.m_ObjTempTimer.CheckBox2 = True
                        Me.m_ObjTempTimer.ComboBox = False
                        Me.m_ObjTempTimer.DeviceName_Num = $"LangKey_ParametersOnly_3{"||"}* {"||"}${group_key_name}{"||"}{Me.m_objDevicesGroupsManager.DeviceNumber(dwTemp)}"
                        Me.m_ObjTempTimer.DeviceName = deviceName
                    ' Its on value is kept in Set_Temp_On for the Heat and RadiantLow bounds in
                    ' GetMinMaxValue; its display key is a fixed string that PrepareSecondaryMDT
                    ' matches on.
                    Case "SET_TEMPERATURE"
                        Me.m_ObjTempTimer.CheckBox1 = False
                        Me.m_ObjTempTimer.CheckBox2 = False
                        Me.m_ObjTempTimer.ComboBox = False
                        Me.m_ObjTempTimer.DeviceName = "SET_TEMPERATURE"
                        Me.m_ObjTempTimer.DeviceName_Num = "Set_Temperature"
                        Me.Set_Temp_On = Me.m_ObjTempTimer.Temp_On
                    Case "TUNNEL_SETTING"
                        Me.m_ObjTempTimer.CheckBox1 = False
                        Me.m_ObjTempTimer.CheckBox2 = False
                        Me.m_ObjTempTimer.ComboBox = False
                        Me.m_ObjTempTimer.DeviceName = "TUNNEL_SETTING"
                        Me.m_ObjTempTimer.DeviceName_Num = "TempTimer.TUNNEL_SETTING"
                    Case "NATURAL_SETTING"
                        Me.m_ObjTempTimer.CheckBox1 = False
                        Me.m_ObjTempTimer.CheckBox2 = False
                        Me.m_ObjTempTimer.ComboBox = False
                        Me.m_ObjTempTimer.DeviceName = "NATURAL_SETTING"
                        Me.m_ObjTempTimer.DeviceName_Num = "TempTimer.Natural_SETTING"
                End Select
                ' Records are appended after the existing list entries, in the order the buffer
                ' holds them.
                Me.m_listObjTempTimer.Add(Me.m_ObjTempTimer)
            Next
        Catch ex As Exception
            ' Logs the failure and rethrows, so the caller sees the same exception after the error
            ' file entry.
            Utilities.WriteErrorToFile("TempTimerSetting", "CopyDataForReceive", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            Throw
        End Try
    End Sub


    Protected Overrides Sub CopyDataForTransmit()
        ' Uses the same starting offset and field order as CopyDataForReceive, so a list received
        ' and sent unchanged writes the same bytes back.
        Dim i As Int32 = 1
        Dim j As Int32
        ' Device is carried through an Int32 local before conversion, as the receive path carries
        ' it through a UInt32.
        Dim dwTemp As Int32
        Try

            ' Writes one record per list entry, so the byte count follows the list length and not
            ' m_intTotalDevicesForRead.
            For j = 0 To Me.m_listObjTempTimer.Count - 1
                Me.m_ObjTempTimer = Me.m_listObjTempTimer(j)
                dwTemp = Me.m_ObjTempTimer.Device
                Utilities.ElementConverterA(Me.conv_buf, dwTemp, DataDirection.Send, i)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_ObjTempTimer.Temp_On, DataDirection.Send, i)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_ObjTempTimer.Temp_Of, DataDirection.Send, i)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_ObjTempTimer.Mode, DataDirection.Send, i)
                Utilities.ElementConverterA(Me.conv_buf, Me.m_ObjTempTimer.Ooption, DataDirection.Send, i)

            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("TempTimerSetting", "CopyDataForTransmit", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            Throw
        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Row count comes from the count computed in InitializeTable and column count from the
        ' version, matching the column indexes set there.
        Me.m_intTableTotalRows = Me.m_intTotalDevicesForRead
        If Me.MemoryVersion >= 17 Then
            Me.m_intTableTotalColumns = 8
        Else
            Me.m_intTableTotalColumns = 7
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try

            For i As Int16 = 0 To Me.m_listObjTempTimer.Count - 1
                ' The first column holds the internal device key that the other methods compare
                ' against; the second holds the language key built on receive.
                dg_table(i, dummyColumnIdx) = Me.m_listObjTempTimer(i).DeviceName
                dg_table(i, deviceColumnIdx) = Me.m_listObjTempTimer(i).DeviceName_Num

                dg_table(i, onColumnIdx) = Me.TempToView(Me.m_listObjTempTimer(i).Temp_On, False)
                ' The set-temperature row has only an on value, so its off cell is left blank;
                ' UpdateStruct then stores 0 as its Temp_Of.
                If Me.m_listObjTempTimer(i).DeviceName = "SET_TEMPERATURE" Then
                    dg_table(i, offColumnIdx) = ""
                Else
                    dg_table(i, offColumnIdx) = Me.TempToView(Me.m_listObjTempTimer(i).Temp_Of, False)
                End If
                ' Mode is a bit set: 1 min vent, 2 natural, 4 tunnel; for example Mode 5 shows min
                ' vent 1, natural (5 And 2)/2 = 0 and tunnel (5 And 4)/4 = 1.
                If Me.m_listObjTempTimer(i).CheckBox1 Then
                    dg_table(i, minventColumnIdx) = Me.m_listObjTempTimer(i).Mode And 1
                    If Me.MemoryVersion >= 17 Then
                        dg_table(i, naturalColumnIdx) = (Me.m_listObjTempTimer(i).Mode And 2) / 2
                    End If
                    dg_table(i, tunnelColumnIdx) = (Me.m_listObjTempTimer(i).Mode And 4) / 4
                Else
                    dg_table(i, minventColumnIdx) = ""
                    If Me.MemoryVersion >= 17 Then
                        dg_table(i, naturalColumnIdx) = ""
                    End If
                    dg_table(i, tunnelColumnIdx) = ""
                End If
                ' Option is shown only for rows whose ComboBox flag is set on receive, which are
                ' the five fan, pad and fogger names.
                If Me.m_listObjTempTimer(i).ComboBox Then
                    dg_table(i, optionColumnIdx) = Me.m_listObjTempTimer(i).Ooption
                    If Me.m_listStrDevicename.Contains(Me.m_listObjTempTimer(i).DeviceName) Then
                        dg_table(i, optionColumnIdx) = Me.m_listObjTempTimer(i).Ooption
                    End If
                Else
                    dg_table(i, optionColumnIdx) = ""
                End If
            Next
            ' Refreshes help_array from the grid, which CheckValidation later uses to restore
            ' rejected cells.
            Me.UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("TempTimerSetting", "ConvertDataFromStructureToDataTable", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            Throw
        End Try


    End Sub



    ''' <summary>
    ''' Walks the list by index, so the grid must have at least as many rows as the list and the
    ''' same row order as ConvertDataFromStructureToDataTable produced.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            Dim mode As Byte = 0
            If Me.MemoryVersion >= 17 Then
                For i As Int16 = 0 To Me.m_listObjTempTimer.Count - 1
                    Me.m_ObjTempTimer = Me.m_listObjTempTimer(i)
                    ' The record is taken out and reinserted at the same index after editing,
                    ' because the list holds structure copies and a changed copy must be stored
                    ' back.
                    Me.m_listObjTempTimer.RemoveAt(i)

                    ' Display values are converted back to transmit units; a non-numeric on cell
                    ' makes CSng throw, which is logged and rethrown below.
                    Me.m_ObjTempTimer.Temp_On = Me.TempToTransmit(CSng(dg_table(i, onColumnIdx)))
                    If dg_table(i, offColumnIdx) <> "" Then
                        Me.m_ObjTempTimer.Temp_Of = Me.TempToTransmit(CSng(dg_table(i, offColumnIdx)))
                    Else
                        Me.m_ObjTempTimer.Temp_Of = 0
                    End If
                    mode = 0
                    ' A mode cell counts as set unless it is "False", "" or "0"; for example min
                    ' vent "True", natural "0" and tunnel "1" give mode 1 + 4 = 5.
                    If dg_table(i, minventColumnIdx) <> "False" And dg_table(i, minventColumnIdx) <> "" And dg_table(i, minventColumnIdx) <> "0" Then
                        mode += 1
                    End If
                    If dg_table(i, naturalColumnIdx) <> "False" And dg_table(i, naturalColumnIdx) <> "" And dg_table(i, naturalColumnIdx) <> "0" Then
                        mode += 2
                    End If
                    If dg_table(i, tunnelColumnIdx) <> "False" And dg_table(i, tunnelColumnIdx) <> "" And dg_table(i, tunnelColumnIdx) <> "0" Then
                        mode += 4
                    End If
                    Me.m_ObjTempTimer.Mode = mode
                    ' A blank option cell, as shown for rows without a combo box, is stored as 0.
                    If dg_table(i, optionColumnIdx) <> "" Then
                        Me.m_ObjTempTimer.Ooption = dg_table(i, optionColumnIdx)
                    Else
                        Me.m_ObjTempTimer.Ooption = 0
                    End If
                    Me.m_listObjTempTimer.Insert(i, Me.m_ObjTempTimer)
                Next
            Else
                ' The older layout has no natural column, so only the min vent and tunnel bits are
                ' built, giving Mode 0, 1, 4 or 5.
                For j As Int16 = 0 To Me.m_listObjTempTimer.Count - 1
                    Me.m_ObjTempTimer = Me.m_listObjTempTimer(j)
                    Me.m_listObjTempTimer.RemoveAt(j)

                    Me.m_ObjTempTimer.Temp_On = Me.TempToTransmit(CSng(dg_table(j, onColumnIdx)))
                    If dg_table(j, offColumnIdx).ToString <> "" Then
                        Me.m_ObjTempTimer.Temp_Of = Me.TempToTransmit(CSng(dg_table(j, offColumnIdx)))
                    Else
                        Me.m_ObjTempTimer.Temp_Of = 0
                    End If
                    If dg_table(j, minventColumnIdx) <> "False" And dg_table(j, minventColumnIdx) <> "" And dg_table(j, minventColumnIdx) <> "0" Then
                        If dg_table(j, tunnelColumnIdx) <> "False" And dg_table(j, tunnelColumnIdx) <> "" And dg_table(j, tunnelColumnIdx) <> "0" Then
                            Me.m_ObjTempTimer.Mode = 5
                        Else
                            Me.m_ObjTempTimer.Mode = 1
                        End If
                    Else
                        If dg_table(j, tunnelColumnIdx) <> "False" And dg_table(j, tunnelColumnIdx) <> "" And dg_table(j, tunnelColumnIdx) <> "0" Then
                            Me.m_ObjTempTimer.Mode = 4
                        Else
                            Me.m_ObjTempTimer.Mode = 0
                        End If
                    End If
                    If dg_table(j, optionColumnIdx) <> "" Then
                        Me.m_ObjTempTimer.Ooption = dg_table(j, optionColumnIdx)
                    Else
                        Me.m_ObjTempTimer.Ooption = 0
                    End If

                    Me.m_listObjTempTimer.Insert(j, Me.m_ObjTempTimer)
                Next
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("TempTimerSetting", "UpdateStruct", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Builds the value list for the option field, adding each device group's entry at most once
    ''' and writing the result to both list columns of the row.
    ''' </summary>
    Public Sub FillListOfValues(ByRef row As DataRow)
        Dim lov As New Text.StringBuilder
        Try
            For i As Int16 = 0 To Me.m_listObjTempTimer.Count - 1
                Dim device_key_name As String = Me.m_listObjTempTimer(i).DeviceName
                Select Case device_key_name
                    Case "StirFan", "TunnelFan", "ExhaustFan"
                        ' Skips the entry if it was already added for an earlier fan row; for
                        ' example rows StirFan, Heat, TunnelFan produce one MinVentList entry and
                        ' one TimerList entry.
                        If lov.ToString.Contains("MinVentList") Then
                            Continue For
                        End If
                        lov.AppendFormat("{0}:{1}#{2}#{3}|{4};", "TempTimerSetting_DeviceType", "StirFan", "TunnelFan", "ExhaustFan", "MinVentList")
                    Case "CoolPad", "Fogger", "Heat", "RadiantLow"
                        If lov.ToString.Contains("TimerList") Then
                            Continue For
                        End If
                        lov.AppendFormat("{0}:{1}#{2}#{3}#{4}|{5};", "TempTimerSetting_DeviceType", "CoolPad", "Fogger", "Heat", "RadiantLow", "TimerList")
                    ' The tunnel record and any other name add nothing to the list.
                    Case "TUNNEL_SETTING"
                End Select
            Next
        Catch ex As Exception
            ' Errors are logged but not rethrown, so the row still receives whatever text was
            ' built before the failure.
            Utilities.WriteErrorToFile("TempTimerSetting", "FillListOfValues", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
        End Try
        ' Drops the trailing ";" after the last entry; an empty builder is left as the empty
        ' string.
        If lov.Length > 0 Then
            lov.Remove(lov.Length - 1, 1)
        End If
        row("ListOfValues") = lov.ToString
        row("MobileListOfValues") = lov.ToString
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            ' Value lists are added only to the row for the option field.
            Dim row As DataRow = Me.GetRowMDTByFieldName("TempTimerSetting_Temp_Option")
            Me.FillListOfValues(row)
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("TempTimerSetting", "PrepareMDT", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            ' Failures are logged and reported as False rather than thrown.
            Return False
        End Try
    End Function
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            ' Clears earlier entries first, so each call rebuilds the secondary table from the
            ' current list.
            Me.CleanSecondaryMDTTable()
            For i As Int16 = 0 To Me.m_listObjTempTimer.Count - 1
                ' The set-temperature row, found by its fixed display key, gets separate on and
                ' off entries, both passed True as the last argument.
                If Me.m_listObjTempTimer(i).DeviceName_Num = "Set_Temperature" Then
                    Me.AddRowToSecondaryMDTTable(i, i, String.Empty, String.Empty, String.Empty, "TempTimerSetting_Temp_On", "", "", True)
                End If
                If Me.m_listObjTempTimer(i).DeviceName_Num = "Set_Temperature" Then
                    Me.AddRowToSecondaryMDTTable(i, i, String.Empty, String.Empty, String.Empty, "TempTimerSetting_Temp_Off", "", "", True)
                End If
                ' Rows not in m_listStrDevicename, such as Heat, RadiantLow and the setting rows,
                ' get option, min vent, natural and tunnel entries passed False as the last
                ' argument.
                If Not Me.m_listStrDevicename.Contains(Me.m_listObjTempTimer(i).DeviceName) Then
                    Me.AddRowToSecondaryMDTTable(i, i, String.Empty, String.Empty, String.Empty, "TempTimerSetting_Temp_Option", "", "", False)
                    Me.AddRowToSecondaryMDTTable(i, i, String.Empty, String.Empty, String.Empty, "TempTimerSetting_Temp_MinVent", "", "", False)
                    Me.AddRowToSecondaryMDTTable(i, i, String.Empty, String.Empty, String.Empty, "TempTimerSetting_Temp_Natural", "", "", False)
                    Me.AddRowToSecondaryMDTTable(i, i, String.Empty, String.Empty, String.Empty, "TempTimerSetting_Temp_Tunnel", "", "", False)
                End If
            Next
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("TempTimerSetting", "PrepareSecondaryMDT", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns bounds in display units for one cell, keyed by the row's DeviceName from the list;
    ''' columns and devices not matched leave both bounds at 0 and the message empty.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        ' Minimum gap between on and off, converted to display units; later bounds subtract or add
        ' it to the row's current on value.
        Dim minTimeOn As Object = Me.DiffToView(30 / 100.0)
        Me.m_objNumricMinMaxValue.MaxValue = 0
        Me.m_objNumricMinMaxValue.MinValue = 0
        Me.m_objNumricMinMaxValue.Message = ""

        ' The copy becomes the shared validation result table, which SortTempAndTimerSettingsTable
        ' then works on.
        Me.m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy()
        Me.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.ValidationOk
        Me.m_objCheckValidationResult.ErrorMsg = ""

        Dim tempstring As String
        tempstring = CStr(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0)).Split("."c)(0)
        Dim device_key_name As String = Me.m_listObjTempTimer(row_num).DeviceName
        Select Case device_key_name
            ' Here off must stay below on; for example with on 25 and a gap of 0.3 in display
            ' units the off maximum is 24.7.
            Case "StirFan", "TunnelFan", "ExhaustFan", "CoolPad", "Fogger", "CurtainOpen"
                Select Case col_num
                    Case Me.onColumnIdx
                        ' From memory version 25 the on minimum rises from 0.5 to 0.8 before
                        ' conversion to display units.
                        If Me.MemoryVersion >= 25 Then
                            Me.m_objNumricMinMaxValue.MinValue = Me.TempToView(0.8, False)
                        Else
                            Me.m_objNumricMinMaxValue.MinValue = Me.TempToView(0.5, False)
                        End If
                        Me.m_objNumricMinMaxValue.MaxValue = Me.TempToView(50, False)
                    Case Me.offColumnIdx
                        Me.m_objNumricMinMaxValue.MinValue = Me.TempToView(0.5, False)
                        Me.m_objNumricMinMaxValue.MaxValue = Val(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(Me.onColumnIdx)) - minTimeOn
                    Case Else
                End Select
            ' For heating the order is reversed: on is capped at the set-temperature on value and
            ' off must be at least on plus the gap, for example on 20 gives an off minimum of
            ' 20.3.
            Case "Heat", "RadiantLow"
                Select Case col_num
                    Case Me.onColumnIdx
                        If Me.MemoryVersion >= 25 Then
                            Me.m_objNumricMinMaxValue.MinValue = Me.TempToView(0.8, False)
                        Else
                            Me.m_objNumricMinMaxValue.MinValue = Me.TempToView(0.5, False)
                        End If
                        Me.m_objNumricMinMaxValue.MaxValue = Me.TempToView(Me.Set_Temp_On, False)
                    Case Me.offColumnIdx
                        Me.m_objNumricMinMaxValue.MinValue = Val(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(Me.onColumnIdx)) + minTimeOn
                        Me.m_objNumricMinMaxValue.MaxValue = Me.TempToView(50, False)
                    Case Else
                End Select
            ' The setting rows use the same bounds as the fan rows.
            Case "TUNNEL_SETTING", "NATURAL_SETTING"
                Select Case col_num
                    Case Me.onColumnIdx
                        If Me.MemoryVersion >= 25 Then
                            Me.m_objNumricMinMaxValue.MinValue = Me.TempToView(0.8, False)
                        Else
                            Me.m_objNumricMinMaxValue.MinValue = Me.TempToView(0.5, False)
                        End If
                        Me.m_objNumricMinMaxValue.MaxValue = Me.TempToView(50, False)
                    Case Me.offColumnIdx
                        Me.m_objNumricMinMaxValue.MinValue = Me.TempToView(0.5, False)
                        Me.m_objNumricMinMaxValue.MaxValue = Val(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(Me.onColumnIdx)) - minTimeOn
                    Case Else
                End Select
        End Select
        Return Me.m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Sorts the table copied in by the last CheckValidation or GetMinMaxValue call by the on
    ''' column, highest first, and stores the sorted copy back into the shared result.
    ''' </summary>
    Public Function SortTempAndTimerSettingsTable() As CheckValidationResult
        Dim dvSorted As New DataView(Me.m_objCheckValidationResult.CheckValidationChanges)
        dvSorted.Sort = "TempTimerSetting_Temp_On DESC"
        Me.m_objCheckValidationResult.CheckValidationChanges = dvSorted.ToTable()
        Return Me.m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Writes the edited value into a copy of the table and into help_array, pushing the row's off
    ''' value so it keeps at least the minimum gap from the new on value.
    ''' </summary>
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim MinOn As Decimal
        Dim MaxOff As Decimal
        Dim minTimeOn As Object = Me.DiffToView(30 / 100.0)
        Me.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        Me.m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.ValidationOk
        Me.m_objCheckValidationResult.ErrorMsg = ""
        ' When the default check does not pass, the unchanged copy is returned without the
        ' per-device adjustments below.
        If Me.CheckDefaultValidation(value) <> CheckValidErrorCodes.ValidationOk Then
            Return Me.m_objCheckValidationResult
        End If
        ' A blank cell in the copy is refilled from help_array, the last accepted value.
        If Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num).ToString = "" Then
            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = Me.help_array(row_num, col_num)
        End If
        ' A negative or non-numeric entry also restores the cell from help_array.
        If Not Utilities.CheckMinus(value) = True Or IsNumeric(value) = False Then
            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = Me.help_array(row_num, col_num)
        End If
        Try
            Dim device_key_name As String = Me.m_listObjTempTimer(row_num).DeviceName
            Select Case device_key_name
                ' For these rows off must stay below on: both values are rounded to one decimal,
                ' and if on minus off is under the gap, off is set to on minus the gap; for
                ' example on "20" with off 19.9 and a gap of 0.3 sets off to 19.7.
                Case "StirFan", "TunnelFan", "ExhaustFan", "CoolPad", "Fogger", "CurtainOpen"
                    If col_num = Me.onColumnIdx Then
                        If Val(value) - Math.Round(Val(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COULMNS_NAME.OFF)), 1, MidpointRounding.AwayFromZero) < Math.Round(Val(minTimeOn), 1, MidpointRounding.AwayFromZero) Then
                            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COULMNS_NAME.OFF) = CDbl(value) - (Math.Round(Val(minTimeOn), 1, MidpointRounding.AwayFromZero))
                            Me.help_array(row_num, COULMNS_NAME.OFF) = value - minTimeOn
                        End If
                    End If
                    Me.help_array(row_num, col_num) = value
                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                ' For heating off must stay above on: if off minus on is under the gap, off
                ' becomes on plus the gap, so on "20" with off 20.1 moves off to 20.3.
                Case "Heat", "RadiantLow"
                    If col_num = Me.onColumnIdx Then
                        If (Math.Round(Val(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COULMNS_NAME.OFF)), 1, MidpointRounding.AwayFromZero) - Val(value)) < Math.Round(Val(minTimeOn), 1, MidpointRounding.AwayFromZero) Then
                            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COULMNS_NAME.OFF) = CDbl(value) + (Math.Round(Val(minTimeOn), 1, MidpointRounding.AwayFromZero))
                        End If
                    End If
                    Me.help_array(row_num, col_num) = value
                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                ' The setting rows adjust off the same way as the fan rows when on changes; every
                ' column's value is then stored.
                Case "TUNNEL_SETTING", "NATURAL_SETTING"
                    Select Case col_num
                        Case Me.onColumnIdx
                            If Val(value) - (Math.Round(Val(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COULMNS_NAME.OFF)), 1, MidpointRounding.AwayFromZero)) < Math.Round(Val(minTimeOn), 1, MidpointRounding.AwayFromZero) Then

                                Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(COULMNS_NAME.OFF) = CDbl(value) - (Math.Round(Val(minTimeOn), 1, MidpointRounding.AwayFromZero))
                                Me.help_array(row_num, COULMNS_NAME.OFF) = value - minTimeOn
                            End If
                        Case Me.optionColumnIdx
                            Me.help_array(row_num, col_num) = value
                            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                        Case Else
                    End Select
                    Me.help_array(row_num, col_num) = value
                    Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            End Select
        Catch ex As Exception
            ' Exceptions are logged and swallowed; the result built so far is still returned.
            Utilities.WriteErrorToFile("TempTimerSetting", "CheckValidation", Me.m_intControllerID, Me.m_intTableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
        End Try
        Return Me.m_objCheckValidationResult
    End Function




    ''' <summary>
    ''' One decoded record: the five fields sent to and read from the controller, plus the
    ''' editability flags and the two name strings set during receive, which are never transmitted.
    ''' </summary>
    Private Structure TempTimerStruct
        Dim Device As UInt32
        Dim Temp_On As Single
        Dim Temp_Of As Single
        Dim Mode As Byte
        Dim Ooption As Byte
        Dim CheckBox1 As Boolean
        Dim CheckBox2 As Boolean
        Dim ComboBox As Boolean
        Dim DeviceName_Num As String
        Dim DeviceName As String

    End Structure
End Class
