' Abstract base for device-assignment tables: each grid row is one card channel, holding the
' channel label in column 0, a device group id in column 1 and the device number inside that group
' in column 2. InitializeTable must run first, because it loads the group ids and names for the
' combo, creates the clsDeviceTablesUIHelper that records which channel holds which group and
' number, and preloads assigned devices from the IO map. For ANA cards on PRO controllers at
' memory version 23 or later, it also builds a per-scale row list that sizing, labels and the
' subtype column later read. FillCommonData fills the grid from the helper, while CheckValidation
' and SpecailDeviceValidate push edits back through it, with help_array holding the last accepted
' values used to undo rejected edits. CopyData, TransmitData and UpdateDevices share the helper's
' IsAfterSave flag to decide whether the next grid conversion rolls the helper back.
Imports DalnoMex
Public MustInherit Class cPlatinumProDevicesTableBaseClass
    Inherits cPlatinumProIOBaseTable
    ''' <summary>
    ''' Group id and name pairs for this table's card kind and IO direction, filled by
    ''' InitializeTable and turned into the combo list by BuildCombo; while it is Nothing,
    ''' BuildCombo leaves the list empty.
    ''' </summary>
    Protected m_listDevicesIDsNames As List(Of KeyValuePair(Of Integer, String))


    ''' <summary>
    ''' Return true if called by Dispaly and false if called to build groups combo boxes
    ''' </summary>
    ''' <remarks></remarks>
    Protected Property ForDisplay As Boolean
    ''' <summary>
    ''' Starts in combo-building mode (ForDisplay False), which InitializeTable then passes to
    ''' GetGroupsIDsNamesByCardKind.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        ForDisplay = False
        m_boolAllGroupNumbersAreOccupied = False
        ' Column 0 holds the channel label written by FillCommonData, so data columns are counted
        ' from the group column at index 1.
        m_intFirstDataColumnToMonitor = 1
    End Sub

    Protected MustOverride Property CardKind As CARD_KIND
    Protected MustOverride Property IOType As DeviceIOType
    Protected MustOverride Property TypeOfIO As DalnoMex.TypeOfIO
    Protected MustOverride Property ListDeviceDataForCard As List(Of Object)
    Protected MustOverride Property TableStructData As Object

    ''' <summary>
    ''' A one-cell grid with a single centred column whose data is m_objDtForDownGrid.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties() As GridProperties
        Get
            'init grid
            Dim objGrid As New GridProperties
            objGrid.TotalColumns = 1
            objGrid.TotalRows = 1
            objGrid.ColumnsAlignment = New List(Of System.Windows.Forms.DataGridViewContentAlignment)
            objGrid.ColumnsAlignment.Add(System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter)
            objGrid.Data = m_objDtForDownGrid
            Return objGrid
        End Get
    End Property
    ''' <summary>
    ''' Owns the channel-to-group and device-number bookkeeping; it stays Nothing until
    ''' InitializeTable runs, and several members below skip their work when it is Nothing.
    ''' </summary>
    Protected m_objHelper As clsDeviceTablesUIHelper
    ''' <summary>
    ''' Builds the combo list first, so any metadata row whose FieldName contains "Function" (the
    ''' LIKE pattern is %Function%) gets the current group list and becomes a combo box; only the
    ''' first matching row is changed.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            Dim list As String = String.Empty
            BuildCombo(list)
            'build drop down menus combo boxes
            Dim r1 As DataRow = MetadataTable?.Select($"FieldName like '{m_strFunctionField}'")?.FirstOrDefault
            ' With no matching metadata row, or no MetadataTable, nothing is changed and the
            ' method still returns True.
            If r1 IsNot Nothing Then
                r1("ListOfValues") = list
            End If
            If r1 IsNot Nothing Then
                r1("FieldType") = "FT_ComboBox"
            End If
            Return True
        Catch ex As Exception
            WriteErrorToFile("cPlatinumProDevicesTableBaseClass", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function
    Protected m_boolAllGroupNumbersAreOccupied As Boolean = False

    ''' <summary>
    ''' Negative codes compared against the results of ReplaceChannelDeviceNumber in both validation
    ''' paths; only NO_ERROR accepts the new number.
    ''' </summary>
    Protected Enum ValidationError
        NO_ERROR = -1
        NO_FREE_NUMBER_AVAILABLE = -2
        MAX_NUMBER_OF_GROUP_VIOLATION = -3
        SELECTED_NUMBER_ALREADY_INUSE = -4
    End Enum
    Protected m_enumValidationError As cPlatinumProDevicesTableBaseClass.ValidationError
    Protected m_intCardNumber As Short
    Protected m_intCardChannelNumber As Short
    Protected RELAY_TYPE_STRING As String = ""
    Protected m_obDeviceData As DeviceConfigData
    Protected m_intChannelNumber As Short
    Protected m_enumRelayCardType As RelayCardType
    Protected m_objGetStringLengthInPixelFunc As Func(Of String, Short)
    Protected m_objActualGridWidthFunc As Func(Of Short)
    Protected header_rows_list As New List(Of Integer)
    Protected m_intExtansionFirstChannelNumber As Short
    Protected Channel_Num As Short
    Protected m_strFunctionField = "%Function%"
    Protected m_dtTempForCancel As DataTable
    ''' <summary>
    ''' Channel numbers above this are shown only when the extension-channel map gives them a label;
    ''' otherwise FillCommonData skips them.
    ''' </summary>
    Protected Const NumberRelayOnControler As Integer = 50

    ''' <summary>
    ''' Build the items combo boxes of the devices (in the principal
    ''' table and the secondary table).
    ''' Ex "value:name;value:name..."
    ''' </summary>
    Protected Function BuildCombo(ByRef ComboList As String) As Boolean
        ' Returns True without touching ComboList, so PrepareMDT then writes its empty string into
        ' ListOfValues.
        If (m_listDevicesIDsNames Is Nothing) Then
            Return True
        End If
        Dim objComboList As New Text.StringBuilder
        ' The "none" entry (value 0) is always first, and a separator follows it only when group
        ' entries come after. Example: pairs (5,"Fans"),(9,"Heat") give
        ' LANG_KEY_NONE:0;DeviceGroup_Fans:5;DeviceGroup_Heat:9, while an empty list gives just
        ' LANG_KEY_NONE:0.
        If (m_listDevicesIDsNames.Count > 0) Then
            objComboList.Append(LANG_KEY_NONE & ":0;")
        Else
            objComboList.Append(LANG_KEY_NONE & ":0")
        End If
        Dim len = m_listDevicesIDsNames.Count

        ' The loop is 1-based so that k = len marks the last entry, which is written without a
        ' trailing semicolon.
        For k As Integer = 1 To len
            Dim intDeviceID As Integer = m_listDevicesIDsNames(k - 1).Key
            Dim strGroupKeyName = $"DeviceGroup_{m_listDevicesIDsNames(k - 1).Value}"

            If (k <> len) Then
                objComboList.Append(strGroupKeyName & ":" & intDeviceID & ";")
            Else
                objComboList.Append(strGroupKeyName & ":" & intDeviceID)
            End If

        Next
        ComboList = objComboList.ToString()
        Return True
    End Function


    ''' <summary>
    ''' For every channel in the range, looks up the device mapped to this card kind and absolute
    ''' channel in the input or output map and registers it with the helper. The grid row is the
    ''' channel's offset from FirstConnectChannel, so with a first channel of 1, channel 1 goes to
    ''' row 0.
    ''' </summary>
    Protected Sub LoadInstalledDevicesData(ByVal FirstConnectChannel As Integer, ByVal LastConnectChannel As Integer)
        Dim intDeviceRowNumber As Integer = 0
        ' m_intChannelNumber is a field because the lookup lambdas below read it.
        For intChannelNum As Integer = FirstConnectChannel To LastConnectChannel
            m_intChannelNumber = CShort(intChannelNum)
            If (TypeOfIO = DalnoMex.TypeOfIO.Input) Then
                m_obDeviceData = m_objDevicesGroupsManager.IOMap.InoutDevicesMap.FirstOrDefault(Function(x) x.CardKind = Me.CardKind And x.AbsChannel = m_intChannelNumber)
            Else
                m_obDeviceData = m_objDevicesGroupsManager.IOMap.OutputDevicesMap.FirstOrDefault(Function(x) x.CardKind = Me.CardKind And x.AbsChannel = m_intChannelNumber)
            End If

            ' Channels with no map entry, or whose DeviceID is not positive, stay unassigned, but
            ' they still use up a row number.
            If (Not IsNothing(m_obDeviceData)) Then
                'Load only assigned devices
                If (m_obDeviceData.DeviceID.DeviceID > 0) Then
                    m_objHelper.AssignChannel(CInt(m_intChannelNumber), m_objDevicesGroupsManager.GroupKeyName(CUInt(m_obDeviceData.DeviceID.DeviceID)), m_obDeviceData.Number, CShort(intDeviceRowNumber), True)
                End If
            End If

            ' Incremented for every channel, found or not, which keeps row numbers aligned with
            ' channel order.
            intDeviceRowNumber += 1

        Next
    End Sub
    ''' <summary>
    ''' Order matters: base init, then the channel range, the group list, the helper and the preload
    ''' all depend on m_objConfigurator and m_objDevicesGroupsManager being ready, and the helper
    ''' must exist before LoadInstalledDevicesData calls AssignChannel.
    ''' </summary>
    Public Overloads Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' If CardKind is 4 and no such cards exist, returns early: the helper stays Nothing,
        ' PRO_Controllers and the data size are not set here, and FillCommonData then writes
        ' nothing.
        If CardKind = 4 AndAlso m_objConfigurator.TotalCards(4) = 0 Then
            Return
        End If

        Dim FirstConnectChannel As Integer = m_objConfigurator.FirstExistChannelNumber(CardKind)
        Dim LastConnectChannel As Integer = m_objConfigurator.LastExistChannelNumber(CardKind)
        ' The group list is loaded here, so BuildCombo (called from PrepareMDT) sees it only after
        ' this method has run.
        m_listDevicesIDsNames = m_objDevicesGroupsManager.GetGroupsIDsNamesByCardKind(TypeOfIO, CardKind, ForDisplay)
        m_objHelper = New clsDeviceTablesUIHelper(m_objDevicesGroupsManager.GetGroupsDataForDisplayByCardKind(TypeOfIO, CardKind), Me.IOType, m_objDevicesGroupsManager.NONE_DEVICE_ID, FirstConnectChannel, LastConnectChannel)
        LoadInstalledDevicesData(FirstConnectChannel, LastConnectChannel)

        ' PRO_Controllers is set only here, yet SetRowsAndColsNum, FillCommonData and
        ' PrepareSecondaryMDT all read it, so they depend on this method having run first.
        Select Case m_enumPlatinumType
            Case ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BROILER_STANDARD, ControllerType.PLATINUM_PLUS_PRO_BREEDER_STANDARD, ControllerType.PLATINUM_PLUS_PRO_LAYER_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION, ControllerType.PLATINUM_PLUS_PRO_PIGS_PRECISION, ControllerType.PLATINUM_PLUS_PRO_LAYERS_STANDARD, ControllerType.PLATINUM_PLUS_PRO_PIGS_STANDARD
                PRO_Controllers = True
            Case Else
                PRO_Controllers = False
        End Select
        ' All three conditions are needed for the scale layout; every other case sizes the data as
        ' channels times record size.
        If CardKind = DalnoMex.CARD_KIND.ANA And m_intMemoryVersion >= 23 And PRO_Controllers Then
            Dim ScaleSubtype As Byte
            Dim ScaleNum As Byte = 1
            Dim RSUNum As Byte = 1

            ' Assigning Nothing to the structure resets SubType, Channel and Title to their
            ' defaults, and the sublist is cleared so a repeated initialisation starts from zero
            ' rows.
            ScaleList = Nothing
            ScaleCardSublist.Clear()
            m_intTotalTableDataSize = 0
            ScaleRowNumber = 0
            For i As Byte = 0 To m_objConfigurator.TotalCardChannels(DalnoMex.CARD_KIND.ANA) - 1
                ScaleSubtype = m_objConfigurator.CardSubType(DalnoMex.CARD_KIND.ANA, i)
                ' Each ANA channel's subtype sets how many rows it adds. Example: subtypes 1 then
                ' 104 add six rows titled Scale1 (channels 1..6) and two titled RSU1 (channels
                ' 1..2), giving ScaleRowNumber 8 and a data size of 8 times m_intRecordSize. Other
                ' subtypes add nothing.
                If ScaleSubtype = 1 Then
                    m_intTotalTableDataSize += m_intRecordSize * 6
                    ScaleRowNumber += 6
                    ' ScaleList is a structure, so each Add stores a copy holding the Channel
                    ' value current at that moment, not a shared reference.
                    ScaleList.SubType = ScaleSubtype
                    ScaleList.Title = "Scale" & ScaleNum
                    For scaleChannel As Byte = 0 To 5
                        ScaleList.Channel = scaleChannel + 1
                        ScaleCardSublist.Add(ScaleList)
                    Next
                    ScaleNum += 1
                ElseIf ScaleSubtype = 104 Then
                    m_intTotalTableDataSize += m_intRecordSize * 2
                    ScaleRowNumber += 2
                    ScaleList.SubType = ScaleSubtype
                    ScaleList.Title = "RSU" & RSUNum
                    For scaleChannel As Byte = 0 To 1
                        ScaleList.Channel = scaleChannel + 1
                        ScaleCardSublist.Add(ScaleList)
                    Next
                    RSUNum += 1
                ElseIf ScaleSubtype = 105 Then
                    m_intTotalTableDataSize += m_intRecordSize * 2
                    ScaleRowNumber += 2
                    ScaleList.SubType = ScaleSubtype
                    ScaleList.Title = "Scale" & ScaleNum
                    For scaleChannel As Byte = 0 To 1
                        ScaleList.Channel = scaleChannel + 1
                        ScaleCardSublist.Add(ScaleList)
                    Next
                    ScaleNum += 1
                End If
            Next
        Else
            ' Example: 16 channels with a record size of 4 give 64.
            m_intTotalTableDataSize = m_objConfigurator.TotalCardChannels(Me.CardKind) * m_intRecordSize
        End If

    End Sub
    ''' <summary>
    ''' Row count for the scale layout, built in InitializeTable and read by SetRowsAndColsNum.
    ''' </summary>
    Protected ScaleRowNumber As Short
    ''' <summary>
    ''' One entry per grid row of the scale layout; Channel is the 1-based channel inside its scale
    ''' or RSU, and it becomes the row label.
    ''' </summary>
    Public Structure StructScaleList
        Public SubType As Byte
        Public Channel As Short
        Public Title As String
    End Structure

    ''' <summary>
    ''' Indexed by absolute channel minus one in FillCommonData; channels past its end fall back to
    ''' plain numbering.
    ''' </summary>
    Protected ScaleCardSublist As New List(Of StructScaleList)
    Protected ScaleList As StructScaleList
    Protected m_obScaleData As DeviceConfigData
    Private PRO_Controllers As Boolean
    ''' <summary>
    ''' Any copy sets IsAfterSave, so the next UpdateDevices clears the flag instead of rolling
    ''' back; copying from the grid also snapshots the helper's data with CloneData.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        MyBase.CopyData(data_direction)
        If Not m_objHelper Is Nothing Then
            m_objHelper.IsAfterSave = True
            If (data_direction = DataDirection.Fromdatagrir) Then
                m_objHelper.CloneData()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Called before each grid conversion. Unless a save or copy happened since the last call, it
    ''' rolls the helper back through UpdateData with IsRollbackDevices set; after a save it only
    ''' resets both flags, so exactly one conversion skips the rollback.
    ''' </summary>
    Protected Sub UpdateDevices()
        If Not m_objHelper Is Nothing Then
            If Not m_objHelper.IsAfterSave Then
                m_objHelper.IsRollbackDevices = True
                m_objHelper.UpdateData()
            Else
                m_objHelper.IsRollbackDevices = False
                m_objHelper.IsAfterSave = False
            End If
        End If
    End Sub
    ''' <summary>
    ''' The first call fills the grid from the helper and caches a copy of it, then initialises
    ''' help_array and change tracking from that grid.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        UpdateDevices()
        If m_dtTempForCancel Is Nothing Then
            FillCommonData(dg_table)
            m_dtTempForCancel = New DataTable
            m_dtTempForCancel = dg_table.TheDataTable.Copy()
            UpdateHelpArray(dg_table)
            UpdateChangesMonitorTracker(dg_table)
        Else
            ' Later calls hand back the cached table object itself, not a copy, so edits made
            ' through the grid land in that cached table and the grid is not rebuilt from the
            ' helper.
            dg_table.TheDataTable = m_dtTempForCancel
        End If
    End Sub
    ''' <summary>
    ''' Row count comes from one of three sources: channels plus NA channels, installed cards times
    ''' channels per card, or the scale row count.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        Dim intInstalledExtensionCards As Integer = m_objConfigurator.InstalledExtensionCard(CardKind)
        ' For CardKind 7 with no extension cards, the count is all installed cards times the
        ' channels per card of kind 7.
        If CardKind = 7 Then
            If intInstalledExtensionCards > 0 Then
                m_intTableTotalRows = CShort(m_objConfigurator.TotalCardChannels(CardKind) + m_objConfigurator.TotalCardChannels(CARD_KIND.NA))
            Else
                Dim listCards As List(Of CardAttribute) = m_objConfigurator.InstalledAllCard(CardKind)
                m_intTableTotalRows = listCards.Count * m_objConfigurator.NumberOfChannelsPerCard(7)
            End If
        ElseIf CardKind = DalnoMex.CARD_KIND.ANA And m_intMemoryVersion >= 23 And PRO_Controllers Then
            ' Uses the value InitializeTable computed, so that method must run before this one.
            m_intTableTotalRows = ScaleRowNumber
        Else
            m_intTableTotalRows = m_objConfigurator.TotalCardChannels(CardKind)
        End If
        ' Column count is fixed at 3 here, whatever columns FillCommonData writes.
        m_intTableTotalColumns = 3
    End Sub
    ''' <summary>
    ''' Writes one row per connected channel, then one per unassigned channel, at the row numbers
    ''' the helper keeps for each channel. It does nothing while the helper is Nothing.
    ''' </summary>
    Protected Sub FillCommonData(ByRef dg_table As datagridTable)
        m_intChannelNumber = 0
        Dim row As Short
        Dim objD As DeviceID
        If Not m_objHelper Is Nothing Then
            ' Maps the absolute channels of extension cards to a display label, and that label
            ' takes priority over the numeric one.
            Dim d = m_objConfigurator.ExtensionAbsChannelsPerCard(m_objConfigurator.NumberOfChannelsPerCard(7))
            Dim Cards = If(CardKind = 7, m_objConfigurator.InstalledAllCard(CardKind), m_objConfigurator.InstalledCard(CardKind))
            ' Assigned channels come first, each carrying its group id and device number from the
            ' helper.
            For k As Integer = 0 To m_objHelper.NumberOfConnectedChannels - 1
                m_intChannelNumber = m_objHelper.ConnectedChannels(k)
                objD.DeviceID = m_objHelper.SelectedDeviceIDByChannel(m_intChannelNumber)
                row = m_objHelper.ChannelRowNumber(m_intChannelNumber)
                Dim temp_string As String
                ' Row label choice: an extension label if mapped; otherwise, for channels up to
                ' 50, the sub-channel of the matching scale entry on PRO ANA cards at memory
                ' version 23 or later, else the channel number itself.
                If d.ContainsKey(m_intChannelNumber) Then
                    temp_string = d(CInt(m_intChannelNumber))
                ElseIf CInt(m_intChannelNumber) <= NumberRelayOnControler Then
                    If (CardKind = 4 AndAlso m_intMemoryVersion >= 23 AndAlso PRO_Controllers) Then
                        ' Example: with Scale1's six entries followed by RSU1's two, channel 7 is
                        ' labelled "1", because it maps to index 6, the first RSU entry.
                        If (ScaleCardSublist.Count >= m_intChannelNumber) Then
                            temp_string = String.Format("{0}", ScaleCardSublist(m_intChannelNumber - 1).Channel)
                        Else
                            temp_string = String.Format("{0}", m_intChannelNumber)
                        End If
                    Else
                        temp_string = String.Format("{0}", m_intChannelNumber)
                    End If
                Else
                    ' Channels above 50 with no extension label get no row at all.
                    Continue For
                End If


                dg_table.AddData(temp_string, row, 0)
                ' Column 1 takes the group id from objD, which is reset at the end of each pass.
                dg_table.AddData(objD.GroupID, row, 1)
                dg_table.AddData(m_objHelper.SelectedDeviceNumberByChannel(m_intChannelNumber), row, 2)
                ' For CardKind 4, column 3 holds the scale subtype when the sublist covers the
                ' channel, else the NORMAL relay type name; other kinds write NORMAL into column
                ' 4.
                If CardKind = 4 Then
                    If (ScaleCardSublist.Count >= m_intChannelNumber) Then
                        dg_table.AddData(ScaleCardSublist(m_intChannelNumber - 1).SubType.ToString, row, 3)
                    Else
                        dg_table.AddData(RelayCardType.NORMAL.ToString, row, 3)
                    End If

                Else
                    dg_table.AddData(RelayCardType.NORMAL.ToString, row, 4)
                End If
                ' Resets the structure so the next channel does not inherit this channel's device
                ' id.
                objD.DeviceID = 0
            Next

            ' Unassigned channels use the same label rules, but get group 0 and device number "0".
            For k As Integer = 0 To m_objHelper.GetUnAssignChannels.Count - 1
                m_intChannelNumber = m_objHelper.GetUnAssignChannels(k)
                row = m_objHelper.GetUnAssignChannelRowNumber(m_intChannelNumber)
                If d.ContainsKey(m_intChannelNumber) Then
                    dg_table.AddData(d(CInt(m_intChannelNumber)), row, 0) 'If is Error card -> Show name Like Bx
                ElseIf CInt(m_intChannelNumber) <= NumberRelayOnControler Then
                    If (CardKind = 4 AndAlso m_intMemoryVersion >= 23 AndAlso PRO_Controllers) Then
                        If (ScaleCardSublist.Count >= m_intChannelNumber) Then
                            dg_table.AddData(String.Format("{0}", ScaleCardSublist(m_intChannelNumber - 1).Channel), row, 0)
                        Else
                            dg_table.AddData(String.Format("{0}", m_intChannelNumber), row, 0)
                        End If
                    Else
                        dg_table.AddData(String.Format("{0}", m_intChannelNumber), row, 0)
                    End If
                Else
                    Continue For
                End If


                dg_table.AddData(0, row, 1)
                dg_table.AddData("0", row, 2)
                If CardKind = 4 Then
                    If (ScaleCardSublist.Count >= m_intChannelNumber) Then
                        dg_table.AddData(ScaleCardSublist(m_intChannelNumber - 1).SubType.ToString, row, 3)
                    Else
                        dg_table.AddData(RelayCardType.NORMAL.ToString, row, 3)
                    End If
                Else
                    dg_table.AddData(RelayCardType.NORMAL.ToString, row, 4)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only column 2, the device number, has a real range. Its minimum is 0 while the stored value
    ''' is "0", otherwise 1, and its maximum is the group's device limit. Every other column gets
    ''' 0..0.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)
        m_objNumricMinMaxValue.Message = ""
        Try
            Select Case col_num
                Case 2

                    ' The check reads the value stored in the row, not the value being entered.
                    ' Example: a row holding 2 in a group whose limit is 8 yields 1..8.
                    If (dt_table(row_num)(2) = "0") Then
                        m_objNumricMinMaxValue.MinValue = CStr(0)
                    Else
                        m_objNumricMinMaxValue.MinValue = CStr(1)
                    End If
                    ' The limit is looked up from the group id in column 1 of that row.
                    m_objNumricMinMaxValue.MaxValue = CInt(m_objDevicesGroupsManager.MaxDevicesInGroup(dt_table.Rows(row_num)(1), TypeOfIO))
                Case Else
                    m_objNumricMinMaxValue.MaxValue = CStr(0)
            End Select
        Catch ex As KeyNotFoundException

            ' A group id with no key in the manager caps the number at 0 rather than throwing.
            m_objNumricMinMaxValue.MaxValue = CStr(0)
        End Try

        Return m_objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' True when the channel lies in any error card's block, [start, start + channels per card of
    ''' kind 7). Example: a start of 17 with 8 channels per card covers 17 through 24.
    ''' </summary>
    Protected Function isErrCard(ByVal iChannelNumber As Integer) As Boolean
        Dim lcErrorChannelsPerRelayCard = m_objConfigurator.ErrorChannelsPerRelayCard
        Dim j = lcErrorChannelsPerRelayCard.Count
        If j = 0 Then
            Return False
        End If

        For Each objChan In lcErrorChannelsPerRelayCard
            ' The upper bound is exclusive, so start + channels per card already belongs to the
            ' next card.
            If (iChannelNumber >= objChan And iChannelNumber < (objChan + m_objConfigurator.NumberOfChannelsPerCard(7))) Then
                Return True
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' Works on a copy of the table as it was before the edit: accepted values are written into
    ''' that copy and into help_array, while rejected ones leave the prior values in the copy. The
    ''' helper is updated as a side effect.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim strSelectedGroupKeyName As String = ""
        Dim intSelectedGroupId As Short = 0
        ' Channels are 1-based here, so grid row 0 is channel 1, as in SpecailDeviceValidate.
        Dim ChannelNumber As Short = row_num + 1
        ' The result object is a shared field, so each call overwrites the previous result.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""
        ' Default validation runs only when the row already has a device number; its error result
        ' is returned without touching the helper.
        If Not IsDBNull(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2)) Then
            Dim retVal = CheckDefaultValidation(value)
            If retVal <> CheckValidErrorCodes.NO_ERROR Then
                Return m_objCheckValidationResult
            End If
        End If

        ' The group comes from the new value when column 1 is edited, otherwise from the row's
        ' current group cell.
        If col_num = 1 Then
            intSelectedGroupId = CShort(value)
        Else
            intSelectedGroupId = CShort(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1))
        End If

        ' Group id 0 means no group and is never looked up in the manager.
        If intSelectedGroupId = 0 Then
            strSelectedGroupKeyName = LANG_KEY_NONE
        Else
            strSelectedGroupKeyName = m_objDevicesGroupsManager.GetGroup(intSelectedGroupId, TypeOfIO).KeyName
        End If

        Select Case col_num
            Case 1

                ' Choosing no group clears both cells only if the helper actually unassigns the
                ' channel; otherwise the flow continues into assignment with the "none" key.
                If (strSelectedGroupKeyName = LANG_KEY_NONE) Then
                    If (m_objHelper.UnAssignChannel(CInt(ChannelNumber))) Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = "0"
                        help_array(row_num, 1) = "0"
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = "0"
                        help_array(row_num, 2) = "0"

                        Return m_objCheckValidationResult
                    End If
                End If
                ' Positive results are the next free device number in the chosen group. -2 means
                ' the group has no free number, and -1 returns the copy unchanged.
                Dim ret_val As Short = m_objHelper.AssignChannelAndGetNextDeviceNumber(ChannelNumber, strSelectedGroupKeyName, row_num)

                ' Example: picking a group whose devices 1 and 2 are taken returns 3, which
                ' becomes the row's device number.
                If (ret_val > 0) Then
                    'Column 2 value accepts incremented device ID number if applicable
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = ret_val
                    help_array(row_num, 2) = ret_val
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = value
                    ' Groups whose key name contains "(NC)" also set column 3 to 1.
                    If (strSelectedGroupKeyName.Contains("(NC)")) Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(3) = 1
                    End If
                    help_array(row_num, 1) = value
                    Return m_objCheckValidationResult
                Else
                    ' The error message carries the group key after the || separator, and both
                    ' cells revert to their values before the edit.
                    If (ret_val = -2) Then
                        m_objCheckValidationResult.ErrorMsg = $"LangKey_ErrNO_FREE_NUMBER_AVAILABLE||{strSelectedGroupKeyName}" 'HELPER to check if their is free number in the selected group
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = TableDataBeforeChange.Rows(row_num).Item(1)
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = TableDataBeforeChange.Rows(row_num).Item(2)
                        Return m_objCheckValidationResult
                    End If
                    If (ret_val = -1) Then
                        Return m_objCheckValidationResult
                    End If
                End If


            ' Entering 0 keeps the last accepted number. A row with no group is forced to 0, and
            ' otherwise the helper decides whether the number is allowed.
            Case 2
                If value = "0" Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = help_array(row_num, 2)
                    Return m_objCheckValidationResult
                Else
                    If strSelectedGroupKeyName = LANG_KEY_NONE Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = "0"
                        help_array(row_num, 2) = "0"
                        Return m_objCheckValidationResult
                    End If

                    ' An empty key name leaves the number at its last accepted value.
                    If (strSelectedGroupKeyName = "") Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = help_array(row_num, 2)
                        Return m_objCheckValidationResult
                    Else

                        ' The new number is accepted only on NO_ERROR; every other code, including
                        ' unknown ones, restores help_array's value, and only
                        ' NO_FREE_NUMBER_AVAILABLE adds an error message.
                        Dim ret_val = m_objHelper.ReplaceChannelDeviceNumber(ChannelNumber, value)
                        Select Case ret_val
                            Case ValidationError.NO_ERROR
                                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = value
                                help_array(row_num, 2) = value
                                Return m_objCheckValidationResult
                            Case ValidationError.NO_FREE_NUMBER_AVAILABLE
                                m_objCheckValidationResult.ErrorMsg = $"LangKey_ErrNO_FREE_NUMBER_AVAILABLE||{strSelectedGroupKeyName}" 'HELPER to check if their is free number in the selected group
                                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = help_array(row_num, 2)
                                Return m_objCheckValidationResult
                            Case ValidationError.MAX_NUMBER_OF_GROUP_VIOLATION
                                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = help_array(row_num, 2)
                                Return m_objCheckValidationResult
                            Case Else

                                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = help_array(row_num, 2)

                                Return m_objCheckValidationResult
                        End Select
                    End If
                End If

            Case Else

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                Return m_objCheckValidationResult
        End Select
        ' Reached only from column 1 when assignment returns 0 or a negative value other than -1
        ' and -2; the entered value is then written as-is.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Return m_objCheckValidationResult
    End Function
    ''' <summary>
    ''' Counterpart of CheckValidation that edits the grid table directly: channel is row plus one,
    ''' and rejected edits are undone from help_array.
    ''' </summary>
    Protected Sub SpecailDeviceValidate(ByVal row_num As Integer, ByVal col_num As Integer, ByRef dg_table As datagridTable)
        Dim strSelectedGroupKeyName As String = ""

        Dim ChannelNumber As New Short
        ChannelNumber = row_num + 1
        Dim Str_new_Number As Short

        ' A device number that is not numeric, or does not fit in a Short, reverts and stops the
        ' validation.
        If Not IsDBNull(dg_table(row_num, 2)) Then
            If Not IsNumeric(dg_table(row_num, 2)) Then
                dg_table(row_num, 2) = help_array(row_num, 2)
                Exit Sub
            Else
                Try
                    ' Str_new_Number stays 0 when column 2 is DBNull, so a column 2 edit with a
                    ' null cell is treated as entering 0.
                    Str_new_Number = dg_table(row_num, 2)
                Catch ex As Exception

                    dg_table(row_num, 2) = help_array(row_num, 2)
                    Exit Sub
                End Try

            End If
        End If

        If Not IsDBNull(dg_table(row_num, 1)) Then
            strSelectedGroupKeyName = CStr(dg_table(row_num, 1))
        End If

        ' Work is done only when the number is null, no group is chosen, or either cell differs
        ' from the last accepted pair; re-entering the same values does nothing.
        If (IsDBNull(dg_table(row_num, 2)) OrElse strSelectedGroupKeyName = LANG_KEY_NONE OrElse Not CBool(dg_table(row_num, 2) = help_array(row_num, 2) And dg_table(row_num, 1) = help_array(row_num, 1))) Then
            Select Case col_num
                Case 1
                    If (strSelectedGroupKeyName = LANG_KEY_NONE) Then
                        If (m_objHelper.UnAssignChannel(CInt(ChannelNumber))) Then
                            dg_table(row_num, 2) = "0"
                            help_array(row_num, 2) = "0"
                            Return
                        End If
                    End If
                    ' Unlike CheckValidation, a -2 result restores only the group cell, and other
                    ' non-positive results leave the grid as it is.
                    Dim ret_val As Short = m_objHelper.AssignChannelAndGetNextDeviceNumber(ChannelNumber, strSelectedGroupKeyName, row_num)
                    If (ret_val > 0) Then

                        dg_table(row_num, 2) = ret_val
                        help_array(row_num, 2) = ret_val
                    Else
                        If (ret_val = -2) Then
                            dg_table(row_num, 1) = help_array(row_num, 1)
                        End If

                    End If

                Case 2
                    ' Same rules as column 2 in CheckValidation: 0 restores the old number, no
                    ' group forces 0, an empty key restores, and otherwise the helper decides.
                    If Str_new_Number = 0 Then
                        dg_table(row_num, 2) = help_array(row_num, 2)
                    Else
                        If strSelectedGroupKeyName = LANG_KEY_NONE Then
                            dg_table(row_num, 2) = "0"
                            help_array(row_num, 2) = "0"
                        ElseIf (strSelectedGroupKeyName = "") Then
                            dg_table(row_num, 2) = help_array(row_num, 2)

                        Else

                            Dim ret_val = m_objHelper.ReplaceChannelDeviceNumber(ChannelNumber, Str_new_Number)
                            Select Case ret_val
                                Case ValidationError.NO_ERROR
                                    ' On success the grid already holds the new number, so only
                                    ' help_array is updated.
                                    help_array(row_num, 2) = dg_table(row_num, 2)
                                Case ValidationError.NO_FREE_NUMBER_AVAILABLE
                                    dg_table(row_num, 2) = help_array(row_num, 2)
                                Case ValidationError.MAX_NUMBER_OF_GROUP_VIOLATION
                                    dg_table(row_num, 2) = help_array(row_num, 2)
                                Case Else
                                    dg_table(row_num, 2) = help_array(row_num, 2)
                            End Select
                        End If
                    End If
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Adds one secondary-table row span per installed card, covering that card's channels in
    ''' order. Example: two cards of 8 channels span rows 0-7 and 8-15.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean

        Try 'This function will write the data for the secondary table A
            ' CardKind 7 lists every installed card, so its spans match the row count that
            ' SetRowsAndColsNum computes from InstalledAllCard.
            Dim cardInstalledCards = If(CardKind = 7, m_objConfigurator.InstalledAllCard(CardKind), m_objConfigurator.InstalledCard(CardKind))
            Dim rowIndex As Integer = 0
            Dim strTitle As String
            Dim strCardType As String
            Dim text As String, strChannelRange As String
            Dim NA As Boolean
            Dim CardNumChannels As Integer
            Dim ANACardCount As Integer = 0
            Dim scaleCardNmber As Integer = 0

            CleanSecondaryMDTTable()
            For Each card As CardAttribute In cardInstalledCards

                strCardType = "$LangKey_Main"
                ' Cards with a positive box number are titled as extension cards and show the box
                ' number; others show an empty box field.
                If (card.CardBox > 0) Then
                    strCardType = "$LangKey_Extension"
                End If
                ' NA cards use the channel count per card of kind 7 and are flagged NA in the row.
                If card.CardKind = CARD_KIND.NA Then
                    strChannelRange = "$LangKey_CARD_NA"
                    NA = True
                    CardNumChannels = m_objConfigurator.NumberOfChannelsPerCard(7)
                Else
                    CardNumChannels = card.CardTotalChannels
                    NA = False
                    strChannelRange = String.Empty
                End If
                ' Slot 240 leaves the slot fields of the title blank; any other slot is shown as
                ' slot number + 1.
                If (card.CardSlotNumber <> 240) Then
                    If CardKind = DalnoMex.CARD_KIND.ANA And m_intMemoryVersion >= 23 And PRO_Controllers Then
                        ' On PRO ANA cards at memory version 23 or later, Relay_Sub100 cards and
                        ' the remaining scale cards are numbered by separate counters, so the
                        ' first card of each kind is 1.
                        If card.CardSubType = RelayCardType.Relay_Sub100 Then
                            text = "LangKey_RSUCard"
                            ANACardCount += 1
                            strTitle = SetLanguageKey(text, New List(Of String)(New String() {ANACardCount, strChannelRange, strCardType, IIf(card.CardBox > 0, card.CardBox.ToString(), String.Empty), "$LangKey_Slot", (card.CardSlotNumber + 1).ToString()}))
                        Else
                            text = "LangKey_ScaleCard"
                            scaleCardNmber += 1
                            strTitle = SetLanguageKey(text, New List(Of String)(New String() {scaleCardNmber, strChannelRange, strCardType, IIf(card.CardBox > 0, card.CardBox.ToString(), String.Empty), "$LangKey_Slot", (card.CardSlotNumber + 1).ToString()}))
                        End If
                    Else
                        strTitle = SetLanguageKey("LangKey_Card", New List(Of String)(New String() {card.CardEnumNum + 1, strChannelRange, strCardType, IIf(card.CardBox > 0, card.CardBox.ToString(), String.Empty), "$LangKey_Slot", (card.CardSlotNumber + 1).ToString()}))
                    End If


                Else
                    strTitle = SetLanguageKey("LangKey_Card", New List(Of String)(New String() {card.CardEnumNum + 1, strChannelRange, strCardType, IIf(card.CardBox > 0, card.CardBox.ToString(), String.Empty), "", ""}))
                End If
                ' Row ranges are inclusive, so the next card starts right after the last channel
                ' of this one.
                AddRowToSecondaryMDTTable(rowIndex, rowIndex + (CardNumChannels - 1), strTitle, String.Empty, String.Empty, String.Empty, String.Empty, String.Empty, NA)
                rowIndex += CardNumChannels
            Next

            Return True
        Catch ex As Exception
            WriteErrorToFile("cPlatinumProDevicesTableBaseClass", "PrepareSecondaryMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns Nothing when the card kind is installed, allowing the menu to show; otherwise it
    ''' returns a not-installed message key carrying the table name.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        Return IIf(m_objConfigurator.CardExist(CardKind), Nothing, $"LangKey_CardIsNotInstalled||{TableName}")
    End Function
    ''' <summary>
    ''' Sends the data using the table delay time, then marks the helper as saved and refreshes it
    ''' whatever the result, so the next UpdateDevices skips the rollback.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean
        Dim ret = TransmitData(Primery, offset, TableDelayTime)
        m_objHelper.IsAfterSave = True
        m_objHelper.UpdateData()
        Return ret
    End Function


End Class
