' Edits a controller table of 30 ventilation levels. For each variable-speed fan it holds a speed
' percentage per level and, from Version2, a cycle state per level; Version3 with a PTSOM card
' also carries a 30-entry pressure column. InitializeTable sets the record size and fan count for
' the version. CopyDataForReceive unpacks conv_buf into per-fan FanData keyed by fan code and
' counts grid columns, and ConvertDataFromStructureToDataTable lays this out as a 30-row grid.
' Edited cells pass GetMinMaxValue and CheckValidation, UpdateStruct writes the grid back, and
' CopyDataForTransmit packs it into conv_buf in the layout it was read.
Imports DalnoMex
Public Class SpeedFanLevels
    Inherits VentilationTable

#Region " varibales "

    ''' <summary>
    ''' Per-fan level data: speed values and cycle states, both keyed by level number 1 to 30. A
    ''' lookup for a level with no entry throws KeyNotFoundException.
    ''' </summary>
    Private Class FanData
        Private _fanSpeedValues As New Dictionary(Of Byte, Byte)
        Private _fanCycleStates As New Dictionary(Of Byte, Byte)
        ''' <summary>
        ''' Every level starts as FAN_CONTINUES, so a fan whose buffer carries no cycle states
        ''' (Version1) never has a level treated as off.
        ''' </summary>
        Sub New()
            Dim i As Byte = 1
            Do
                _fanCycleStates.Add(i, FAN_CONTINUES)
                i += 1
            Loop While i <= 30
        End Sub
        Public ReadOnly Property FanSpeedValues As Dictionary(Of Byte, Byte)
            Get
                Return _fanSpeedValues
            End Get
        End Property
        Public ReadOnly Property FanCycleStates As Dictionary(Of Byte, Byte)
            Get
                Return _fanCycleStates
            End Get
        End Property
        ''' <summary>
        ''' Dictionary.Add throws if the level already has a value, so this is only for the first
        ''' fill after construction; edits go through UpateSpeedValue.
        ''' </summary>
        Sub AddSpeedValue(ByVal LevelNumber As Byte, ByVal SpeedValue As Byte)
            _fanSpeedValues.Add(LevelNumber, SpeedValue)
        End Sub
        ''' <summary>
        ''' Remove then Add replaces the value whether or not the level already exists.
        ''' </summary>
        Sub UpateSpeedValue(ByVal LevelNumber As Byte, ByVal SpeedValue As Byte)
            _fanSpeedValues.Remove(LevelNumber)
            _fanSpeedValues.Add(LevelNumber, SpeedValue)
        End Sub
        Sub UpdateCycleState(ByVal LevelNumber As Byte, ByVal CycleState As Byte)
            _fanCycleStates.Remove(LevelNumber)
            _fanCycleStates.Add(LevelNumber, CycleState)
        End Sub
        Function GetSpeedValue(ByVal LevelNumber As Byte) As Byte
            Return _fanSpeedValues(LevelNumber)
        End Function
        Function GetCycleState(ByVal LevelNumber As Byte) As Byte
            Return _fanCycleStates(LevelNumber)
        End Function
    End Class

    Private Class SpeedLevelStruct
        Public FanCode As UInt32
        Public FanValuePerLevel As New List(Of Byte)
    End Class

    Private Class SpeedLevelStructVer2
        Inherits SpeedLevelStruct
        Public FanCycleState As New List(Of Byte)
    End Class

    ''' <summary>
    ''' One display header per fan with a non-zero code, appended in receive order as "group name -
    ''' device number".
    ''' </summary>
    Dim m_listStrColumnsHeaders As New List(Of String)
    '[START] ver1.63(1602)
    Dim m_intTotalSpeedFan As Byte
    '[END] ver1.63(1602)
    '[START] ver1.60
    Dim m_intTotalSpeedFanAnalogOut As Integer
    ''' <summary>
    ''' Set only in InitializeTable's Version3 branch; otherwise it keeps its earlier value, zero on
    ''' a new instance. It is subtracted from NON_DEVICES_COLUMNS, so it moves where fan columns
    ''' start.
    ''' </summary>
    Dim m_intTotalSpeedFanVirtualCard As Integer
    '[END] ver1.60
    '[START]ver1.40(1417)
    Dim m_listObjFansData As New Dictionary(Of Integer, FanData)
    '[END]ver1.40(1417)
    Private Const FAN_OFF As Byte = 0
    Private Const FAN_CYCLE As Byte = 2
    ''' <summary>
    ''' Default cycle state for every level. Only FAN_OFF (0) changes how a level is handled: that
    ''' fan's cell is shown empty and gets a secondary metadata row.
    ''' </summary>
    Private Const FAN_CONTINUES As Byte = 1
    ''' <summary>
    ''' One pressure byte per level, 30 entries, used only for Version3 with a PTSOM card; shown in
    ''' and read back from the grid's last column.
    ''' </summary>
    Private m_listPressureList As New List(Of Byte)
    ''' <summary>
    ''' Fan codes in the order received, including zero codes that get no grid column.
    ''' </summary>
    Private m_listObjFansCode As New List(Of UInt32)
    Private m_strFanPressEnum() As String
    ''' <summary>
    ''' Grid index of the first fan column; columns 0 to 2 hold level number, tunnel flag and air
    ''' capacity.
    ''' </summary>
    Private NON_DEVICES_COLUMNS As Byte
    ''' <summary>
    ''' Decimal prefix that marks a fan code as an MDF code; its digit count (5) is where
    ''' getDeviceNumberFromMDFCode starts reading.
    ''' </summary>
    Private MDF_Identifyer As Integer = 10066
    Public ReadOnly Property PressureList As List(Of Byte)
        Get
            Return m_listPressureList
        End Get
    End Property

    Public ReadOnly Property FansCodeList As List(Of UInt32)
        Get
            Return m_listObjFansCode
        End Get
    End Property
#End Region

    ''' <summary>
    ''' Sets the table command ID (68, also passed to every error log) and flags that headers are
    ''' shown, the table can be sent and its size is read from the controller.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 68
        _ShowColumnsHeader = True
        enable_send_to = True
        m_boolReadTableSizeFromController = True
    End Sub

    ''' <summary>
    ''' Returns String.Empty when the menu can be shown, otherwise a language key. Version1 needs a
    ''' connected TunnelFan inverter, Version2 a TunnelFan or ExhaustFan on AnalogExtensionNew,
    ''' Version3 either group on AnalogExtensionNew or PTSOM.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        Select Case Table_Version
            Case EnumTableVersion.Version1
                If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.Inverter) Then
                    Return "LangKey_VarSpeedFanDeviceNotDefined"
                Else
                    Return String.Empty
                End If
            Case EnumTableVersion.Version2
                If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.Inverter, AnalogExtensionNew) AndAlso Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.Inverter, AnalogExtensionNew) Then
                    Return "LangKey_VarSpeedFanDeviceNotDefined"
                Else
                    Return String.Empty
                End If
                '[START] ver1.60
            Case EnumTableVersion.Version3
                If Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.Inverter, AnalogExtensionNew) AndAlso Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.Inverter, AnalogExtensionNew) AndAlso Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.Inverter, PTSOM) AndAlso Not m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.Inverter, PTSOM) Then
                    Return "LangKey_VarSpeedFanDeviceNotDefined"
                Else
                    Return String.Empty
                End If
                '[END] ver1.60
            Case Else
                ' Any other version gets three keys joined as
                ' "LangKey_ParametersOnly_2||$LangKey_General||$LangKey_Error".
                Return String.Format("LangKey_ParametersOnly_2{0}$LangKey_General{1}$LangKey_Error", "||", "||")
        End Select
    End Function
    ''' <summary>
    ''' Must run before CopyDataForReceive: it zeroes m_intTableTotalColumns, which receive then
    ''' adds to, and sets m_intTotalSpeedFan, the number of fan records read and written.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTableTotalColumns = 0
        Select Case Table_Version
            Case EnumTableVersion.Version1
                m_intRecordSize = 11 + 23
                ' Version1 counts the VariableSpeedFan group, while TableMenuCanBeDisplay checks
                ' the TunnelFan group.
                m_intTotalSpeedFan = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("VariableSpeedFan", TypeOfIO.Inverter)
                '[START] ver1.63(1602)
            Case EnumTableVersion.Version2
                m_intRecordSize = 11 + 53
                m_intTotalSpeedFanAnalogOut = m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", AnalogExtensionNew) + m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", AnalogExtensionNew)
                m_intTotalSpeedFan = m_intTotalSpeedFanAnalogOut
                '[START] ver1.60
            Case EnumTableVersion.Version3
                m_intRecordSize = 11 + 83
                m_intTotalSpeedFanAnalogOut = m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", AnalogExtensionNew) + m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", AnalogExtensionNew)
                m_intTotalSpeedFanVirtualCard = m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("TunnelFan", PTSOM) + m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("ExhaustFan", PTSOM)
                If m_objConfigurator.CardExist(PTSOM) Then
                    m_intTableTotalColumns += 1 'This column will cotain the fixed values for the pressure switch(es)
                End If
                m_intTotalSpeedFan = m_intTotalSpeedFanAnalogOut + m_intTotalSpeedFanVirtualCard
                '[END] ver1.60
        End Select
        If m_objConfigurator.CardExist(PTSOM) Then
            NON_DEVICES_COLUMNS = 4
        Else
            NON_DEVICES_COLUMNS = 3
        End If
        ' Example: with a PTSOM card and one virtual-card fan, 4 - 1 = 3; without PTSOM and no
        ' virtual-card fans it stays 3.
        NON_DEVICES_COLUMNS -= m_intTotalSpeedFanVirtualCard
    End Sub

    '[START]ver1.40(1417)
    '[START] ver1.60
    Protected Overrides Sub CopyDataForReceive()
        ' Index is passed to every ElementConverterA call as the buffer position, starting at 1.
        ' Fields are read in this exact order: 30 pressure bytes (Version3 with PTSOM), then per
        ' fan a UInt32 code, 30 speed bytes and, from Version2, 30 cycle-state bytes.
        Dim Index As Integer = 1, FanCode As UInt32, ItemValue As Byte, CurrentFanData As FanData = Nothing
        Dim PressuresColums As Byte
        Try
            ' The three collections are rebuilt from scratch. Headers and m_intTableTotalColumns
            ' are only added to here, so the column count depends on InitializeTable having zeroed
            ' it.
            m_listObjFansData.Clear()
            m_listPressureList.Clear()
            m_listObjFansCode.Clear()
            If m_enumTableVersion >= EnumTableVersion.Version3 AndAlso m_objConfigurator.CardExist(PTSOM) Then
                For j As Integer = 1 To 30
                    Utilities.ElementConverterA(conv_buf, PressuresColums, DataDirection.Receive, Index)
                    m_listPressureList.Add(PressuresColums)
                Next
            End If
            For i As Integer = 1 To m_intTotalSpeedFan
                Utilities.ElementConverterA(conv_buf, FanCode, DataDirection.Receive, Index)
                m_listObjFansCode.Add(FanCode) 'The codes will keep in the same sort as the fans is created 'ver1.63(1603)
                CurrentFanData = New FanData()
                For j As Integer = 1 To 30
                    Utilities.ElementConverterA(conv_buf, ItemValue, DataDirection.Receive, Index)
                    ' Levels are dictionary keys 1 to 30, while grid rows are 0 to 29.
                    CurrentFanData.AddSpeedValue(j, ItemValue)
                Next
                ' Version1 buffers hold no cycle states, so those fans keep FAN_CONTINUES for
                ' every level.
                If m_enumTableVersion >= EnumTableVersion.Version2 Then
                    For j As Integer = 1 To 30
                        Utilities.ElementConverterA(conv_buf, ItemValue, DataDirection.Receive, Index)
                        CurrentFanData.UpdateCycleState(j, ItemValue)
                    Next
                End If
                ' A zero code is still stored in m_listObjFansData but gets no header and no grid
                ' column.
                If FanCode > 0 Then
                    m_listStrColumnsHeaders.Add(m_objDevicesGroupsManager.GroupNameForDisplay(FanCode) & " - " & m_objDevicesGroupsManager.DeviceNumber(FanCode).ToString)
                    m_intTableTotalColumns += 1
                End If
                ' Keyed by code, so a repeated code, including two zero codes, makes Add throw;
                ' the Catch logs and rethrows.
                m_listObjFansData.Add(FanCode, CurrentFanData)
            Next
            ' Adds the three fixed columns. Example: Version3 with PTSOM and two non-zero fans
            ' gives 1 + 2 + 3 = 6 columns, with index 5 the pressure column.
            m_intTableTotalColumns += 3
        Catch Ex As Exception
            Utilities.WriteErrorToFile("SpeedFanLevels", "CopyDataForReceive", m_intControllerID, m_intTableCommandID, Ex.ToString)
            Throw
        End Try
    End Sub
    '[END] ver1.60
    '[END]ver1.40(1417)

    '[START] ver1.60
    Protected Overrides Sub CopyDataForTransmit()
        ' Writes the layout CopyDataForReceive reads. m_listPressureList needs 30 entries and
        ' m_listObjFansData at least m_intTotalSpeedFan entries, or a lookup fails and the
        ' exception is logged and rethrown.
        Dim Index As Integer = 1, CurrentFanData As New FanData, CurrentPressureValue As Byte
        Try
            If m_enumTableVersion >= EnumTableVersion.Version3 AndAlso m_objConfigurator.CardExist(PTSOM) Then
                For j As Integer = 0 To 29
                    CurrentPressureValue = CByte(m_listPressureList(j))
                    Utilities.ElementConverterA(conv_buf, CurrentPressureValue, DataDirection.Transmit, Index)
                Next
            End If
            For i As Integer = 1 To m_intTotalSpeedFan
                '[END] ver1.60
                CurrentFanData = m_listObjFansData.Values(i - 1)
                ' Fans are taken by position in the dictionary's enumeration order, and each code
                ' is paired with the values at the same position.
                Utilities.ElementConverterA(conv_buf, m_listObjFansData.Keys(i - 1), DataDirection.Transmit, Index)
                For j As Integer = 1 To 30
                    Utilities.ElementConverterA(conv_buf, CurrentFanData.GetSpeedValue(j), DataDirection.Transmit, Index)
                Next
                If m_enumTableVersion >= EnumTableVersion.Version2 Then
                    For j As Integer = 1 To 30
                        Utilities.ElementConverterA(conv_buf, CurrentFanData.GetCycleState(j), DataDirection.Transmit, Index)
                    Next
                End If
            Next
        Catch Ex As Exception
            Utilities.WriteErrorToFile("SpeedFanLevels", "CopyDataForTransmit", m_intControllerID, m_intTableCommandID, Ex.ToString)
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Orders metadata rows by FromCol and adds a row per connected device on the version's card
    ''' types. It drops the pressure row when there is no pressure column: always in Version2, and
    ''' in Version3 without PTSOM. Errors are logged and returned as False.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            OrderMDTByColumn("FromCol")
            Select Case Table_Version
                Case EnumTableVersion.Version1
                    AddDevicesRowsToMDT(TypeOfIO.Inverter)
                Case EnumTableVersion.Version2
                    AddDevicesRowsToMDT(AnalogExtensionNew)
                    RemoveRowMDTByFieldName("SpeedFanLevels_Press")
                Case EnumTableVersion.Version3
                    AddDevicesRowsToMDT(AnalogExtensionNew, PTSOM)
                    If Not m_objConfigurator.CardExist(PTSOM) Then
                        RemoveRowMDTByFieldName("SpeedFanLevels_Press")
                    End If
            End Select

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("SpeedFanLevels", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the four digits right after the MDF_Identifyer prefix, subtracts 3302, divides by 256
    ''' and adds 1. Example: 100663558 gives 3558, and (3558 - 3302) / 256 + 1 = 2. CInt rounds half
    ''' to even, so 3430 gives 0.5, which rounds to 0, giving 1. The code needs at least nine digits
    ''' or Substring throws.
    ''' </summary>
    Private Function getDeviceNumberFromMDFCode(ByVal Fan_Code As Integer) As Integer
        Dim FanTypeOffset As Integer = 3302
        Return CInt((CInt(Fan_Code.ToString.Substring(MDF_Identifyer.ToString.Length, 4)) - FanTypeOffset) / 256 + 1)
    End Function

    ''' <summary>
    ''' Adds a secondary metadata row for every fan cell whose level is FAN_OFF, the same cells
    ''' ConvertDataFromStructureToDataTable leaves empty. Metadata row ColID supplies the field name
    ''' of that fan column.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            Dim ColID As Integer, FanData As FanData, LevelNumber As Integer, FanCode As Integer
            FanData = New FanData
            CleanSecondaryMDTTable()
            If m_objConfigurator.CardExist(PTSOM) Then
                ' With PTSOM the last column holds pressure, so fan columns end at total - 2.
                For i As Integer = NON_DEVICES_COLUMNS To m_intTableTotalColumns - 2 'start after device pressure switch is handeled separatedly
                    ColID = i

                    ' Column i maps to the entry at position i - NON_DEVICES_COLUMNS in
                    ' m_listObjFansData's enumeration order, the same mapping display and
                    ' UpdateStruct use.
                    FanData = m_listObjFansData.Values(i - NON_DEVICES_COLUMNS)
                    FanCode = m_listObjFansData.Keys(i - NON_DEVICES_COLUMNS)
                    Dim IsMDFCode As Boolean = FanCode.ToString.StartsWith(MDF_Identifyer.ToString)

                    For ii As Integer = 0 To 29
                        LevelNumber = ii + 1
                        If FanData.GetCycleState(LevelNumber) = FAN_OFF Then
                            Dim fieldname As String = CStr(Me.MetadataTable.Rows(ColID)("FieldName"))

                            If IsMDFCode Then
                                Dim Device_Number As Integer = getDeviceNumberFromMDFCode(FanCode)
                                ' The header becomes "^ n" with the device number, but only for a
                                ' fan with at least one level off.
                                Me.MetadataTable.Rows(ColID)("HeaderText") = String.Format("^ {0}", Device_Number)
                            End If
                            AddRowToSecondaryMDTTable(ii, ii, String.Empty, String.Empty, String.Empty, fieldname)
                        End If
                    Next 'End of current Fan codes' levels values
                Next  'End of fan codes iteration
            Else

                ' Without PTSOM every column from NON_DEVICES_COLUMNS to the last holds a fan.
                For i As Integer = NON_DEVICES_COLUMNS To m_intTableTotalColumns - 1
                    ColID = i

                    FanData = m_listObjFansData.Values(i - NON_DEVICES_COLUMNS)
                    For ii As Integer = 0 To 29
                        LevelNumber = ii + 1
                        If FanData.GetCycleState(LevelNumber) = FAN_OFF Then
                            Dim fieldname As String = CStr(Me.MetadataTable.Rows(ColID)("FieldName"))
                            AddRowToSecondaryMDTTable(ii, ii, String.Empty, String.Empty, String.Empty, fieldname)
                        End If
                    Next 'End of current Fan codes' levels values
                Next  'End of fan codes iteration
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("SpeedFanLevels", "PrepareSecondaryMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function
    '[START] ver1.60
    Public Overrides Sub SetRowsAndColsNum()
        ' One row per level; levels 1 to 30 map to rows 0 to 29.
        m_intTableTotalRows = 30
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        '[END] ver1.60
        Dim RowID As Integer, ColID As Integer, FanData As New FanData
        Try
            For i As Integer = 0 To 29
                Dim LevelNumber As Integer = i + 1
                dg_table.Item(i, 0) = LevelNumber
                ' Column 1 is 1 when the level is at or above FirstTunnelLevel, else 0; a
                ' FirstTunnelLevel of 0 makes every row 0. Example: FirstTunnelLevel 5 gives 0 for
                ' levels 1 to 4 and 1 from level 5 on.
                dg_table.AddData((IIf(LevelNumber >= m_objProgramSetup.FirstTunnelLevel And m_objProgramSetup.FirstTunnelLevel <> 0, 1, 0)), i, 1)
                ' Air capacity is computed from fan speeds, then replaced by the
                ' LevelsCFMdictionary entry when one exists. A failed lookup is swallowed and
                ' keeps the computed value.
                Dim CurrentCFMValue As Integer = CalculateLevelFanAirCapacity(LevelNumber)
                Try
                    CurrentCFMValue = LevelsCFMdictionary(LevelNumber)
                Catch ex As Exception

                End Try
                dg_table.Item(i, 2) = CurrentCFMValue
            Next

            If m_objConfigurator.CardExist(PTSOM) Then
                For i As Integer = NON_DEVICES_COLUMNS To m_intTableTotalColumns - 2
                    ColID = i
                    '[START]ver1.40(1417)
                    FanData = m_listObjFansData.Values(i - NON_DEVICES_COLUMNS)
                    '[END]ver1.40(1417)

                    For ii As Integer = 0 To 29
                        RowID = ii
                        Dim LevelNumber As Integer = ii + 1
                        ' A Nothing entry at this position leaves the whole column empty.
                        If IsNothing(FanData) Then
                            dg_table.Item(RowID, ColID) = Nothing
                        Else
                            ' From Version2 on, a level switched off shows empty instead of its
                            ' stored speed. And evaluates both sides, which still works because
                            ' every level has a cycle state.
                            If m_enumTableVersion >= EnumTableVersion.Version2 And FanData.GetCycleState(LevelNumber) = FAN_OFF Then
                                dg_table.Item(RowID, ColID) = Nothing
                            Else
                                '[START]ver1.20(1414)
                                dg_table.Item(RowID, ColID) = FanData.GetSpeedValue(LevelNumber)
                                '[END]ver1.20(1414)
                            End If
                        End If
                    Next
                Next
                ' Pressure values fill the last column row by row; an empty list leaves that
                ' column untouched.
                For i As Integer = 0 To m_listPressureList.Count - 1
                    dg_table.Item(i, m_intTableTotalColumns - 1) = m_listPressureList(i)
                Next

            Else
                'ver1.50
                For i As Integer = NON_DEVICES_COLUMNS To m_intTableTotalColumns - 1
                    ColID = i
                    '[START]ver1.40(1417)
                    FanData = m_listObjFansData.Values(i - NON_DEVICES_COLUMNS)
                    '[END]ver1.40(1417)

                    For ii As Integer = 0 To 29
                        RowID = ii
                        Dim LevelNumber As Integer = ii + 1
                        If IsNothing(FanData) Then
                            dg_table.Item(RowID, ColID) = Nothing
                        Else
                            If m_enumTableVersion >= EnumTableVersion.Version2 And FanData.GetCycleState(LevelNumber) = FAN_OFF Then
                                dg_table.Item(RowID, ColID) = Nothing
                            Else
                                '[START]ver1.20(1414)
                                dg_table.Item(RowID, ColID) = FanData.GetSpeedValue(LevelNumber)
                                '[END]ver1.20(1414)
                            End If
                        End If
                    Next
                Next
            End If

            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("SpeedFanLevels", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw
        End Try
    End Sub

    ''' <summary>
    ''' Sums each fan's capacity times its speed percentage for the level, over every entry
    ''' including zero-code fans. The total is an Integer, so each addition rounds half to even.
    ''' Example: capacity 1000 at 50% plus 2000 at 25% gives 500 + 500 = 1000.
    ''' </summary>
    Private Function CalculateLevelFanAirCapacity(ByVal Level As Integer) As Integer
        Dim FanValuePerLevel As Byte
        For Each CurrentFan In m_listObjFansData
            FanValuePerLevel = CurrentFan.Value.FanSpeedValues(Level)
            Dim FanCapacity As Integer = m_objProgramSetup.FanCapacity(CurrentFan.Key)
            CalculateLevelFanAirCapacity += FanCapacity * FanValuePerLevel / 100
        Next
    End Function

    ''' <summary>
    ''' Copies numeric cells of each fan column back into that fan's speed values, using the
    ''' positional column mapping. Blank or non-numeric cells, such as off levels, keep their stored
    ''' speed, and cycle states are never changed here.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            If m_objConfigurator.CardExist(PTSOM) Then
                Dim CurrentFanData As FanData, CurrentFanCode As Integer
                For i As Integer = NON_DEVICES_COLUMNS To m_intTableTotalColumns - 2
                    'track1722
                    CurrentFanCode = m_listObjFansData.Keys(i - NON_DEVICES_COLUMNS)
                    CurrentFanData = m_listObjFansData(CurrentFanCode)
                    ' The entry is removed and re-added under the same code once its speeds are
                    ' updated.
                    m_listObjFansData.Remove(CurrentFanCode)
                    Dim LevelNumber As Byte
                    For j As Byte = 0 To 29  'matching to start ID of 0 in datagrid
                        LevelNumber = j + 1
                        ' The cell value is converted to Byte, so it depends on GetMinMaxValue and
                        ' CheckValidation keeping it within 0 to 100.
                        If IsNumeric(dg_table.Item(j, i)) Then CurrentFanData.UpateSpeedValue(LevelNumber, dg_table.Item(j, i))
                    Next
                    m_listObjFansData.Add(CurrentFanCode, CurrentFanData)
                Next

            Else
                Dim CurrentFanData As FanData, CurrentFanCode As Integer
                For i As Integer = NON_DEVICES_COLUMNS To m_intTableTotalColumns - 1
                    'track1722
                    CurrentFanCode = m_listObjFansData.Keys(i - NON_DEVICES_COLUMNS)
                    CurrentFanData = m_listObjFansData(CurrentFanCode)
                    m_listObjFansData.Remove(CurrentFanCode)
                    Dim LevelNumber As Byte
                    For j As Byte = 0 To 29  'matching to start ID of 0 in datagrid
                        LevelNumber = j + 1
                        If IsNumeric(dg_table.Item(j, i)) Then CurrentFanData.UpateSpeedValue(LevelNumber, dg_table.Item(j, i))
                    Next
                    m_listObjFansData.Add(CurrentFanCode, CurrentFanData)
                Next
            End If
            ' With PTSOM the pressure list is rebuilt from the 30 rows of the last column, giving
            ' CopyDataForTransmit the 30 entries it indexes.
            If m_objConfigurator.CardExist(PTSOM) Then
                m_listPressureList.Clear()
                For i As Integer = 0 To 29
                    m_listPressureList.Add(dg_table.Item(i, m_intTableTotalColumns - 1))
                Next

            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("SpeedFanLevels", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw
        End Try

    End Sub

    ''' <summary>
    ''' Column 0 (level numbers) gets the range 0 to 0 and every other column 0 to 100. The same
    ''' shared object is reset and returned on every call.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)
        m_objNumricMinMaxValue.Message = ""
        If col_num = 0 Then
            Return m_objNumricMinMaxValue
        Else

            m_objNumricMinMaxValue.MaxValue = CStr(100)
            Return m_objNumricMinMaxValue
        End If
    End Function

    ''' <summary>
    ''' Works on a copy of the table as it was before the change. A valid percentage is written into
    ''' the copy and into help_array, and column 0 returns the copy unchanged.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""
        If col_num = 0 Then
            Return m_objCheckValidationResult
        Else
            If CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
                Return m_objCheckValidationResult
            Else
                If Utilities.CheckPercentageValue(value) Then
                    '[START]ver1.08
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    '[END]ver1.08
                    help_array(row_num, col_num) = value
                Else
                    ' A rejected value gets a numeric-range message, and its cell is restored from
                    ' help_array, the last accepted value.
                    m_objCheckValidationResult.SetError(CheckValidErrorCodes.InvalidValueChanged, 0, CheckValidErrorCodes.MessageBoxWithNumericRange, "LangKey_CheckValidMsg")
                    '[START]ver1.08
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    '[END]ver1.08
                    Return m_objCheckValidationResult
                End If
                Return m_objCheckValidationResult
            End If
        End If
    End Function

End Class
