' Presents a controller table of 30 stir-fan levels, with a level column, a tunnel-flag column and
' one column per connected stir fan. InitializeTable counts the fans. CopyDataForReceive turns the
' received buffer into one StirDeviceDataStruct per fan, and ConvertDataFromStructureToDataTable
' fills the grid from those records. Edited cells go through CheckValidation, which reverts
' rejected input from help_array; UpdateHelpArray is called to refresh help_array once the grid is
' filled. CopyDataForTransmit writes the records back into conv_buf. The receive, sizing, grid and
' transmit steps all loop over the fan count or the per-fan list, so InitializeTable has to run
' first; for table version 2, PrepareMDT expands two template metadata rows into one row per
' device.
Imports DalnoMex

Public Class StirFanLevels
    Inherits PlatinumPro.cPlatinumProTable

    ''' <summary>
    ''' Grid column that shows the 1-based level number of each row.
    ''' </summary>
    Protected Const LEVEL_COLUMN_INDEX As Byte = 0
    ''' <summary>
    ''' Grid column that shows 1 for levels at or above the first tunnel level and 0 otherwise.
    ''' </summary>
    Protected Const LEVEL_COLUMN As Byte = 1
    Protected m_intStirFansStartColumn As Integer
    Protected m_structStirDeviceData As StirDeviceDataStruct
    ''' <summary>
    ''' Per-fan records keyed by fan position 1..m_intTotalFans; the record with key k is shown in
    ''' grid column NON_DEVICES_COLUMNS + k - 1, so keys must stay contiguous for the transmit and
    ''' grid loops.
    ''' </summary>
    Protected m_listStructStirDeviceData As New SortedList(Of UInteger, StirDeviceDataStruct)
    Protected m_listDeviceCodePerColumn As New SortedList(Of Byte, UInteger)
    ''' <summary>
    ''' Fan counts are Byte, so the sum in InitializeTable overflows with an exception if it passes
    ''' 255.
    ''' </summary>
    Protected m_intTotalStirFan As Byte
    Protected m_intTotalStirFanAnalog As Byte
    Protected m_intTotalFans As Byte
    Protected m_objTableGridEventListObject As List(Of TableGridEventsHandlerDefinition)
    Protected ColumnCounter As Short = NON_DEVICES_COLUMNS
    Protected Const NON_DEVICES_COLUMNS As Integer = 2
    ''' <summary>
    ''' Next key for m_listStructStirDeviceData; CopyDataForReceive resets it to 1 on every receive.
    ''' </summary>
    Private m_intColumnCounter As Short = 1


    Public Sub New()
        m_intTableCommandID = 30
        _ShowColumnsHeader = True
        m_boolReadTableSizeFromController = True
        enable_send_to = True
        ' With the start column at 0, GetMinMaxValue treats every non-negative column as having
        ' zero limits.
        m_intStirFansStartColumn = LEVEL_COLUMN_INDEX
    End Sub

    ''' <summary>
    ''' An empty string lets the menu show; it is returned when at least one StirFan or
    ''' VariableStirFan digital device is connected, otherwise the language key is returned.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("StirFan", TypeOfIO.Digital_Device)) Then
            Return String.Empty
        ElseIf m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("VariableStirFan", TypeOfIO.Digital_Device) Then
            Return String.Empty
        End If

        Return "LangKey_StirLevelDeviceNotDefined"

    End Function


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        ' The base call runs first so the device manager and Table_Version are set up before the
        ' fans are counted here.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_intRecordSize = 34

        ' Both versions give the same column order, with the StirFan group counted into
        ' m_intTotalStirFan. Version 1 adds the VariableStirFan group, and version 2 instead adds
        ' the StirFan devices on V_22DI_22RO cards.
        Select Case Table_Version
            Case 1

                m_intTotalStirFan = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Digital_Device)
                m_intTotalStirFanAnalog = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("VariableStirFan", TypeOfIO.Digital_Device)
                m_intTotalFans = m_intTotalStirFan + m_intTotalStirFanAnalog
            Case 2
                m_intTotalStirFan = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("StirFan", TypeOfIO.Digital_Device)
                m_intTotalStirFanAnalog = m_objDevicesGroupsManager.NumberOfDevicesConnectedInCardByGroup("StirFan", CARD_KIND.V_22DI_22RO)
                m_intTotalFans = m_intTotalStirFan + m_intTotalStirFanAnalog
        End Select

    End Sub

    ''' <summary>
    ''' Each fan record in conv_buf is one UInteger device code followed by 30 level bytes. The read
    ''' position lives in inConvertIndex, which only the converter calls change after it starts at
    ''' 1.
    ''' </summary>
    Protected Overrides Sub CopyDataForReceive()
        Dim stDevice As UInteger
        Dim [byVal] As Byte
        Dim index As Short
        Dim i As Integer
        Dim j As Short
        Dim inConvertIndex As Integer
        Dim m_objStirDataType As StirDataType


        inConvertIndex = 1
        j = m_intTotalFans
        m_objStirDataType = StirDataType.SpeedPrecent
        m_intColumnCounter = 1
        ' Clearing matters because SortedList.Add throws on a duplicate key, and the keys restart
        ' at 1 on every receive.
        m_listStructStirDeviceData.Clear()

        Try
            For i = 1 To j
                Utilities.ElementConverterA(conv_buf, stDevice, DataDirection.FromArrayToData, inConvertIndex)
                ' The type never switches back, so the first m_intTotalStirFanAnalog records are
                ' speed percentages and the rest are fan modes; with 2 analog and 3 other fans,
                ' records 1-2 are SpeedPrecent and 3-5 are FanMode.
                If (i > m_intTotalStirFanAnalog) Then m_objStirDataType = StirDataType.FanMode
                m_structStirDeviceData = New StirDeviceDataStruct(stDevice, m_objDevicesGroupsManager.GroupNameForDisplay(stDevice) & m_objDevicesGroupsManager.DeviceNumber(stDevice).ToString, m_objStirDataType, m_objDevicesGroupsManager.GroupIOType(stDevice))
                For index = 1 To 30
                    Utilities.ElementConverterA(conv_buf, [byVal], DataDirection.FromArrayToData, inConvertIndex)
                    ' The setter appends while a list holds fewer than 30 entries and ignores the
                    ' level argument, so the 30 bytes land in levels 0..29 in read order.
                    m_structStirDeviceData.Data(2) = [byVal]
                Next
                m_listStructStirDeviceData.Add(m_intColumnCounter, m_structStirDeviceData)
                m_intColumnCounter += 1
            Next
        Catch ex As Exception
            Utilities.WriteErrorToFile("StirFanLevels", "CopyDataForReceive", m_intControllerID, m_intTableCommandID, ex.ToString)
            ' The error is logged and then rethrown, so the caller still sees the failed receive.
            Throw
        End Try

    End Sub


    ''' <summary>
    ''' Records are written in key order 1..Count, and each one writes 30 level bytes starting at j.
    ''' A key missing from that range throws, and the exception is logged and rethrown.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()

        Dim i As Integer
        Dim j, intConvertIndex As Integer
        Dim level As Short


        j = 1
        Try
            For i = 1 To m_listStructStirDeviceData.Count
                m_structStirDeviceData = m_listStructStirDeviceData(i)
                Utilities.ElementConverterB(intConvertIndex, j)
                For level = 0 To 29
                    ' The getter reads the speed list when it has entries and the mode list
                    ' otherwise, so each record writes back whichever list the receive filled.
                    Utilities.ElementConverterA(conv_buf, m_structStirDeviceData.Data(level), DataDirection.FromDataToArray, j)
                Next
            Next

        Catch ex As Exception
            Utilities.WriteErrorToFile("StirFanLevels", "CopyDataForTransmit", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw
        End Try

    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        Try
            m_intTableTotalRows = 30
            ' Two fixed columns plus one per fan; for example, 3 fans give 5 columns across 30
            ' level rows.
            m_intTableTotalColumns = NON_DEVICES_COLUMNS + m_intTotalFans
        Catch ex As Exception
            Utilities.WriteErrorToFile("StirFanLevels", "SetRowsAndColsNum", m_intControllerID, m_intTableCommandID, ex.ToString)
            Throw
        End Try
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try
            Dim Range_i As Object
            Dim i As Integer

            For Range_i = 0 To 29
                dg_table.AddData(Range_i + 1, Range_i, LEVEL_COLUMN_INDEX)
                ' For example, with FirstTunnelLevel 12 the rows for levels 12..30 get 1 and
                ' levels 1..11 get 0; a FirstTunnelLevel of 0 marks every row 0.
                dg_table.AddData(IIf(Range_i + 1 >= m_objProgramSetup.FirstTunnelLevel And m_objProgramSetup.FirstTunnelLevel <> 0, 1, 0), Range_i, LEVEL_COLUMN)
            Next

            For i = 0 To m_intTotalFans - 1
                ' Keys are 1-based, while grid columns for fans start after the two fixed columns.
                m_structStirDeviceData = m_listStructStirDeviceData(i + 1)
                For Range_i = 0 To 29
                    dg_table.AddData(m_structStirDeviceData.Data(CType(Range_i, Byte)), Range_i, NON_DEVICES_COLUMNS + i)
                Next
            Next
            ' help_array is refreshed only after every cell is filled, because CheckValidation
            ' restores rejected edits from it.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            ' Unlike the copy routines, this one logs the error without rethrowing, so the grid
            ' may be left partly filled.
            Utilities.WriteErrorToFile("StirFanLevels", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try
    End Sub


    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable,
                                            ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' Because m_intStirFansStartColumn is 0, this test holds for every non-negative column,
        ' and such columns return MaxValue and MinValue of 0 with an empty message.
        If col_num = LEVEL_COLUMN_INDEX Or col_num >= m_intStirFansStartColumn Then
            Return m_objNumricMinMaxValue
        End If

        ''''''''''''''''''''' check MAX value
        m_objNumricMinMaxValue.MaxValue = 100
        Return m_objNumricMinMaxValue

    End Function


    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer,
                                                ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        ' Changes are made on a copy of the previous table, so the caller decides whether to apply
        ' them.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""

        ' Input that fails the default check, is negative or is not numeric puts back the previous
        ' cell value from help_array and still reports NoError.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        ElseIf (CheckMinus(value) = False Or Not IsNumeric(value)) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' An accepted percentage goes into both the change table and help_array, so later
        ' rejections revert to this value.
        If CheckPercentageValue(value) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            help_array(row_num, col_num) = value
        Else
            m_objCheckValidationResult.SetError(CheckValidErrorCodes.CheckValue_GeneralError,
                                                0, CheckValidErrorCodes.UnitValueError, "LangKey_CheckValidMsg")
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        End If

        Return m_objCheckValidationResult

    End Function

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean

        Try
            ' Only versions 1 and 2 change the metadata; any other version returns True with the
            ' metadata left as it is.
            Select Case Table_Version
                Case 1
                    AddDevicesRowsToMDT(TypeOfIO.Digital_Device)
                Case 2
                    AddDevicesRowsToMDTSpecial()
                    ReorganiseMDT(MDT_ScreenTemplate.Special_SplitViewTables_StirFans)

            End Select
            Return True

        Catch ex As Exception

            Utilities.WriteErrorToFile("StirFanLevels", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False

        End Try
    End Function

    ''' <summary>
    ''' Replaces each of the two template rows with one copied row per device, placed right after
    ''' the template, and then removes the template. A missing template makes FirstOrDefault return
    ''' Nothing, so the first .Item call throws, and the method logs the error and returns False.
    ''' </summary>
    Protected Function AddDevicesRowsToMDTSpecial() As Boolean
        Dim objDevice As DeviceID
        Dim m_objFirstRowFromMDT As DataRow = MetadataTable.Select(String.Format("{0}='{1}'", "FieldName", "StirFanLevels_StirFanDevice")).FirstOrDefault
        Dim m_objAnalogStirFanFirstRowFromMDT As DataRow = MetadataTable.Select(String.Format("{0}='{1}'", "FieldName", "StirFanLevels_AnalogStirFanDevice")).FirstOrDefault
        Dim intDifferences As Integer = 0
        Dim FromCol As Integer

        Dim CurrRowIndexColumnNumber As Integer
        Dim CurrDeviceRowColNum As Short
        Dim DeviceName As Object
        Dim GroupName As Object
        Dim NewRow As DataRow
        Dim m_objDevicesList As List(Of Integer)
        Dim intC As Integer
        Dim CardType As CARD_KIND

        Try

            FromCol = CInt(m_objFirstRowFromMDT.Item("FromCol") + If(intDifferences > 0, intDifferences, 0))
            CurrRowIndexColumnNumber = MetadataTable.Rows.IndexOf(m_objFirstRowFromMDT)
            DeviceName = m_objFirstRowFromMDT.Item("FieldName")
            ' The group name comes from the template field name, so "StirFanLevels_StirFanDevice"
            ' gives "StirFan".
            GroupName = DeviceName.Split("_")(1).Replace("Device", "")

            m_objDevicesList = m_objDevicesGroupsManager.GroupDevicesIDs(GroupName, TypeOfIO.Digital_Device, True)
            intC = 0
            ' Each list entry is assigned into objDevice.v, and the row values are then read
            ' through objDevice's DeviceID and DeviceNumber.
            For Each objDevice.v In m_objDevicesList

                CurrDeviceRowColNum = increase(FromCol)

                'add the "copy" of the MDT "device" row
                NewRow = MetadataTable.NewRow
                NewRow.ItemArray = CType(MetadataTable.Rows(CurrRowIndexColumnNumber).ItemArray.Clone, Object())
                CardType = m_objDevicesGroupsManager.GetDeviceCardType(objDevice.DeviceID)
                NewRow.Item("FieldName") = DeviceName & "_" & objDevice.DeviceNumber + 1      'D_xx
                ' Devices on V_22DI_22RO cards get their header prefixed with "~". A header of "0"
                ' is replaced by the 1-based device number alone, without any template text.
                If CardType = CARD_KIND.V_22DI_22RO Then
                    NewRow.Item("HeaderText") = If(NewRow.Item("HeaderText") <> "0", String.Format("~{0}{1}", NewRow.Item("HeaderText"), objDevice.DeviceNumber + 1), "~" & (objDevice.DeviceNumber + 1).ToString)
                    NewRow.Item("MobileHeaderText") = If(NewRow.Item("MobileHeaderText") <> "0", String.Format("~{0}{1}", NewRow.Item("MobileHeaderText"), objDevice.DeviceNumber + 1), "~" & (objDevice.DeviceNumber + 1).ToString)
                Else
                    NewRow.Item("HeaderText") = If(NewRow.Item("HeaderText") <> "0", String.Format("{0}{1}", NewRow.Item("HeaderText"), objDevice.DeviceNumber + 1), (objDevice.DeviceNumber + 1).ToString)
                    NewRow.Item("MobileHeaderText") = If(NewRow.Item("MobileHeaderText") <> "0", String.Format("{0}{1}", NewRow.Item("MobileHeaderText"), objDevice.DeviceNumber + 1), (objDevice.DeviceNumber + 1).ToString)
                End If
                NewRow.Item("FromCol") = CurrDeviceRowColNum
                NewRow.Item("ToCol") = CurrDeviceRowColNum

                'Insert new row into table
                MetadataTable.Rows.InsertAt(NewRow, CurrRowIndexColumnNumber + 1 + increase(intC))

                intDifferences += 1
            Next

            ' After the template row is removed, intDifferences holds the net row change. For
            ' example, 3 devices give 3 - 1 = 2, so the analog template's FromCol moves right by
            ' 2. With no devices it becomes -1, and the If guard keeps the shift at 0.
            intDifferences -= 1
            MetadataTable.Rows.RemoveAt(CurrRowIndexColumnNumber)

            FromCol = CInt(m_objAnalogStirFanFirstRowFromMDT.Item("FromCol") + If(intDifferences > 0, intDifferences, 0))
            ' The index is looked up again because the inserts and the removal above have moved
            ' the analog template row.
            CurrRowIndexColumnNumber = MetadataTable.Rows.IndexOf(m_objAnalogStirFanFirstRowFromMDT)
            DeviceName = m_objAnalogStirFanFirstRowFromMDT.Item("FieldName")

            ' These rows come from StirFan devices on V_22DI_22RO cards, which match the second
            ' count InitializeTable uses for version 2.
            m_objDevicesList = m_objDevicesGroupsManager.GroupDevicesIDs("StirFan", CARD_KIND.V_22DI_22RO, True)
            intC = 0
            For Each objDevice.v In m_objDevicesList

                CurrDeviceRowColNum = increase(FromCol)

                'add the "copy" of the MDT "device" row
                NewRow = MetadataTable.NewRow
                NewRow.ItemArray = CType(MetadataTable.Rows(CurrRowIndexColumnNumber).ItemArray.Clone, Object())
                NewRow.Item("FieldName") = DeviceName & "_" & objDevice.DeviceNumber + 1      'D_xx
                NewRow.Item("HeaderText") = If(NewRow.Item("HeaderText") <> "0", String.Format("{0}{1}", NewRow.Item("HeaderText"), objDevice.DeviceNumber + 1), (objDevice.DeviceNumber + 1).ToString)
                NewRow.Item("MobileHeaderText") = If(NewRow.Item("MobileHeaderText") <> "0", String.Format("{0}{1}", NewRow.Item("MobileHeaderText"), objDevice.DeviceNumber + 1), (objDevice.DeviceNumber + 1).ToString)
                NewRow.Item("FromCol") = CurrDeviceRowColNum
                NewRow.Item("ToCol") = CurrDeviceRowColNum

                'Insert new row into table
                MetadataTable.Rows.InsertAt(NewRow, CurrRowIndexColumnNumber + 1 + increase(intC))

                intDifferences += 1
            Next

            intDifferences -= 1
            MetadataTable.Rows.RemoveAt(CurrRowIndexColumnNumber)

        Catch ex As Exception
            Utilities.WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try
        Return True
    End Function


    ''' <summary>
    ''' Holds one fan's device code, display name and 30 per-level values. Speed-percent fans keep
    ''' bytes in mFanValuePerLevel, and every other data type keeps working modes in
    ''' mFanModePerLevel, so only one list is filled.
    ''' </summary>
    Public Class StirDeviceDataStruct

        Private mDevice As UInteger
        Private mFanModePerLevel As List(Of StirFanWorkingMode)
        Private mFanValuePerLevel As List(Of Byte)
        Private mIsVariableDevice As Boolean
        Private mDeviceName As String
        Private mStirFanDataType As StirDataType


        Public Sub New(ByVal Device As UInteger, ByVal Name As String, ByVal StirDataType As StirDataType, ByVal IoType As DeviceIOType)

            mDeviceName = Name
            mDevice = Device
            mFanModePerLevel = New List(Of StirFanWorkingMode)
            mFanValuePerLevel = New List(Of Byte)
            mIsVariableDevice = False

            If IoType = DeviceIOType.AnalogDevice Then mIsVariableDevice = True
            mStirFanDataType = StirDataType

        End Sub

        ''' <summary>
        ''' The getter uses the value list when it has entries and otherwise the mode list, so
        ''' reading a record that has no levels set throws an out-of-range error. The setter appends
        ''' until the chosen list reaches 30 entries and only then overwrites at ForLevel.
        ''' </summary>
        Public Property Data(Optional ByVal ForLevel As Byte = 0) As Byte
            Get
                If mFanValuePerLevel.Count > 0 Then
                    Return mFanValuePerLevel(ForLevel)
                Else
                    Return mFanModePerLevel(ForLevel)
                End If

            End Get
            Set(value As Byte)
                If mStirFanDataType = StirDataType.SpeedPrecent Then
                    If mFanValuePerLevel.Count < 30 Then
                        mFanValuePerLevel.Add(value)
                    Else
                        mFanValuePerLevel(ForLevel) = value
                    End If
                Else
                    If mFanModePerLevel.Count < 30 Then
                        ' A Byte is stored in the mode list as a StirFanWorkingMode and read back
                        ' as a Byte by the getter.
                        mFanModePerLevel.Add(value)
                    Else
                        mFanModePerLevel(ForLevel) = value
                    End If

                End If


            End Set
        End Property

        Public Property Device As UInteger
            Get
                Return mDevice
            End Get
            Set(value As UInteger)
                mDevice = value
            End Set
        End Property

        Public ReadOnly Property DeviceName As String
            Get
                Return mDeviceName
            End Get
        End Property

        Public ReadOnly Property IsSpeedPercentDataDevice As Boolean
            Get
                ' Only SpeedPrecent counts; FanMode and None both return False.
                If mStirFanDataType = StirDataType.SpeedPrecent Then Return True
                Return False
            End Get
        End Property
    End Class

    Public Enum StirDataType As Byte
        None = 0
        FanMode = 1
        SpeedPrecent = 2
    End Enum

    Public Enum StirFanWorkingMode As Integer

        None = 0
        Cycle = 1
        CycleOn = 2
        CycleOff = 3

    End Enum
End Class
