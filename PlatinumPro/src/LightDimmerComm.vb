' Maps each of ten RLED addresses on the dimmer control card to a light dimmer device and keeps
' the editing grid consistent with that map. InitializeTable asks the device group manager for
' every dimmer, building a list that pairs each device ID with a 1-based display number and a pool
' of dimmers not yet connected, and records which rows have a card box fitted. CopyData moves the
' ten IDs to or from the controller buffer, while ConvertDataFromStructureToDataTable and
' UpdateStruct translate between IDs and display numbers. CheckValidation runs per edited cell and
' uses the row-to-dimmer map filled by the grid conversion to keep one dimmer from being given to
' two rows.
Imports DalnoMex
Imports DevicesGroupsManager
Imports System.Xml.Serialization
Public Class LightDimmerComm
    Inherits cPlatinumProTable
    Private Const L_DIMMER_COMM As Byte = 10
    ''' <summary>
    ''' Device ID per RLED row, indexed 0 to 9; NONE_DEVICE_ID marks a row with no dimmer.
    ''' </summary>
    Private m_listIntLightDimmerID As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Pairs a device ID with its display number as text; the first entry pairs NONE_DEVICE_ID with
    ''' "0".
    ''' </summary>
    Public m_strListLightDimmer As List(Of KeyValuePair(Of Integer, String)) = New List(Of KeyValuePair(Of Integer, String))
    ''' <summary>
    ''' Dimmers that were not connected to anything when the table was initialised.
    ''' </summary>
    Private m_intAvalableLightDimmers As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Working pool for editing: the free dimmers plus every dimmer already assigned to a row when
    ''' the grid is filled.
    ''' </summary>
    Private m_intAvalableLightDimmersCopy As List(Of Integer) = New List(Of Integer)
    ''' <summary>
    ''' Row number to the device ID that row currently claims while the grid is being edited.
    ''' </summary>
    Private notAvalibleLightDimmersTemp As Dictionary(Of Integer, Integer) = New Dictionary(Of Integer, Integer)
    ''' <summary>
    ''' Row number to the box type of the card serving that row, 0 when no card covers it.
    ''' </summary>
    Protected m_listRledCardBox As Dictionary(Of Integer, Short) = New Dictionary(Of Integer, Short)


    Public Property LightDimmers() As List(Of Integer)
        Get
            Return m_listIntLightDimmerID
        End Get
        Set(ByVal value As List(Of Integer))
            m_listIntLightDimmerID = value
        End Set
    End Property

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 237
        m_boolReadTableSizeFromController = True
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim maxCurtain As Integer
        Dim CurtainCounter As Integer
        Dim devId As DeviceID

        ' Display value 0 maps back to NONE_DEVICE_ID in UpdateStruct and CheckValidation.
        m_strListLightDimmer.Add(New KeyValuePair(Of Integer, String)(m_objDevicesGroupsManager.NONE_DEVICE_ID, _
                                                                     0))

        ' CopyData's receive path appends, so the list must start empty.
        m_listIntLightDimmerID.Clear()
        maxCurtain = m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Output)
        For CurtainCounter = 1 To maxCurtain

            devId.GroupID = m_objDevicesGroupsManager.GetGroupID("LightDimmer", TypeOfIO.Output)
            ' The device number is zero-based, while the display number added below is the 1-based
            ' counter, e.g. counter 3 gives device number 2 and display "3".
            devId.DeviceNumber = CurtainCounter - 1
            devId.IOType = DeviceIOType.Other

            If m_objDevicesGroupsManager.IsDeviceConnected(devId.DeviceID) = False Then
                m_intAvalableLightDimmers.Add(devId.DeviceID)
            End If
            m_strListLightDimmer.Add(New KeyValuePair(Of Integer, String)(devId.DeviceID, _
                                                                         CurtainCounter))

        Next

        ' Every row starts with box type 0.
        m_listRledCardBox.Clear()
        For i = 0 To 9
            m_listRledCardBox.Add(i, 0)
        Next

        For i = 0 To m_objConfigurator.TotalRledsCard - 1
            Dim box_type As Byte = m_objConfigurator.CardBoxByCardNumber(CARD_KIND.L_DIMMER_CONTROL, i)
            ' Box type n claims rows 2n-2 and 2n-1, e.g. type 3 marks rows 4 and 5 with 3; other
            ' types change nothing. Remove comes before Add because Add throws on an existing key.
            Select Case box_type
                Case 1
                    m_listRledCardBox.Remove(0)
                    m_listRledCardBox.Remove(1)
                    m_listRledCardBox.Add(0, box_type)
                    m_listRledCardBox.Add(1, box_type)
                Case 2
                    m_listRledCardBox.Remove(2)
                    m_listRledCardBox.Remove(3)
                    m_listRledCardBox.Add(2, box_type)
                    m_listRledCardBox.Add(3, box_type)
                Case 3
                    m_listRledCardBox.Remove(4)
                    m_listRledCardBox.Remove(5)
                    m_listRledCardBox.Add(4, box_type)
                    m_listRledCardBox.Add(5, box_type)
                Case 4
                    m_listRledCardBox.Remove(6)
                    m_listRledCardBox.Remove(7)
                    m_listRledCardBox.Add(6, box_type)
                    m_listRledCardBox.Add(7, box_type)
                Case 5
                    m_listRledCardBox.Remove(8)
                    m_listRledCardBox.Remove(9)
                    m_listRledCardBox.Add(8, box_type)
                    m_listRledCardBox.Add(9, box_type)
            End Select
        Next

        ' Resets the edit state so edits work on a copy and leave the original pool untouched.
        notAvalibleLightDimmersTemp.Clear()
        m_intAvalableLightDimmersCopy.Clear()
        m_intAvalableLightDimmersCopy.AddRange(m_intAvalableLightDimmers)
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim intCurtainID As Integer
        Dim i As Byte
        Dim help_index As Integer = 1

        ' Sending reads rows 0 to 9, so the list needs ten entries; receiving appends ten IDs in
        ' buffer order.
        For i = 0 To 9
            If data_direction = DataDirection.SendToController Then

                intCurtainID = m_listIntLightDimmerID(i)
                Utilities.ElementConverterA(conv_buf, m_listIntLightDimmerID(i), data_direction, help_index)
            Else
                Utilities.ElementConverterA(conv_buf, intCurtainID, data_direction, help_index)
                m_listIntLightDimmerID.Add(intCurtainID)
            End If
        Next
    End Sub
    Public Overrides Function TableMenuCanBeDisplay() As String
        Dim msg As String = String.Empty
        ' A non-empty message key blocks the table menu; an empty string lets it display.
        If m_objConfigurator.CardExist(CARD_KIND.L_DIMMER_CONTROL) = False Then
            msg = "COMMON_Message_Rled"
        End If
        TableMenuCanBeDisplay = msg
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 10
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' The claimed-row map is rebuilt from the stored IDs each time the grid is filled.
        notAvalibleLightDimmersTemp.Clear()

        For i = 0 To 9
            dg_table.AddData(Utilities.LANG_KEY_RLED_ADDRESS(i), i, LDimmerColumns.LCol_Number)
            If m_listIntLightDimmerID(i) <> m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                dg_table.AddData(m_objDevicesGroupsManager.DeviceNumber(m_listIntLightDimmerID(i)), i, LDimmerColumns.LCol_DimmerID)
                notAvalibleLightDimmersTemp.Add(i, m_listIntLightDimmerID(i))
                ' An assigned dimmer joins the pool so that once its row is cleared to 0, another
                ' row can take it.
                m_intAvalableLightDimmersCopy.Add(m_listIntLightDimmerID(i))
                ' Status shows 0 when the row has no card box, otherwise 1, whether or not a
                ' dimmer is assigned.
                If m_listRledCardBox(i) = CARD_BOX.NOT_EXIST Then
                    dg_table.AddData(0, i, LDimmerColumns.LCol_Status)

                Else
                    dg_table.AddData(1, i, LDimmerColumns.LCol_Status)
                End If
            Else
                dg_table.AddData(0, i, LDimmerColumns.LCol_DimmerID)
                If m_listRledCardBox(i) = CARD_BOX.NOT_EXIST Then
                    dg_table.AddData(0, i, LDimmerColumns.LCol_Status)
                Else
                    dg_table.AddData(1, i, LDimmerColumns.LCol_Status)
                End If

            End If
        Next
        MyBase.UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        For i = 0 To 9
            ' The cell goes through CByte, then the list entry whose text parses to the same
            ' number gives the ID, e.g. cell 2 gives the second dimmer's ID and 0 gives
            ' NONE_DEVICE_ID. First throws when no entry matches.
            Dim dev_id = CByte(dg_table.Item(i, LDimmerColumns.LCol_DimmerID))
            m_listIntLightDimmerID(i) = Me.m_strListLightDimmer.First(Function(ByVal x As KeyValuePair(Of Integer, String)) CDbl(x.Value) = dev_id).Key
        Next
    End Sub
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        ' Changes go to a copy of the table before the edit, so a rejected value leaves the cell
        ' as it was.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.CHECK_VALID_SUCCESS
        m_objCheckValidationResult.ErrorMsg = ""

        If MyBase.CheckDefaultValidation(value) <> CheckValidErrorCodes.CHECK_VALID_SUCCESS Then Return m_objCheckValidationResult


        ' Zero means no dimmer, and it is accepted without an availability check. The row is
        ' recorded as holding no dimmer, so the one it held is free for other rows.
        If value = 0 Then

            Dim closeCommandId As Integer

            ' Finds the key of the "0" entry, i.e. NONE_DEVICE_ID; ElementAtOrDefault gives 0 if
            ' no entry matches.
            closeCommandId = (From x In Me.m_strListLightDimmer
                            Where x.Value = value
                            Select x.Key).ElementAtOrDefault(0)

            If notAvalibleLightDimmersTemp.ContainsKey(row_num) Then
                notAvalibleLightDimmersTemp(row_num) = closeCommandId
            Else
                notAvalibleLightDimmersTemp.Add(row_num, closeCommandId)
            End If

            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            Return m_objCheckValidationResult

        End If ' value = 0


        Dim openCommandId As Integer

        ' Display number to device ID, 0 when the number has no dimmer.
        openCommandId = (From x In Me.m_strListLightDimmer
                         Where x.Value = value
                         Select x.Key).ElementAtOrDefault(0)

        ' Accepted only when no row already claims that dimmer and it is in the editing pool.
        If notAvalibleLightDimmersTemp.ContainsValue(openCommandId) = False AndAlso m_intAvalableLightDimmersCopy.Contains(openCommandId) Then

            If notAvalibleLightDimmersTemp.ContainsKey(row_num) Then
                notAvalibleLightDimmersTemp(row_num) = openCommandId
            Else
                notAvalibleLightDimmersTemp.Add(row_num, openCommandId)
            End If

            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

        Else

            ' Otherwise the first pool dimmer claimed by no row replaces the typed value. For
            ' example, if row 1 holds "2" and "3" is free, typing 2 in row 4 writes 3. If none is
            ' free, the cell keeps its earlier value.
            For Each Cmd As String In m_intAvalableLightDimmersCopy

                If notAvalibleLightDimmersTemp.ContainsValue(Cmd) = False Then

                    help_array(row_num, col_num) = Me.m_strListLightDimmer.First(Function(ByVal x As KeyValuePair(Of Integer, String)) x.Key = Cmd).Value
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = Me.m_strListLightDimmer.First(Function(ByVal x As KeyValuePair(Of Integer, String)) x.Key = Cmd).Value

                    If notAvalibleLightDimmersTemp.ContainsKey(row_num) Then
                        notAvalibleLightDimmersTemp(row_num) = CInt(Cmd)
                    Else
                        notAvalibleLightDimmersTemp.Add(row_num, CInt(Cmd))
                    End If
                    Exit For
                End If
            Next

        End If

        ' The error code stays CHECK_VALID_SUCCESS on every path after the default check,
        ' including substitution and no change.
        Return m_objCheckValidationResult

    End Function
End Class
