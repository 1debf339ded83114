' Manages the curtain and vent setup table. Each row ties a master opening device to an optional
' potentiometer number, mOpenTime and mCloseTime. Later table versions add mWindDir and then
' StopFan. CopyData moves rows between conv_buf and m_listStructCurtainSetup, using the row class
' that InitializeTable picked for Table_Version. ConvertDataFromStructureToDataTable then writes
' that list into the grid, and UpdateStruct reads edited cells back into the same row objects.
' CopyData also snapshots the selected and free potentiometer numbers; the grid conversion
' restores them and CheckValidation updates them as numbers are assigned or released.
' InitializeTable must run before a WindowsToDevice copy because it empties the list that the copy
' appends to.
Imports DalnoMex

Public Class CurtainSetup
    Inherits ConnectDeviceToDeviceTableBaseClass

    ''' <summary>
    ''' Working row object of whichever row class matches Table_Version. Every copy, convert and
    ''' update loop overwrites it row by row, so it carries nothing between calls beyond the last
    ''' row touched. It is declared as Object, so version 2 and 3 members are reached through casts
    ''' or late binding.
    ''' </summary>
    Protected m_structCurtainSetup As Object
    ''' <summary>
    ''' One entry per table row, in row order. The list index is the grid row index used by every
    ''' loop below. Entries may be version 2 or 3 instances, since both derive from
    ''' structCurtainSetup.
    ''' </summary>
    Private m_listStructCurtainSetup As New List(Of structCurtainSetup)

#Region "Table columns numbers"
    ''' <summary>
    ''' Grid column indices for the value columns. Columns 0 to 2 hold the master device text, the
    ''' slave flag and the slave number, written by AddChanelDataToTable. On Platinum_RV1 at version
    ''' 3, StopFan goes to column 5 instead of column 6.
    ''' </summary>
    Private Const TIME_OPEN_COLUMN As Byte = 3
    Private Const TIME_CLOSE_COLUMN As Byte = 4
    Private Const WIN_DIR_COLUMN As Byte = 5
    Private Const STOPFAN As Byte = 6

