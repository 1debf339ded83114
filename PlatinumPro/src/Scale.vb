' Defines four controller data tables that each turn a received byte buffer into grid rows: a live
' scale reading table, a scale calibration table, an auger-to-silo layout table, and silo fill
' settings. Each constructor picks the command ID. InitializeTable then sizes the expected data,
' and for the scale test table it also counts the channels. CopyDataForReceive walks conv_buf with
' a moving position and stores one record per channel. ConvertDataFromStructureToDataTable reads
' those records back by row index, so it must run after a receive. The silo settings also travel
' the other way, through UpdateStruct and the CopyData direction argument, and CheckValidation
' checks each edit.
Imports DalnoMex

Public Class ScaleTestVer3
    Inherits cPlatinumProTable


    Private m_structScaleTest As structScaleTest
    Private m_structScaleTestWithWeight As structScaleTestWithWeight
    ''' <summary>
    ''' Records are stored boxed as Object, so each Add keeps its own copy of the structure, and
    ''' later fields such as DeviceID and Weight are read through late binding.
    ''' </summary>
    Private m_listObjScalesTestData As New List(Of Object)

    Private m_liststrCardStatus As New Dictionary(Of CardStatus, String)
    Private m_liststrCardStatusFromController As New Dictionary(Of CardStatus, String)

    ''' <summary>
    ''' num and SubType are only scratch values for the card loop in InitializeTable. TotalChannel
    ''' is kept because it sets both the receive loop count and the PRO row count.
    ''' </summary>
    Private num As Int16
    Private SubType As Byte
    Private TotalChannel As Int16

    ''' <summary>
    ''' Set in InitializeTable and read by SetRowsAndColsNum, so InitializeTable must run first.
    ''' </summary>
    Private PRO_Controllers As Boolean

    ''' <summary>
    ''' The enum values 0 to 3 are used as grid column indexes, which matches the four columns set
    ''' in SetRowsAndColsNum.
    ''' </summary>
    Private Enum ColumnNames
        Type
        Weight
        A_to_D
        Status
    End Enum

    Private Structure structScaleTest
        Dim DeviceID As Integer
        Dim A_to_D_Read As UInt16
        Dim Channel As Byte
    End Structure

    ''' <summary>
    ''' The field order here is the order CopyDataForReceiveVer3 reads from the buffer, and its size
    ''' is the record size used to compute the expected data length.
    ''' </summary>
    Private Structure structScaleTestWithWeight
        Dim DeviceID As Integer
        Dim Weight As Single
        Dim A_to_D_Read As UInt16
        Dim Channel As Byte
        Dim ScaleStatus As Byte
    End Structure

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 314
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Function TableMenuCanBeDisplay() As String

        Dim strError As String = IIf(m_objConfigurator.CardExist(CARD_KIND.Scale), Nothing, "LangKey_ScaleCardIsNotInstalled")
        Return (strError)
    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Select Case m_enumPlatinumType
            Case ControllerType.PlatinumProMD, ControllerType.PlatinumProDA, ControllerType.PlatinumProDF, ControllerType.PlatinumProFA, ControllerType.PlatinumProCA, ControllerType.PlatinumProCOMO, ControllerType.PlatinumProCF, ControllerType.PlatinumProCMA, ControllerType.PlatinumProCOMI
                PRO_Controllers = True
            Case Else
                PRO_Controllers = False
        End Select

        m_intTotalTableDataSize = 0
        ' Every channel is sized as a weight record, whatever the controller type.
        m_intRecordSize = Utilities.sizeof(m_structScaleTestWithWeight)

        If PRO_Controllers Then
            TotalChannel = 0
            num = CInt(m_objConfigurator.TotalCards(CARD_KIND.Scale))
            num = num - 1

            ' With no scale cards the count becomes -1. Clamping it to 0 keeps CByte(num) from
            ' overflowing, so the loop still runs once for card 0.
            If num < 0 Then
                num = 0
            End If

            For i As Byte = 0 To CByte(num)
                SubType = m_objConfigurator.CardSubType(CARD_KIND.Scale, i)
                ' Each card adds one record per channel for its subtype, so a 24VDC slow card plus
                ' an RTD card gives RecordSize*RLE_AD_CHANNELS + RecordSize*RLE_RTD_CHANNELS. A
                ' card of any other subtype adds no bytes and no channels.
                If SubType = SubTypeCodes.IMUX_24VDC_Slow Then
                    m_intTotalTableDataSize = m_intTotalTableDataSize + (m_intRecordSize * RLE_AD_CHANNELS)
                    TotalChannel = TotalChannel + RLE_AD_CHANNELS
                ElseIf SubType = SubTypeCodes.IMUX_RTD Then
                    m_intTotalTableDataSize = m_intTotalTableDataSize + (m_intRecordSize * RLE_RTD_CHANNELS)
                    TotalChannel = TotalChannel + RLE_RTD_CHANNELS
                ElseIf SubType = SubTypeCodes.IMUX_4_20mA Then
                    m_intTotalTableDataSize = m_intTotalTableDataSize + (m_intRecordSize * RLE_AD_CHANNELS)
                    TotalChannel = TotalChannel + RLE_AD_CHANNELS
                End If
            Next

        Else
            ' Outside the PRO types, each of the scale card channels is one record with weight.
            m_intTotalTableDataSize = m_objConfigurator.TotalCardChannels(CARD_KIND.Scale) * m_intRecordSize
            TotalChannel = m_objConfigurator.TotalCardChannels(CARD_KIND.Scale)

        End If

        ' Version 1 fills m_liststrCardStatus. Later versions fill
        ' m_liststrCardStatusFromController, where CardError is shown as LANG_KEY_NA. Rows
        ' read the map for the active version.
        If Table_Version = 1 Then
            m_liststrCardStatus.Clear()
            m_liststrCardStatus.Add(CardStatus.CardError, "LangKey_Error")
            m_liststrCardStatus.Add(CardStatus.CardOK, "LangKey_OK")
        Else
            m_liststrCardStatusFromController.Clear()
            m_liststrCardStatusFromController.Add(CardStatus.CardError, LANG_KEY_NA)
            m_liststrCardStatusFromController.Add(CardStatus.CardOK, "LangKey_OK")
        End If

    End Sub

    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            CleanSecondaryMDTTable()
            For i As Integer = 0 To m_intTableTotalRows - 1
                ' Rows whose group display name contains "Scale" get three decimals (N3) for the
                ' weight column, and all others get whole numbers (N0). The row index i is also
                ' the index into the received list, so the list must hold at least
                ' m_intTableTotalRows records.
                If m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_listObjScalesTestData(i).DeviceID)).Contains("Scale") Then
                    AddRowToSecondaryMDTTable(i, i, String.Empty, String.Empty, String.Empty, String.Empty, "scale_test_weight", "N3", False)
                Else
                    AddRowToSecondaryMDTTable(i, i, String.Empty, String.Empty, String.Empty, String.Empty, "scale_test_weight", "N0", False)
                End If

            Next

            Return True
        Catch ex As Exception
            WriteErrorToFile("LevelsOfVentilation", "PrepareSecondaryMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
            Return False
        End Try


    End Function

    Protected Overrides Sub CopyDataForReceive()
        CopyDataForReceiveVer3()
    End Sub


    Protected Sub CopyDataForReceiveVer3()
        Dim pt As Integer = DATA_POS
        Try
            Dim i As Integer
            m_listObjScalesTestData.Clear()

            ' Reads exactly TotalChannel records from DATA_POS onward. Each ElementConverterA call
            ' advances pt by the size of the field it reads.
            For i = 0 To TotalChannel - 1
                ' Resets every field to its default so a record never carries values over from the
                ' previous channel.
                m_structScaleTestWithWeight = Nothing
                Utilities.ElementConverterA(conv_buf, m_structScaleTestWithWeight.DeviceID, DataDirection.FromByteArrayToStruct, pt)
                Utilities.ElementConverterA(conv_buf, m_structScaleTestWithWeight.Weight, DataDirection.FromByteArrayToStruct, pt)
                Utilities.ElementConverterA(conv_buf, m_structScaleTestWithWeight.A_to_D_Read, DataDirection.FromByteArrayToStruct, pt)
                Utilities.ElementConverterA(conv_buf, m_structScaleTestWithWeight.Channel, DataDirection.FromByteArrayToStruct, pt)
                Utilities.ElementConverterA(conv_buf, m_structScaleTestWithWeight.ScaleStatus, DataDirection.FromByteArrayToStruct, pt)
                ' The structure is boxed on Add, so reusing m_structScaleTestWithWeight on the
                ' next pass leaves earlier entries unchanged. If a conversion throws, the empty
                ' Catch ends parsing and the list keeps only the records read so far.
                m_listObjScalesTestData.Add(m_structScaleTestWithWeight)
            Next

        Catch ex As Exception


        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        ' Non-PRO rows come from TotalScalesChannels. PRO rows use the channel total summed from
        ' card subtypes in InitializeTable.
        If Not PRO_Controllers Then
            m_intTableTotalRows = m_objConfigurator.TotalScalesChannels
            m_intTableTotalColumns = 4
        Else
            m_intTableTotalRows = TotalChannel
            m_intTableTotalColumns = 4
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        Try
            Dim strRowName As String


            For i As Integer = 0 To m_intTableTotalRows - 1

                ' Connected rows get a name key built from group and device number, for example
                ' group "Scale" device 2 becomes "DeviceGroup_Scale_2". Unconnected rows get
                ' LANG_KEY_NONE with zero weight and A/D.
                If m_listObjScalesTestData(i).DeviceID <> Utilities.NOT_CONNECTED_IO Then
                    Dim strDeviceNumber As String = m_objDevicesGroupsManager.DeviceNumber(CInt(m_listObjScalesTestData(i).DeviceID)).ToString
                    strRowName = $"{"DeviceGroup_"}{m_objDevicesGroupsManager.GroupNameForDisplay(CUInt(m_listObjScalesTestData(i).DeviceID), SelectedLanguage)}_{strDeviceNumber}"
                    dg_table.AddData(m_listObjScalesTestData(i).Weight, i, ColumnNames.Weight)
                    dg_table.AddData(m_listObjScalesTestData(i).A_to_D_Read, i, ColumnNames.A_to_D)
                Else
                    strRowName = LANG_KEY_NONE
                    dg_table.AddData(0, i, ColumnNames.Weight)
                    dg_table.AddData(0, i, ColumnNames.A_to_D)

                End If

                dg_table.AddData(strRowName, i, ColumnNames.Type)


                ' ScaleStatus is used as a CardStatus key in whichever map matches Table_Version.
                ' A status with no entry throws, and the Catch logs it and leaves the remaining
                ' rows unfilled.
                dg_table.AddData(If(Table_Version = 1, m_liststrCardStatus, m_liststrCardStatusFromController)(m_listObjScalesTestData(i).ScaleStatus), i, ColumnNames.Status)

            Next


        Catch ex As Exception
            WriteErrorToFile("ScaleTestVer3", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString)
        End Try

    End Sub

End Class


Public Class ScaleCalibration
    Inherits cPlatinumProTable

    Private m_structScaleCalibrationData As structScaleCalibration
    Private m_listStructScaleCalibrationData As New List(Of structScaleCalibration)

    ''' <summary>
    ''' Parsed in declaration order (DeviceID, Offset, Factor, Channel). The structure size sets the
    ''' per-channel record size.
    ''' </summary>
    Public Structure structScaleCalibration
        Dim DeviceID As Integer
        Dim Offset As Int16
        Dim Factor As Single

        Dim Channel As Byte
    End Structure

    Public Sub New()
        MyBase.New()
        ' The command ID depends on memory version: below 19 it is 17, otherwise 288.
        If m_intMemoryVersion < 19 Then
            m_intTableCommandID = 17
        Else
            m_intTableCommandID = 288
        End If
        _ShowColumnsHeader = True
        m_intRecordSize = Utilities.sizeof(m_structScaleCalibrationData)
    End Sub

    Public Overrides Function TableMenuCanBeDisplay() As String

        Dim strError As String = IIf(m_objConfigurator.CardExist(CARD_KIND.Scale), Nothing, $"{"LangKey_CardIsNotInstalled"}{"||"}{"LangKey_Scale"}")
        Return (strError)
    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' One record is expected per scale card channel, the same count the receive loop and
        ' SetRowsAndColsNum use.
        m_intTotalTableDataSize = m_intRecordSize * m_objConfigurator.TotalCardChannels(CARD_KIND.Scale)
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        Dim pt As Integer = DATA_POS

        Dim i As Integer

        m_listStructScaleCalibrationData.Clear()

        For i = 0 To m_objConfigurator.TotalCardChannels(CARD_KIND.Scale) - 1
            m_structScaleCalibrationData = New structScaleCalibration
            Utilities.ElementConverterA(conv_buf, m_structScaleCalibrationData.DeviceID, DataDirection.FromByteArrayToStruct, pt)
            Utilities.ElementConverterA(conv_buf, m_structScaleCalibrationData.Offset, DataDirection.FromByteArrayToStruct, pt)
            Utilities.ElementConverterA(conv_buf, m_structScaleCalibrationData.Factor, DataDirection.FromByteArrayToStruct, pt)

            Utilities.ElementConverterA(conv_buf, m_structScaleCalibrationData.Channel, DataDirection.FromByteArrayToStruct, pt)
            ' Converts the received zero-based channel to a one-based display number, for example
            ' raw 0 is shown as 1.
            m_structScaleCalibrationData.Channel += CByte(1)
            m_listStructScaleCalibrationData.Add(m_structScaleCalibrationData)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = m_objConfigurator.TotalCardChannels(CARD_KIND.Scale)
        ' The ProMD calibration type drops the Offset column, which
        ' ConvertDataFromStructureToDataTable also skips for that type.
        If m_enumPlatinumType = ControllerType.ScaleCalibrationProMD Then
            m_intTableTotalColumns = 3
        Else
            m_intTableTotalColumns = 4
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim i As Integer
        Dim strConvertedData As String = "{0:0}"
        Dim objFactor As Object

        For i = 0 To m_intTableTotalRows - 1

            m_structScaleCalibrationData = m_listStructScaleCalibrationData.Item(i)
            dg_table(i, 0, -1) = m_structScaleCalibrationData.Channel
            dg_table(i, 1, -1) = $"{m_objDevicesGroupsManager.GroupNameForDisplay(m_structScaleCalibrationData.DeviceID)} {m_objDevicesGroupsManager.DeviceNumber(m_structScaleCalibrationData.DeviceID)}"
            ' Groups not named exactly "Scale" show the factor with three decimals, so 12.3456
            ' appears as "12.346". A "Scale" group shows it rounded to a whole number, "12".
            If m_objDevicesGroupsManager.GroupNameForDisplay(m_structScaleCalibrationData.DeviceID) <> "Scale" Then
                strConvertedData = "{0:0.000}"
            Else
                strConvertedData = "{0:0}"
            End If

            objFactor = m_structScaleCalibrationData.Factor
            ' In pound mode the stored factor is divided by CNVERT_KG_TO_LBS before it is
            ' formatted.
            If weight_unit = WeightUnits.Lbs Then
                objFactor = objFactor / CNVERT_KG_TO_LBS

            End If

            dg_table(i, 2, -1) = String.Format(strConvertedData, objFactor)
            If m_enumPlatinumType <> ControllerType.ScaleCalibrationProMD Then
                dg_table(i, 3, -1) = m_structScaleCalibrationData.Offset
            End If
        Next
        UpdateHelpArray(dg_table)
    End Sub

End Class
Public Class AugerLayout
    Inherits ConnectDeviceToDeviceTableBaseClass

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 215

        m_enumSlaveDeviceCardKind = CARD_KIND.Auger
        m_strSlaveDeviceGroupName = "Auger"
        m_listStrMasterDevicesGroups.AddRange({"Silo"})
        m_boolDisplayMasterMaxDevices = True
    End Sub

    Public Overrides Function TableMenuCanBeDisplay() As String
        Dim strError As String = IIf(m_objConfigurator.CardExist(CARD_KIND.Scale), Nothing, $"{"LangKey_CardIsNotInstalled"}{"||"}{"LangKey_Scale"}")

        Return (strError)

    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_strSlaveDeviceGroupDisplayName = m_objDevicesGroupsManager.GroupNameForDisplay("Auger", TypeOfIO.NONE)

        ' Four auger rows by default. The PRO DA, MD, CA and DF types show eight when AdvanceFeed
        ' is on.
        m_intDisplayTableTotalRows = 4
        Select Case m_enumPlatinumType
            Case ControllerType.PlatinumProDA, ControllerType.PlatinumProMD, ControllerType.PlatinumProCA, ControllerType.PlatinumProDF
                If AdvanceFeed Then
                    m_intDisplayTableTotalRows = 8
                End If

        End Select

        ' The expected data size follows memory version (8 records from version 22, else 4) and
        ' does not depend on the displayed row count.
        If m_intMemoryVersion >= 22 Then
            m_intTotalTableDataSize = 8 * m_intRecordSize
        Else
            m_intTotalTableDataSize = 4 * m_intRecordSize

        End If

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)


        Dim i As Integer


        ' Restores the working selection list and the available-device set from their saved copies
        ' before rows are added, so each redraw starts from the same state.
        m_listintSelecteSelaveDeviceNumbers.Clear()
        m_listintSelecteSelaveDeviceNumbers.AddRange(m_listintSelecteSelaveDeviceNumbersCopy)
        m_listAvailbleSlaveDevicesNumber = New SortedSet(Of Short)(m_listAvailbleSlaveDevicesNumberCopy)

        For i = 0 To m_intDisplayTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup.Item(i)
            AddChanelDataToTable(m_structTableSetup, dg_table, CShort(i))
        Next
        UpdateHelpArray(dg_table)
    End Sub

    Protected Overrides Sub CopyDataForReceive()

        ' Starts at buffer position 1 and reads one record per displayed row through
        ' ReadChaneData, which advances pt.
        Dim pt As Integer = 1
        Dim i As Integer
        For i = 0 To m_intDisplayTableTotalRows - 1
            m_structTableSetup = Nothing
            ReadChaneData(m_structTableSetup, pt)
            m_listStructTableSetup.Add(m_structTableSetup)
        Next
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        Dim pt As Integer = 1
        Dim i As Integer
        ' Writes the rows back in the same order and starting position that CopyDataForReceive
        ' read them.
        For i = 0 To m_intDisplayTableTotalRows - 1
            m_structTableSetup = m_listStructTableSetup(i)
            WriteChaneData(m_structTableSetup, pt)
        Next
    End Sub

End Class
Public Class SiloSetting
    Inherits cPlatinumProTable

    ''' <summary>
    ''' The byte layout order is Resume_Time, Min_Fill, Fill_Detection. The grid shows them in a
    ''' different order: Min_Fill, Fill_Detection, then Resume_Time.
    ''' </summary>
    Public Structure FeedBinSetting_Struct
        Dim Resume_Time As Byte
        Dim Min_Fill As Single
        Dim Fill_Detection As Single

    End Structure
    Private m_structSiloSetting As FeedBinSetting_Struct

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 69
        _ShowColumnsHeader = False
        enable_send_to = True
        m_intRecordSize = Utilities.sizeof(m_structSiloSetting)

    End Sub

    Public Overrides Function TableMenuCanBeDisplay() As String

        Dim strError As String = ""
        Return (strError)
    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    ''' <summary>
    ''' One routine serves both receive and transmit. The direction argument decides whether each
    ''' field is read from or written to conv_buf, in the same fixed order.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim pt As Integer = 1


        Utilities.ElementConverterA(conv_buf, m_structSiloSetting.Resume_Time, data_direction, pt)
        Utilities.ElementConverterA(conv_buf, m_structSiloSetting.Min_Fill, data_direction, pt)
        Utilities.ElementConverterA(conv_buf, m_structSiloSetting.Fill_Detection, data_direction, pt)

    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 3
        m_intTableTotalColumns = 2
    End Sub

    ''' <summary>
    ''' Limits start at zero and are only widened for rows 0 and 1, so any other row keeps 0 to 0.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""


        Select Case row_num
            Case 0
                ' Min Fill is bounded between 150 and 2000 converted to the current display weight
                ' unit.
                m_objNumricMinMaxValue.MaxValue = WeightToViewNoFormat(2000)
                m_objNumricMinMaxValue.MinValue = WeightToViewNoFormat(150.0!)
            ' Fill Detection may range from 0 up to the Min Fill value currently in row 0, column
            ' 1.
            Case 1
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = CSng(dt_table.Rows(0).Item(1))
        End Select

        Return (m_objNumricMinMaxValue)
    End Function


    ''' <summary>
    ''' Column 1 holds the values: the two weights converted for display, and the resume time
    ''' unchanged.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        dg_table(0, 1, -1) = WeightToViewNoFormat(m_structSiloSetting.Min_Fill)
        dg_table(1, 1, -1) = WeightToViewNoFormat(m_structSiloSetting.Fill_Detection)
        dg_table(2, 1, -1) = m_structSiloSetting.Resume_Time

        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Reverses ConvertDataFromStructureToDataTable by converting the displayed weights back to
    ''' transmit units before CopyData sends them.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_structSiloSetting.Min_Fill = WeightToTransmit(dg_table(0, 1, -1))
        m_structSiloSetting.Fill_Detection = WeightToTransmit(dg_table(1, 1, -1))

        m_structSiloSetting.Resume_Time = dg_table(2, 1, -1)

    End Sub

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""


        ' On a failed default check, the cell is reset to its last accepted value held in
        ' help_array.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return (m_objCheckValidationResult)
        End If

        Select Case row_num

            ' Keeps Fill Detection at or below Min Fill. For example, with Fill Detection at 500,
            ' entering a Min Fill of 300 sets both rows to 300. Entering 600 changes only row 0.
            Case 0
                If CDbl(value) < Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)
                    help_array(row_num, col_num) = value
                    help_array(row_num + 1, col_num) = value
                Else
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    help_array(row_num, col_num) = value
                End If

            ' Fill Detection is accepted as entered here, because GetMinMaxValue already caps it
            ' at the Min Fill value.
            Case 1

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)

            ' help_array is updated along with the table so that a later invalid entry restores
            ' this accepted value.
            Case 2
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                help_array(row_num, col_num) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num)

        End Select




        Return (m_objCheckValidationResult)
    End Function

End Class
