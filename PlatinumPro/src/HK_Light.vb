' Maps a controller's light data onto one of three byte layouts and shows it in a grid. The layout
' is chosen by Table_Version: 0 to 2, 3, or any other value. InitializeTable must run first: it
' allocates the matching structure, sets the record size and builds one row-label key per light.
' CopyData, SetRowsAndColsNum, the Convert methods and InsertDataToTableRows then pick the same
' structure by the same version ranges. CopyData moves fields between conv_buf and the structure
' in layout order, and the display methods turn raw bytes into grid text, with 255 shown as "---".
' HK_LightTouchNew holds no data of its own and fills its single row through a related
' HK_LightBaseNew object.
Imports DalnoMex

Public Class HK_LightBase
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Only the structure matching Table_Version is allocated; the other two keep Nothing arrays,
    ''' so each method must pick by the same version ranges as InitializeTable.
    ''' </summary>
    Protected m_structHK As HK_Light_Struct
    Protected m_structHKVer3 As HK_Light_StructVer3
    Protected m_structHKVer5 As HK_Light_StructVer5
    ''' <summary>
    ''' Public copy of the table version, set at the end of InitializeTable.
    ''' </summary>
    Public m_intTableVersion As Integer
    ''' <summary>
    ''' Grid row label keys "RelayCode_LIGHT||n", with n starting at 1; their count sets how many
    ''' rows the Convert methods fill. InitializeTable appends to this list without clearing it
    ''' first.
    ''' </summary>
    Protected m_strListLightMultiLang As New List(Of String)
    ''' <summary>
    ''' Fixed slot count for the version-5 target and current arrays when the memory version is
    ''' outside 1 to 16. It is also the base for the slot offset in
    ''' ConvertDataFromStructureToDataTable5.
    ''' </summary>
    Private TOTAL_LIGHT_COMM As Byte = 10

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 120
        m_objDtForDownGrid = New DataTable()
    End Sub

    ''' <summary>
    ''' Calls the base first, then reads Table_Version and the device-group counts to pick and size
    ''' the structure and build the row labels.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Select Case Table_Version

            Case 0 To 2
                ' Versions 0 to 3 size all three arrays by the "Light" command-group count.
                m_structHK = New HK_Light_Struct(m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command))
                struct_size = Utilities.sizeof(m_structHK)

            Case 3
                m_structHKVer3 = New HK_Light_StructVer3(m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command))
                struct_size = Utilities.sizeof(m_structHKVer3)

            Case Else

                ' Memory versions 1 to 16 size the arrays by the dimmer count. Any other memory
                ' version uses the fixed TOTAL_LIGHT_COMM slots, so there are 10 slots even if
                ' only 4 lights exist.
                If m_intMemoryVersion >= 1 AndAlso m_intMemoryVersion <= 16 Then
                    m_structHKVer5 = New HK_Light_StructVer5(m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Command))
                    ' CopyData5 reads one relay per "Light" device, which may outnumber the dimmers.
                    ReDim m_structHKVer5.LightRelay(Math.Max(m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command), m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Command)))
                Else
                    m_structHKVer5 = New HK_Light_StructVer5(TOTAL_LIGHT_COMM)
                End If

                struct_size = Utilities.sizeof(m_structHKVer5)

        End Select

        ' The record size follows whichever structure was allocated above, so it must be set after
        ' that Select.
        m_intRecordSize = struct_size

        ' From version 4 on, the label count uses the same group choice as SetRowsAndColsNum:
        ' "Light" for HKTOUCH_CONTROLLER, "LightDimmer" otherwise. With 3 lights the keys run from
        ' RelayCode_LIGHT||1 to RelayCode_LIGHT||3.
        Select Case Table_Version
            Case 0 To 3
                For Index As Short = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command)
                    m_strListLightMultiLang.Add("RelayCode_LIGHT||" & Index)
                Next

            Case Else
                Dim strGroupName As String

                If m_enumPlatinumType = TableIDs.HKTOUCH_CONTROLLER Then
                    strGroupName = "Light"
                Else
                    strGroupName = "LightDimmer"
                End If

                For Index As Short = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup(strGroupName, TypeOfIO.Command)
                    m_strListLightMultiLang.Add("RelayCode_LIGHT||" & Index)
                Next

        End Select

        m_intTableVersion = m_enumTableVersion

    End Sub
    ''' <summary>
    ''' Dispatches on the same version ranges as InitializeTable; calling it before that method
    ''' would reach an unallocated structure.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Select Case Table_Version
            Case 0 To 2
                CopyData1(data_direction)
            Case 3
                CopyData3(data_direction)
            Case Else
                CopyData5(data_direction)
        End Select

    End Sub
    ''' <summary>
    ''' Field order here is the order in conv_buf. With 2 lights it is SignalLight, LightSpike,
    ''' NaturalLight, relay 1, relay 2, target 1, target 2, current 1, current 2.
    ''' </summary>
    Public Sub CopyData1(ByVal data_direction As DataDirection)

        Utilities.ElementConverterA(conv_buf, m_structHK.SignalLight, data_direction)
        Utilities.ElementConverterA(conv_buf, m_structHK.LightSpike, data_direction)
        Utilities.ElementConverterA(conv_buf, m_structHK.NaturalLight, data_direction)

        ' Loops start at 1, matching the 1-based use of the ReDim-sized arrays, so element 0 is
        ' never transferred.
        For Index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command)
            Utilities.ElementConverterA(conv_buf, m_structHK.LightRelay(Index), data_direction)
        Next
        For Index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command)
            Utilities.ElementConverterA(conv_buf, m_structHK.LightTarget(Index), data_direction)
        Next
        For Index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command)
            Utilities.ElementConverterA(conv_buf, m_structHK.LightCurrent(Index), data_direction)
        Next

    End Sub
    ''' <summary>
    ''' Same layout as CopyData1, with LightTable inserted after NaturalLight.
    ''' </summary>
    Public Sub CopyData3(ByVal data_direction As DataDirection)

        Utilities.ElementConverterA(conv_buf, m_structHKVer3.SignalLight, data_direction)
        Utilities.ElementConverterA(conv_buf, m_structHKVer3.LightSpike, data_direction)
        Utilities.ElementConverterA(conv_buf, m_structHKVer3.NaturalLight, data_direction)

        ' When reached through CopyData the version is 3, so LightTable is included there.
        If Table_Version >= 3 Then
            Utilities.ElementConverterA(conv_buf, m_structHKVer3.LightTable, data_direction)
        End If

        For Index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command)
            Utilities.ElementConverterA(conv_buf, m_structHKVer3.LightRelay(Index), data_direction)
        Next
        For Index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command)
            Utilities.ElementConverterA(conv_buf, m_structHKVer3.LightTarget(Index), data_direction)
        Next
        For Index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command)
            Utilities.ElementConverterA(conv_buf, m_structHKVer3.LightCurrent(Index), data_direction)
        Next

    End Sub
    ''' <summary>
    ''' LightTable is always included. Relays follow the "Light" count, which InitializeTable
    ''' covered by widening LightRelay for memory versions 1 to 16. Targets and currents follow the
    ''' dimmer count or TOTAL_LIGHT_COMM, chosen by the same memory-version test that sized them.
    ''' </summary>
    Public Sub CopyData5(ByVal data_direction As DataDirection)

        Utilities.ElementConverterA(conv_buf, m_structHKVer5.SignalLight, data_direction)
        Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightSpike, data_direction)
        Utilities.ElementConverterA(conv_buf, m_structHKVer5.NaturalLight, data_direction)

        Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightTable, data_direction)

        For Index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command)
            Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightRelay(Index), data_direction)
        Next

        If m_intMemoryVersion >= 1 AndAlso m_intMemoryVersion <= 16 Then

            For Index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Command)
                Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightTarget(Index), data_direction)
            Next
            For Index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Command)
                Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightCurrent(Index), data_direction)
            Next

        Else
            ' Outside that memory range all TOTAL_LIGHT_COMM slots are transferred, whatever the
            ' actual light count, matching the fixed array size.
            For Index As Integer = 1 To TOTAL_LIGHT_COMM
                Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightTarget(Index), data_direction)
            Next
            For Index As Integer = 1 To TOTAL_LIGHT_COMM
                Utilities.ElementConverterA(conv_buf, m_structHKVer5.LightCurrent(Index), data_direction)
            Next
        End If

    End Sub
    ''' <summary>
    ''' Four columns: label, relay state, target percent and current percent, as filled by the
    ''' Convert methods. The row count uses the same group choice as the labels built in
    ''' InitializeTable.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4

        Select Case Table_Version
            Case 0 To 3
                m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Command)
            Case Else
                Dim GroupName As String

                If m_enumPlatinumType = TableIDs.HKTOUCH_CONTROLLER Then
                    GroupName = "Light"
                Else
                    GroupName = "LightDimmer"
                End If

                m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup(GroupName, TypeOfIO.Command)
        End Select
    End Sub

    ''' <summary>
    ''' Same version dispatch as CopyData, so the display reads the structure that CopyData filled.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Select Case Table_Version
            Case 0 To 2
                ConvertDataFromStructureToDataTable1(dg_table)
            Case 3
                ConvertDataFromStructureToDataTable3(dg_table)
            Case Else
                ConvertDataFromStructureToDataTable5(dg_table)
        End Select

    End Sub
    ''' <summary>
    ''' Grid row Index reads array element Index+1, since element 0 is unused.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTable1(ByRef dg_table As datagridTable)

        For Index As Integer = 0 To m_strListLightMultiLang.Count - 1

            dg_table.Item(Index, 0) = m_strListLightMultiLang(Index)
            ' A stored 255 shows as "---". Other relay values go through LANG_KEY_ON_OFF, and
            ' target and current values show as a number plus "%", so 80 becomes "80%".
            dg_table.Item(Index, 1) = IIf(m_structHK.LightRelay(Index + 1) = 255, "---", Utilities.LANG_KEY_ON_OFF(m_structHK.LightRelay(Index + 1)))
            dg_table.Item(Index, 2) = IIf(m_structHK.LightTarget(Index + 1) = 255, "---", CStr(m_structHK.LightTarget(Index + 1)) + "%")
            dg_table.Item(Index, 3) = IIf(m_structHK.LightCurrent(Index + 1) = 255, "---", CStr(m_structHK.LightCurrent(Index + 1)) + "%")

        Next

    End Sub

    ''' <summary>
    ''' Same mapping as version 1, read from the version-3 structure; LightTable does not appear in
    ''' this grid.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTable3(ByRef dg_table As datagridTable)

        For Index As Integer = 0 To m_strListLightMultiLang.Count - 1

            dg_table.Item(Index, 0) = m_strListLightMultiLang(Index)
            dg_table.Item(Index, 1) = IIf(m_structHKVer3.LightRelay(Index + 1) = 255, "---", Utilities.LANG_KEY_ON_OFF(m_structHKVer3.LightRelay(Index + 1)))
            dg_table.Item(Index, 2) = IIf(m_structHKVer3.LightTarget(Index + 1) = 255, "---", CStr(m_structHKVer3.LightTarget(Index + 1)) + "%")
            dg_table.Item(Index, 3) = IIf(m_structHKVer3.LightCurrent(Index + 1) = 255, "---", CStr(m_structHKVer3.LightCurrent(Index + 1)) + "%")

        Next

    End Sub
    ''' <summary>
    ''' The relay column is blanked past the light count only when the group is "Light", and the two
    ''' percent columns only when it is "LightDimmer". Any error is logged, and rows already written
    ''' stay in the grid.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTable5(ByRef dg_table As datagridTable)

        Try

            Dim strGroupName As String

            If m_enumPlatinumType = TableIDs.HKTOUCH_CONTROLLER Then
                strGroupName = "Light"
            Else
                strGroupName = "LightDimmer"
            End If

            Dim intTotalLights As Int16 = m_objDevicesGroupsManager.MaxDevicesInGroup(strGroupName, TypeOfIO.Command)

            ' Same memory-version test as InitializeTable, which decided how the arrays were sized.
            Dim intSlotOffset As Integer = TOTAL_LIGHT_COMM - intTotalLights
            ' With 10 slots and 10 lights the offset is 0, which gives the same mapping as the
            ' dimmer-sized case.
            If m_intMemoryVersion >= 1 AndAlso m_intMemoryVersion <= 16 Then intSlotOffset = 0

            For Index As Integer = 0 To m_strListLightMultiLang.Count - 1

                dg_table.Item(Index, 0) = m_strListLightMultiLang(Index)

                If strGroupName = "Light" AndAlso Index >= intTotalLights Then
                    dg_table.Item(Index, 1) = ""
                Else
                    ' The relay index takes no offset because relays are stored from element 1 in
                    ' both sizing cases.
                    dg_table.Item(Index, 1) = IIf(m_structHKVer5.LightRelay(Index + 1) = 255, "---", Utilities.LANG_KEY_ON_OFF(m_structHKVer5.LightRelay(Index + 1)))
                End If

                If strGroupName = "LightDimmer" AndAlso Index >= intTotalLights Then

                    dg_table.Item(Index, 2) = ""
                    dg_table.Item(Index, 3) = ""

                Else
                    ' With a TOTAL_LIGHT_COMM-sized array, rows map onto the last intTotalLights
                    ' slots. With 10 slots and 4 lights, row 0 reads element 7 and row 3 reads
                    ' element 10. With dimmer-count-sized arrays, row 0 reads element 1.
                    dg_table.Item(Index, 2) = IIf(m_structHKVer5.LightTarget(intSlotOffset + 1 + Index) = 255, "---", CStr(m_structHKVer5.LightTarget(intSlotOffset + 1 + Index)) + "%")
                    dg_table.Item(Index, 3) = IIf(m_structHKVer5.LightCurrent(intSlotOffset + 1 + Index) = 255, "---", CStr(m_structHKVer5.LightCurrent(intSlotOffset + 1 + Index)) + "%")
                End If

            Next

        Catch ex As Exception
            ' Only the message is logged and nothing is rethrown, so the caller sees a normal
            ' return.
            Utilities.WriteErrorToFile("HK_LightBase", "ConvertDataFromStructureToDataTable5", 0, 0, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Fills only row 0 with the flag bytes of the active structure; the ByRef index parameters are
    ''' neither read nor changed here.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, _
                                                ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

        Select Case Table_Version

            Case 0 To 2
                dg_table.Item(0, 0) = Utilities.LANG_KEY_ON_OFF(m_structHK.SignalLight)
                dg_table.Item(0, 1) = Utilities.LANG_KEY_ON_OFF(m_structHK.LightSpike)
                dg_table.Item(0, 2) = Utilities.LANG_KEY_ON_OFF(m_structHK.NaturalLight)

            Case 3
                dg_table.Item(0, 0) = Utilities.LANG_KEY_ON_OFF(m_structHKVer3.SignalLight)
                dg_table.Item(0, 1) = Utilities.LANG_KEY_ON_OFF(m_structHKVer3.LightSpike)
                dg_table.Item(0, 2) = Utilities.LANG_KEY_ON_OFF(m_structHKVer3.NaturalLight)


            Case Else
                dg_table.Item(0, 0) = Utilities.LANG_KEY_ON_OFF(m_structHKVer5.SignalLight)
                dg_table.Item(0, 1) = Utilities.LANG_KEY_ON_OFF(m_structHKVer5.LightSpike)
                dg_table.Item(0, 2) = Utilities.LANG_KEY_ON_OFF(m_structHKVer5.NaturalLight)
                ' Only the version-4-and-above layout adds a fourth cell, LightTable, shown
                ' through the feed/no-feed key rather than on/off.
                dg_table.Item(0, 3) = Utilities.LANG_KEY_FEED_NO_FEED(m_structHKVer5.LightTable)

        End Select

        ' Runs for every version, after row 0 has been filled.
        Me.UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' Layout for versions 0 to 2. ReDim(TotalLights) gives each array TotalLights+1 elements, and
    ''' the copy and display code uses indices 1 to TotalLights.
    ''' </summary>
    Protected Structure HK_Light_Struct

        Dim SignalLight As Byte
        Dim LightSpike As Byte
        Dim NaturalLight As Byte
        Dim LightRelay() As Byte
        Dim LightTarget() As Byte
        Dim LightCurrent() As Byte

        Sub New(ByVal TotalLights As Integer)

            ReDim LightRelay(TotalLights)
            ReDim LightTarget(TotalLights)
            ReDim LightCurrent(TotalLights)

        End Sub

    End Structure
    ''' <summary>
    ''' Layout for version 3: the earlier fields plus the LightTable byte.
    ''' </summary>
    Protected Structure HK_Light_StructVer3

        Dim SignalLight As Byte
        Dim LightSpike As Byte
        Dim NaturalLight As Byte
        Dim LightTable As Byte
        Dim LightRelay() As Byte
        Dim LightTarget() As Byte
        Dim LightCurrent() As Byte

        Sub New(ByVal TotalLights As Integer)

            ReDim LightRelay(TotalLights)
            ReDim LightTarget(TotalLights)
            ReDim LightCurrent(TotalLights)

        End Sub

    End Structure
    ''' <summary>
    ''' Layout for versions above 3. InitializeTable may widen LightRelay beyond TotalLights after
    ''' construction.
    ''' </summary>
    Protected Structure HK_Light_StructVer5

        Dim SignalLight As Byte
        Dim LightSpike As Byte
        Dim NaturalLight As Byte
        Dim LightTable As Byte
        Dim LightRelay() As Byte
        Dim LightTarget() As Byte
        Dim LightCurrent() As Byte

        Sub New(ByVal TotalLights As Integer)

            ReDim LightRelay(TotalLights)
            ReDim LightTarget(TotalLights)
            ReDim LightCurrent(TotalLights)

        End Sub

    End Structure

End Class

''' <summary>
''' Adds nothing to HK_LightBase and behaves the same under its own type name.
''' </summary>
Public Class LightsBroiler : Inherits HK_LightBase
End Class

''' <summary>
''' Adds nothing to HK_LightBase and behaves the same under its own type name.
''' </summary>
Public Class LightsLayers : Inherits HK_LightBase
End Class


''' <summary>
''' Single-row light table whose values come from a related HK_LightBaseNew object; it reads nothing
''' itself and only filters its metadata.
''' </summary>
Public Class HK_LightTouchNew : Inherits cPlatinumProTable

    Protected m_objLight_Base As HK_LightBaseNew

    Public Sub New()
        MyBase.new()
        m_intTableCommandID = 234

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Looks up the related object by class name. ConvertDataFromStructureToDataTable and
        ' PrepareMDT both use it, so this must run before them.
        m_objLight_Base = Me.CreateObjectReference("HK_LightBaseNew", True, True)

    End Sub
    ''' <summary>
    ''' Reports success without touching any buffer; the values shown come from m_objLight_Base.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primary As Byte, ByVal offset As UShort) As Boolean
        Return True
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' One row, matching the single row that InsertDataToTableRows fills on the related object.
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' Literals passed to ByRef parameters become temporaries in VB, so any change made to them
        ' is dropped.
        m_objLight_Base.InsertDataToTableRows(dg_table, 0, 0, 0, 0, Nothing)

    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        Try
            ' At related-table version 2 and above, with feed-in-cycle off, every metadata row
            ' whose FieldName contains "_Light_Table" is removed. Select returns an array, so rows
            ' can be removed while looping over it.
            If m_objLight_Base.m_intTableVersion >= 2 Then

                If m_boolFeedCycleInCycle = False Then


                    Dim matches = MetadataTable.Select(String.Format("{0} Like '%{1}%'", "FieldName", "_Light_Table"))

                    For Each row As DataRow In matches
                        MetadataTable.Rows.Remove(row)
                    Next

                End If

            End If
            Return True

        Catch ex As Exception
            ' Logs the full exception text and returns False instead of throwing.
            Utilities.WriteErrorToFile("HK_LightTouch", "PrepareMDT", 0, 0, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            Return False

        End Try

    End Function
End Class