#End Region

    ''' <summary>
    ''' Sets the controller command for this table and names potentiometer cards as the slave
    ''' devices. It also lists the master groups whose outputs can fill the rows, and has the row
    ''' count read from the controller rather than fixed.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 54
        m_enumSlaveDeviceCardKind = CARD_KIND.Potentiometer
        m_strSlaveDeviceGroupName = "Potentiometer"
        m_listStrMasterDevicesGroups.AddRange(New String() {
                                              "InletOpen",
                                              "TunnelOpen",
                                              "CurtainOpen",
                                              "AtticOpen",
                                              "ZoneInletOpen"
                                              })
        m_boolReadTableSizeFromController = True
    End Sub


    ''' <summary>
    ''' Returns an empty string when the table may open, and otherwise a language key explaining why
    ''' not. m_boolVentAndCurtainTableCanOpen is set True only on the open paths. Candidate master
    ''' groups come from program setup and controller type, and the table opens as soon as any one
    ''' of them has a connected output.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        Dim strReturnKey As String = String.Empty
        Dim AvailableDevices As New List(Of String)
        Dim boolCheckTunnelCurtainOpen As Boolean = False

        m_boolVentAndCurtainTableCanOpen = False

        ' Minimum ventilation adds two candidate groups and tunnel ventilation adds one.
        ' CurtainOpen is a candidate only when one of its outputs is connected, and ZoneInletOpen
        ' only on Azure_X11 and Sapphire_X5.
        If m_objProgramSetup.MinimumVentilation = YES_NO.YES Then
            AvailableDevices.AddRange(New String() {"InletOpen", "AtticOpen"})
        End If

        If m_objProgramSetup.TunnelVentilation = YES_NO.YES Then
            AvailableDevices.AddRange(New String() {"TunnelOpen"})
        End If
        If m_objDevicesGroupsManager. _
                AtLeastOneDeviceInGroupIsConnected("CurtainOpen", TypeOfIO.Output) Then
            AvailableDevices.AddRange(New String() {"CurtainOpen"})
        End If
        If m_enumPlatinumType = ControllerType.Azure_X11 Or m_enumPlatinumType = ControllerType.Sapphire_X5 Then
            AvailableDevices.Add("ZoneInletOpen")
        End If
        ' With no candidates, the vent-mode key is returned only for no side vent or a side vent
        ' shared with the inlet. Any other side vent setting returns an empty string, the same
        ' value as the open path, while the flag stays False.
        If AvailableDevices.Count = 0 Then
            If m_objProgramSetup.SideVentSelection = SIDE_VENT.NO_SIDE_VENT Or
                m_objProgramSetup.SideVentSelection = SIDE_VENT.SIDE_VENT_COMMON_WITH_INLET Then
                strReturnKey = "LangKey_VentModeNotDefine"
            End If
            Return strReturnKey
        End If
        ' Groups are checked in the order they were added above, and the first one with a
        ' connected output ends the search.
        For Each DeviceMasterGroupName As String In AvailableDevices
            If m_objDevicesGroupsManager.IsDeviceConnected(DeviceMasterGroupName, TypeOfIO.Output) Then
                m_boolVentAndCurtainTableCanOpen = True
                Return ""
            End If
        Next
        If m_boolVentAndCurtainTableCanOpen = False Then
            If AvailableDevices.Contains("TunnelCurtainOpen") Then
                m_boolVentAndCurtainTableCanOpen = True
                Return ""
            End If
        End If

        strReturnKey = "LangKey_NoCurtainDeviceDefineLayers"

        If m_boolVentAndCurtainTableCanOpen Then Return strReturnKey
        ' Picks a message from the number of candidate groups. For example, minimum and tunnel
        ' ventilation both on with nothing connected gives three candidates and
        ' LangKey_NoInletDefineMsg. With four, boolCheckTunnelCurtainOpen is still False here, so
        ' LangKey_NoCurtainsDefine is returned. Any other count falls back to
        ' LangKey_NoCurtainDeviceDefineLayers.
        Select Case CShort(AvailableDevices.Count)
            Case 3
                Return "LangKey_NoInletDefineMsg"
            Case 4
                If boolCheckTunnelCurtainOpen Then
                    Return "LangKey_NoTunnelInletDefine"
                Else
                    Return "LangKey_NoCurtainsDefine"
                End If

        End Select
        Return strReturnKey
    End Function
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_strSlaveDeviceGroupDisplayName =
            m_objDevicesGroupsManager.GroupNameForDisplay("Potentiometer", TypeOfIO.Input)
        ' An empty row of the class matching Table_Version is created here only to measure its
        ' size; the stored record size is that size minus one. A version outside 1 to 3 leaves the
        ' previous object in place.
        Select Case Table_Version
            Case 1
                m_structCurtainSetup = New structCurtainSetup
            Case 2
                m_structCurtainSetup = New structCurtainSetup_Ver2
            Case 3
                m_structCurtainSetup = New structCurtainSetup_Ver3
        End Select

        m_intRecordSize = DalnoMex.Utilities.sizeof(m_structCurtainSetup) - 1
        ' Emptying the list lets the next WindowsToDevice copy append rows starting at index 0.
        m_listStructCurtainSetup.Clear()
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The row count must be set before the versioned copy, which loops over
        ' m_intTableTotalRows.
        InitTableTotalRows()
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
            Case 3
                CopyDataVer3(data_direction)
        End Select
        ' Snapshots the selected and free potentiometer numbers after the copy.
        ' ConvertDataFromStructureToDataTable restores the live lists from these snapshots. New
        ' collections are built, so later edits to the live lists do not reach the snapshot.
        m_listintSelecteSelaveDeviceNumbersCopy = New List(Of Short)
        m_listintSelecteSelaveDeviceNumbersCopy.AddRange(m_listintSelecteSelaveDeviceNumbers)
        m_listAvailbleSlaveDevicesNumberCopy = New SortedSet(Of Short)(m_listAvailbleSlaveDevicesNumber)
    End Sub
    ''' <summary>
    ''' A version 1 row is the channel data followed by mOpenTime and mCloseTime, and the call order
    ''' below fixes their order in conv_buf. idx starts at 1 and is shared by every row and field
    ''' call rather than reset per row.
    ''' </summary>
    Protected Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim idx As Integer = 1

        For row As Integer = 0 To m_intTableTotalRows - 1
            ' In the WindowsToDevice direction a fresh row object is filled and appended. In the
            ' other direction the existing list entry is written out, so the list must already
            ' hold m_intTableTotalRows entries.
            If data_direction = DataDirection.WindowsToDevice Then
                m_structCurtainSetup = New structCurtainSetup
            Else
                m_structCurtainSetup = m_listStructCurtainSetup(row)
            End If

            If data_direction = DataDirection.WindowsToDevice Then
                ReadChaneData(m_structCurtainSetup.mStructCurtainData, idx)
            Else
                WriteChaneData(m_structCurtainSetup.mStructCurtainData, idx)
            End If
            ElementConverterA(conv_buf, m_structCurtainSetup.mOpenTime, data_direction, idx)
            ElementConverterA(conv_buf, m_structCurtainSetup.mCloseTime, data_direction, idx)

            If data_direction = DataDirection.WindowsToDevice Then
                m_listStructCurtainSetup.Add(m_structCurtainSetup)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Same layout as version 1, with mWindDir copied after mCloseTime for every row.
    ''' </summary>
    Protected Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim idx As Integer = 1
        For row As Integer = 0 To m_intTableTotalRows - 1
            If data_direction = DataDirection.WindowsToDevice Then
                m_structCurtainSetup = New structCurtainSetup_Ver2
            Else
                m_structCurtainSetup = m_listStructCurtainSetup(row)
            End If

            If data_direction = DataDirection.WindowsToDevice Then
                ReadChaneData(m_structCurtainSetup.mStructCurtainData, idx)
            Else
                WriteChaneData(m_structCurtainSetup.mStructCurtainData, idx)
            End If
            ElementConverterA(conv_buf, m_structCurtainSetup.mOpenTime, data_direction, idx)
            ElementConverterA(conv_buf, m_structCurtainSetup.mCloseTime, data_direction, idx)
            ElementConverterA(conv_buf, CType(m_structCurtainSetup, structCurtainSetup_Ver2).mWindDir, data_direction, idx)

            If data_direction = DataDirection.WindowsToDevice Then
                m_listStructCurtainSetup.Add(m_structCurtainSetup)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same layout as version 2, with StopFan copied last. The cast to structCurtainSetup_Ver2
    ''' works because the version 3 class derives from it.
    ''' </summary>
    Protected Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim idx As Integer = 1
        For row As Integer = 0 To m_intTableTotalRows - 1
            If data_direction = DataDirection.WindowsToDevice Then
                m_structCurtainSetup = New structCurtainSetup_Ver3
            Else
                m_structCurtainSetup = m_listStructCurtainSetup(row)
            End If

            If data_direction = DataDirection.WindowsToDevice Then
                ReadChaneData(m_structCurtainSetup.mStructCurtainData, idx)
            Else
                WriteChaneData(m_structCurtainSetup.mStructCurtainData, idx)
            End If
            ElementConverterA(conv_buf, m_structCurtainSetup.mOpenTime, data_direction, idx)
            ElementConverterA(conv_buf, m_structCurtainSetup.mCloseTime, data_direction, idx)
            ElementConverterA(conv_buf, CType(m_structCurtainSetup, structCurtainSetup_Ver2).mWindDir, data_direction, idx)
            ElementConverterA(conv_buf, CType(m_structCurtainSetup, structCurtainSetup_Ver3).StopFan, data_direction, idx)

            If data_direction = DataDirection.WindowsToDevice Then
                m_listStructCurtainSetup.Add(m_structCurtainSetup)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Adds a CurtainSetup_StopFans secondary metadata row for each row whose master group key
    ''' contains neither TUNNEL nor CURTAIN. For example, an InletOpen row gets one and a
    ''' CurtainOpen row does not. Any exception is logged and returned as False.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            For row As Integer = 0 To m_intTableTotalRows - 1
                m_structCurtainSetup = m_listStructCurtainSetup(row)
                If IsDeviceNotCurtainOrTunnel(m_structCurtainSetup.mStructCurtainData.mStructDatacesChangeData.mMasterDeviceID) Then
                    AddRowToSecondaryMDTTable(row, row, String.Empty, String.Empty, String.Empty, "CurtainSetup_StopFans", "", "", False)
                End If
            Next
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("CurtainSetup", "PrepareSecondaryMDT", m_intControllerID,
                         m_intTableCommandID, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            Return False
        End Try
    End Function
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) _
        As Boolean
        Try
            ' When no potentiometer exists, column 34 of the CurtainSetup_Potentiometer metadata
            ' row is set True. If that row is not found, nothing changes.
            If Me.m_listExistSlaveDevicesNumber.Count = 0 Then
                Dim dr As DataRow =
                        Me.MetadataTable.Select(String.Format("{0}='{1}'", "FieldName",
                            "CurtainSetup_Potentiometer")).FirstOrDefault
                If dr IsNot Nothing Then dr(34) = True
            End If

            Return True

        Catch ex As Exception
            Utilities.WriteErrorToFile("CurtainSetup", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Set tables total columnd and rows 
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        ' The five base columns are master, flag, sensor number, open time and close time.
        ' Platinum_RV1 adds one column only outside versions 1 to 2, for stop fan. Other types
        ' add none at version 1, one at version 2 (wind direction) and two at every other version.
        m_intTableTotalColumns = 5

        ' For example, a controller other than Platinum_RV1 at version 3 ends with 5 + 2 = 7
        ' columns, matching WIN_DIR_COLUMN 5 and STOPFAN 6. Platinum_RV1 at version 3 gets 6
        ' columns and shows StopFan in column 5.
        Select Case PlatinumType
            Case ControllerType.Platinum_RV1
                If Table_Version < 1 OrElse Table_Version > 2 Then
                    m_intTableTotalColumns += 1
                End If
            Case Else
                If Table_Version = 2 Then
                    m_intTableTotalColumns += 1
                ElseIf Table_Version <> 1 Then
                    m_intTableTotalColumns += 2
                End If
        End Select

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, _
                                                             ByVal SelectedLanguage As Lang)
        'Copy data to be available to be used by other classes to chooce new slave device number
        m_listintSelecteSelaveDeviceNumbers.Clear()
        ' Restoring both lists from the CopyData snapshots discards any number selections made
        ' through CheckValidation since that copy.
        m_listintSelecteSelaveDeviceNumbers.AddRange(m_listintSelecteSelaveDeviceNumbersCopy)
        m_listAvailbleSlaveDevicesNumber = New SortedSet(Of Short)(m_listAvailbleSlaveDevicesNumberCopy)

        ' Version 3 takes no language argument, and a version outside 1 to 3 writes nothing to the
        ' grid.
        If Table_Version = 1 Then
            ConvertDataFromStructureToDataTableVer1(dg_table, SelectedLanguage)
        ElseIf Table_Version = 2 Then
            ConvertDataFromStructureToDataTableVer2(dg_table, SelectedLanguage)
        ElseIf Table_Version = 3 Then
            ConvertDataFromStructureToDataTableVer3(dg_table)
        End If

    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As datagridTable, _
                                                       ByVal SelectedLanguage As Lang)

        ' For each row, columns 0 to 2 come from the channel data and columns 3 and 4 from the
        ' times. UpdateHelpArray runs once, after all rows are written.
        For idx As Integer = 0 To m_intTableTotalRows - 1
            m_structCurtainSetup = m_listStructCurtainSetup(idx)
            AddChanelDataToTable(m_structCurtainSetup.mStructCurtainData, dg_table, idx)
            dg_table.AddData(m_structCurtainSetup.mOpenTime, idx, TIME_OPEN_COLUMN)
            dg_table.AddData(m_structCurtainSetup.mCloseTime, idx, TIME_CLOSE_COLUMN)

        Next
        UpdateHelpArray(dg_table)

    End Sub
    ''' <summary>
    ''' Compares the group key name in upper case, so Tunnel, tunnel and TUNNEL all match. A match
    ''' anywhere in the name, not only at the start, returns False.
    ''' </summary>
    Protected Function IsDeviceNotCurtainOrTunnel(ByVal DeviceID As UInt32) As Boolean
        Dim strGroupName As String = m_objDevicesGroupsManager.GroupKeyName(DeviceID)
        If strGroupName.ToUpper.Contains("TUNNEL") Or strGroupName.ToUpper.Contains("CURTAIN") Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Writes the three channel columns: a composite language key naming the master device in
    ''' column 0, a 1 or 0 in column 1 for whether a slave number is set, and the slave number in
    ''' column 2.
    ''' </summary>
    Protected Overrides Sub AddChanelDataToTable(ByVal ChaneDataStruct As structChaneDevicesSetup, _
                                     ByRef dg_table As datagridTable, ByVal row As Short)
        Dim strGroupKeyName As String

        strGroupKeyName = m_objDevicesGroupsManager.GroupKeyName(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID)
        Dim deviceNumber As Short = m_objDevicesGroupsManager.DeviceNumber(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID)
        Dim CardKind As CARD_KIND = m_objDevicesGroupsManager.GetDeviceCardType(ChaneDataStruct.mStructDatacesChangeData.mMasterDeviceID)

        ' Group keys ending in Open get the HelperDeviceGroup_ prefix, and all others get
        ' DeviceGroup_.
        If strGroupKeyName.EndsWith("Open") Then
            strGroupKeyName = String.Format("{0}{1}", "HelperDeviceGroup_", strGroupKeyName)
        Else
            strGroupKeyName = String.Format("{0}{1}", "DeviceGroup_", strGroupKeyName)
        End If
        Dim strMaterDeviceGroupName As String


        ' Virtual IO cards use the _3 key with an extra ~ part. For example, non-virtual device 2
        ' in CurtainOpen yields LangKey_ParametersOnly_2||$HelperDeviceGroup_CurtainOpen||2, and a
        ' virtual one yields LangKey_ParametersOnly_3||~||$HelperDeviceGroup_CurtainOpen||2.
        If CardKind = CARD_KIND.Virtual_IO_Card Then
            strMaterDeviceGroupName = String.Format("LangKey_ParametersOnly_3{0}{1}{2}${3}{4}{5}", "||",
                                                "~", "||", strGroupKeyName,
                                                "||", deviceNumber)
        Else
            strMaterDeviceGroupName = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||",
                                               strGroupKeyName, "||", deviceNumber)
        End If
        dg_table.AddData(strMaterDeviceGroupName, row, 0)

        ' The flag column is derived from the slave number rather than stored, so a row with
        ' number 0 always shows flag 0.
        If ChaneDataStruct.mSlaveDeviceNumber = 0 Then
            dg_table.AddData(0, row, 1)
        Else
            dg_table.AddData(1, row, 1)
        End If
        dg_table.AddData(ChaneDataStruct.mSlaveDeviceNumber, row, 2)
    End Sub

    Public Sub ConvertDataFromStructureToDataTableVer2(ByRef dg_table As datagridTable, _
                                                       ByVal SelectedLanguage As Lang)

        For idx As Integer = 0 To m_intTableTotalRows - 1
            m_structCurtainSetup = m_listStructCurtainSetup(idx)
            AddChanelDataToTable(m_structCurtainSetup.mStructCurtainData, dg_table, idx)
            dg_table.AddData(m_structCurtainSetup.mOpenTime, idx, TIME_OPEN_COLUMN)
            dg_table.AddData(m_structCurtainSetup.mCloseTime, idx, TIME_CLOSE_COLUMN)
            ' Version 2 adds mWindDir in column 5, matching the sixth column that
            ' SetRowsAndColsNum adds at version 2 for controllers other than Platinum_RV1.
            dg_table.AddData(CType(m_structCurtainSetup, structCurtainSetup_Ver2).mWindDir, idx, WIN_DIR_COLUMN)

        Next
        UpdateHelpArray(dg_table)

    End Sub
    Public Sub ConvertDataFromStructureToDataTableVer3(ByRef dg_table As datagridTable)

        For idx As Integer = 0 To m_intTableTotalRows - 1
            m_structCurtainSetup = m_listStructCurtainSetup(idx)
            AddChanelDataToTable(m_structCurtainSetup.mStructCurtainData, dg_table, idx)
            dg_table.AddData(m_structCurtainSetup.mOpenTime, idx, TIME_OPEN_COLUMN)
            dg_table.AddData(m_structCurtainSetup.mCloseTime, idx, TIME_CLOSE_COLUMN)
            ' Platinum_RV1 has only six columns at version 3, so its StopFan goes to column 5 and
            ' mWindDir is not shown. Other controller types show mWindDir in column 5 and StopFan
            ' in column 6.
            Select Case PlatinumType
                Case ControllerType.Platinum_RV1
                    dg_table.AddData(CType(m_structCurtainSetup, structCurtainSetup_Ver3).StopFan, idx, WIN_DIR_COLUMN)
                Case Else
                    dg_table.AddData(CType(m_structCurtainSetup, structCurtainSetup_Ver2).mWindDir, idx, WIN_DIR_COLUMN)
                    dg_table.AddData(CType(m_structCurtainSetup, structCurtainSetup_Ver3).StopFan, idx, STOPFAN)
            End Select
        Next
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Passes False for the inner AbortTransmit. Only an exception here sets the caller's
    ''' AbortTransmit True, after logging it under the Install tag.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, _
                                      Optional ByRef AbortTransmit As Boolean = False)
        Try
            If Table_Version = 1 Then
                UpdateStructVer1(dg_table, False)
            ElseIf Table_Version = 2 Then
                UpdateStructVer2(dg_table, False)
            ElseIf Table_Version = 3 Then
                UpdateStructVer3(dg_table, False)
            End If
        Catch ex As Exception
            WriteErrorToFile("Install", "UpdateStruct", 0, 0, ex.Message, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            AbortTransmit = True
        End Try
    End Sub
    ''' <summary>
    ''' Reads edited cells back into each existing row object: the channel data through
    ''' UpdateStructWithChaneData, then columns 3 and 4, the same indices as TIME_OPEN_COLUMN and
    ''' TIME_CLOSE_COLUMN. Each entry is then removed and reinserted at the same index, so list
    ''' order is unchanged.
    ''' </summary>
    Public Sub UpdateStructVer1(ByRef dg_table As datagridTable, _
                                Optional ByRef AbortTransmit As Boolean = False)

        For idx As Integer = 0 To m_intTableTotalRows - 1
            m_structCurtainSetup = m_listStructCurtainSetup(idx)
            UpdateStructWithChaneData(m_structCurtainSetup.mStructCurtainData, dg_table, idx)

            m_structCurtainSetup.mOpenTime = dg_table.Item(idx, 3)
            m_structCurtainSetup.mCloseTime = dg_table.Item(idx, 4)
            m_listStructCurtainSetup.RemoveAt(idx)
            m_listStructCurtainSetup.Insert(idx, m_structCurtainSetup)
        Next
    End Sub
    ''' <summary>
    ''' As version 1, plus mWindDir read from column 5.
    ''' </summary>
    Public Sub UpdateStructVer2(ByRef dg_table As datagridTable, _
                                Optional ByRef AbortTransmit As Boolean = False)

        For idx As Integer = 0 To m_intTableTotalRows - 1
            m_structCurtainSetup = m_listStructCurtainSetup(idx)
            UpdateStructWithChaneData(m_structCurtainSetup.mStructCurtainData, dg_table, idx)

            m_structCurtainSetup.mOpenTime = dg_table.Item(idx, 3)
            m_structCurtainSetup.mCloseTime = dg_table.Item(idx, 4)
            CType(m_structCurtainSetup, structCurtainSetup_Ver2).mWindDir = dg_table.Item(idx, 5)
            m_listStructCurtainSetup.RemoveAt(idx)
            m_listStructCurtainSetup.Insert(idx, m_structCurtainSetup)
        Next
    End Sub
    Public Sub UpdateStructVer3(ByRef dg_table As datagridTable, _
                                Optional ByRef AbortTransmit As Boolean = False)

        For idx As Integer = 0 To m_intTableTotalRows - 1
            m_structCurtainSetup = m_listStructCurtainSetup(idx)
            UpdateStructWithChaneData(m_structCurtainSetup.mStructCurtainData, dg_table, idx)

            m_structCurtainSetup.mOpenTime = dg_table.Item(idx, 3)
            m_structCurtainSetup.mCloseTime = dg_table.Item(idx, 4)
            ' Must mirror the column placement in ConvertDataFromStructureToDataTableVer3. On
            ' Platinum_RV1, column 5 is read into StopFan and mWindDir keeps its previous value.
            Select Case PlatinumType
                Case ControllerType.Platinum_RV1
                    CType(m_structCurtainSetup, structCurtainSetup_Ver3).StopFan = dg_table.Item(idx, 5)
                Case Else
                    CType(m_structCurtainSetup, structCurtainSetup_Ver2).mWindDir = dg_table.Item(idx, 5)
                    CType(m_structCurtainSetup, structCurtainSetup_Ver3).StopFan = dg_table.Item(idx, 6)
            End Select

            m_listStructCurtainSetup.RemoveAt(idx)
            m_listStructCurtainSetup.Insert(idx, m_structCurtainSetup)
        Next
    End Sub
    ''' <summary>
    ''' Returns the same range for every cell: 1 up to the highest existing potentiometer number.
    ''' The row, column, table and unit settings are not consulted, and the one shared result object
    ''' is reused on each call.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = m_listExistSlaveDevicesNumber.Max
        m_objNumricMinMaxValue.MinValue = 1
        m_objNumricMinMaxValue.Message = ""
        Return m_objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' Validates one edited cell and returns a copy of the pre-edit table holding the accepted or
    ''' reverted value. Column 1 is the slave flag and column 2 the slave number. help_array holds
    ''' each cell's last accepted value and is kept in step with the returned table and with the
    ''' selected and free number lists.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, _
                                              ByVal col_num As Integer, _
                                              ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OK
        m_objCheckValidationResult.ErrorMsg = ""

        Select Case col_num

            Case 1
                ValidateSlaveComboSelection(row_num, col_num, m_objCheckValidationResult, value)

            Case 2

                ' Entering 0 releases the row's current number to the free set and clears both the
                ' number and the flag.
                If CDbl(value) = 0 Then
                    m_listintSelecteSelaveDeviceNumbers.Remove(help_array(row_num, col_num))
                    m_listAvailbleSlaveDevicesNumber.Add(help_array(row_num, col_num))
                    help_array(row_num, col_num) = 0
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                    help_array(row_num, 1) = 0
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1) = help_array(row_num, 1)
                Else
                    ' A number is refused if any row has already selected it or no such
                    ' potentiometer exists. The cell then reverts to its help_array value.
                    If m_listintSelecteSelaveDeviceNumbers.Contains(value) Then
                        m_objCheckValidationResult.ErrorMsg = "SELECTED_NUMBER_ALREADY_INUSE"
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                    ElseIf Not m_listExistSlaveDevicesNumber.Contains(value) Then
                        m_objCheckValidationResult.ErrorMsg = "DEVICE_IS_NOT_DEFINED"
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                    Else
                        ' Swaps numbers. For example, a row holding 2 that is given 5 moves 5 from
                        ' free to selected and 2 from selected back to free. The old number
                        ' returns to the free set only when it was nonzero and differs from the
                        ' new one, and the flag is then set to 1.
                        m_listintSelecteSelaveDeviceNumbers.Add(value)
                        m_listintSelecteSelaveDeviceNumbers.Remove(help_array(row_num, col_num))
                        m_listAvailbleSlaveDevicesNumber.Remove(value)
                        If help_array(row_num, col_num) <> 0 And
                            help_array(row_num, col_num) <> value Then
                            m_listAvailbleSlaveDevicesNumber.Add(help_array(row_num, col_num))
                        End If
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                        help_array(row_num, col_num) = value

                        'Set prefix = 1
                        help_array(row_num, 1) = 1
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1) = help_array(row_num, 1)

                    End If
                End If
            ' Columns other than the flag and the number are accepted as entered, without checks
            ' here.
            Case Else
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                help_array(row_num, col_num) = value
        End Select
        Return m_objCheckValidationResult

    End Function
    ''' <summary>
    ''' Handles a change to the slave flag in column 1, taking the row's current number from column
    ''' 2 of the working table as the old value.
    ''' </summary>
    Private Sub ValidateSlaveComboSelection(ByVal row_num As Integer, _
                                          ByVal col_num As Integer, _
                                          ByRef objCheckValidationResult As CheckValidationResult, _
                                          ByVal newVal As String)
        Dim oldVal As Object = objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2)
        Dim intNewValue As Short
        ' Switching on a row that has no number needs at least one potentiometer and one free
        ' number. Otherwise an error is set and both the flag and the number revert to 0.
        If CDbl(newVal) <> 0 Then
            If oldVal = 0 Then
                If m_listExistSlaveDevicesNumber.Count = 0 Then
                    objCheckValidationResult.ErrorMsg = "NO_POTENTIOMETER_INSTALLED"
                    help_array(row_num, col_num) = 0
                    help_array(row_num, 2) = 0
                    objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                    objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2) = help_array(row_num, 2)
                    Exit Sub
                End If

                If m_listAvailbleSlaveDevicesNumber.Count = 0 Then
                    objCheckValidationResult.ErrorMsg = String.Format("LangKey_ErrNO_FREE_NUMBER_AVAILABLE{0}${1}{2}",
                                                                      "||", "DeviceGroup_", m_strSlaveDeviceGroupDisplayName)
                    help_array(row_num, col_num) = 0
                    help_array(row_num, 2) = 0
                    objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
                    objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2) = help_array(row_num, 2)
                    Exit Sub
                End If
            End If

            ' A row that already has a number keeps it, and only the flag changes. A row with no
            ' number takes the first element of the sorted free set, its lowest value: with free
            ' numbers {3, 7} the row gets 3 and the free set becomes {7}.
            objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1) = newVal
            If oldVal = 0 Then
                intNewValue = m_listAvailbleSlaveDevicesNumber(0)
                objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2) = intNewValue
                help_array(row_num, 2) = m_listAvailbleSlaveDevicesNumber(0)
                m_listintSelecteSelaveDeviceNumbers.Add(intNewValue)
                m_listAvailbleSlaveDevicesNumber.Remove(intNewValue)
            End If
        ElseIf CDbl(newVal) = 0 And oldVal <> 0 Then
            m_listintSelecteSelaveDeviceNumbers.Remove(oldVal)
            m_listAvailbleSlaveDevicesNumber.Add(oldVal)
            objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2) = 0
            help_array(row_num, 2) = 0
            objCheckValidationResult.CheckValidationChanges.Rows(row_num)(1) = 0
            help_array(row_num, col_num) = 0
        End If
    End Sub

    ''' <summary>
    ''' Version 1 row: channel data plus mOpenTime and mCloseTime, in the order CopyDataVer1 copies
    ''' them. Rows are classes, so a list entry and m_structCurtainSetup refer to the same object
    ''' once assigned.
    ''' </summary>
    Public Class structCurtainSetup
        Public mStructCurtainData As structChaneDevicesSetup
        Public mOpenTime As Short
        Public mCloseTime As Short

    End Class
    ''' <summary>
    ''' Adds mWindDir, copied after mCloseTime in versions 2 and 3.
    ''' </summary>
    Public Class structCurtainSetup_Ver2
        Inherits structCurtainSetup
        Public mWindDir As Short

    End Class
    ''' <summary>
    ''' Adds StopFan, a single byte copied last in version 3.
    ''' </summary>
    Public Class structCurtainSetup_Ver3
        Inherits structCurtainSetup_Ver2
        Public StopFan As Byte
    End Class
End Class
