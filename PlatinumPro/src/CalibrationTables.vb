' Defines calibration tables built on cPlatinumProTable; each constructor sets the table command
' ID, and the overrides move fields between conv_buf and typed fields with ElementConverterA, set
' the grid size, and fill or read a datagridTable. Each CopyData starts buf_pos at 1 and passes
' that same variable to every ElementConverterA call, so the order of the calls sets the field
' layout in conv_buf. Where InitializeTable counts sensors or silos, CopyData, SetRowsAndColsNum
' and ConvertDataFromStructureToDataTable all rely on that count, so InitializeTable has to run
' before them.
Imports DalnoMex

''' <summary>
''' Moves one entry per humidity sensor (device id, reading, factor) for table command 273 and shows
''' one grid row per sensor.
''' </summary>
Public Class HumidityFactorComm
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One sensor entry; CopyData handles its fields in the order DeviceID, Read, Factor.
    ''' </summary>
    Private Structure structHumidityRead
        Dim DeviceID As Integer
        Dim Read As Single
        Dim Factor As Int16
    End Structure

    ''' <summary>
    ''' Scratch entry reused by CopyData and ConvertDataFromStructureToDataTable; between calls it
    ''' only holds the last entry processed.
    ''' </summary>
    Private m_structHumidityRead As structHumidityRead

    ''' <summary>
    ''' Filled by CopyData in buffer order; the display loop indexes it by row, so it must hold at
    ''' least m_intNOFInstalledHumiditySensor entries.
    ''' </summary>
    Private m_listObjHumidityRead As New List(Of structHumidityRead)
    ''' <summary>
    ''' Set in InitializeTable; it sets how many entries CopyData handles, the grid row count and
    ''' the display loop bound.
    ''' </summary>
    Private m_intNOFInstalledHumiditySensor As Short

    Public Sub New()
        m_intTableCommandID = 273
        _ShowColumnsHeader = True
        m_boolReadTableSizeFromController = True
    End Sub

    Default Public ReadOnly Property HumidityRead(ByVal SensorID As Integer) As Single
        Get
            ' FirstOrDefault over a list of structures returns a zero-filled structure when no
            ' DeviceID matches, so an unknown SensorID yields 0 instead of throwing.
            Return m_listObjHumidityRead.FirstOrDefault(Function(x) x.DeviceID = SensorID).Read
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' WM_60, SM_60, WM_60_42 and SM_60_42 also count the EggRoomHum group. For example, 2
        ' HumidityIn, 1 HumidityOut and 1 EggRoomHum give 4 sensors on WM_60 but 3 on any other
        ' type.
        Select Case m_enumPlatinumType
            Case ControllerType.WM_60, ControllerType.SM_60, ControllerType.WM_60_42, ControllerType.SM_60_42
                m_intNOFInstalledHumiditySensor = m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityIn", 0) + m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityOut", 0) + m_objDevicesGroupsManager.MaxDevicesInGroup("EggRoomHum", 0)
            Case Else
                m_intNOFInstalledHumiditySensor = m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityIn", 0) + m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityOut", 0)
        End Select


    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim buf_pos As Integer = 1

        Dim i As Integer
        Dim factor As Int16


        ' Cleared first so that a repeated CopyData replaces the entries instead of appending to
        ' them.
        m_listObjHumidityRead.Clear()

        For i = 1 To m_intNOFInstalledHumiditySensor
            ' Assigning Nothing zeroes every field of the scratch entry before the next sensor's
            ' fields are handled.
            m_structHumidityRead = Nothing
            ElementConverterA(conv_buf, m_structHumidityRead.DeviceID, data_direction, buf_pos)
            ElementConverterA(conv_buf, m_structHumidityRead.Read, data_direction, buf_pos)
            ' The factor passes through a local Int16 and is then copied into the entry.
            ElementConverterA(conv_buf, factor, data_direction, buf_pos)
            m_structHumidityRead.Factor = factor

            m_listObjHumidityRead.Add(m_structHumidityRead)

        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3

        m_intTableTotalRows = m_intNOFInstalledHumiditySensor

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim i As Integer
        Dim dev_num As String

        ' Row i is taken from list index i, so CopyData must have filled the list first or this
        ' index throws.
        For i = 0 To m_intNOFInstalledHumiditySensor - 1
            m_structHumidityRead = m_listObjHumidityRead(i)

            dev_num = m_objDevicesGroupsManager.DeviceNumber(m_structHumidityRead.DeviceID)

            ' HumidityOut sensors are labelled with the group display name alone; sensors in other
            ' groups get the device number appended.
            If m_objDevicesGroupsManager.GroupKeyName(m_structHumidityRead.DeviceID) = "HumidityOut" Then dev_num = ""
            dg_table.AddData(m_objDevicesGroupsManager.GroupNameForDisplay(m_structHumidityRead.DeviceID) & dev_num, i, 0)

            ' A disconnected sensor shows LANG_KEY_NA and the not-connected key instead of its
            ' stored reading and factor.
            If m_objDevicesGroupsManager.IsDeviceConnected(m_structHumidityRead.DeviceID) Then
                dg_table.AddData(m_structHumidityRead.Read, i, 1)
                dg_table.AddData(m_structHumidityRead.Factor, i, 2)
            Else
                dg_table.Item(i, 1, -1) = LANG_KEY_NA
                dg_table.Item(i, 2, -1) = "LangKey_NotConnectectSign"
            End If

        Next

        UpdateHelpArray(dg_table)

    End Sub
End Class


''' <summary>
''' Works like HumidityFactorComm but uses table command 16; CopyData handles the fields DeviceID,
''' Read and Factor for each sensor.
''' </summary>
Public Class HumidityFactor
    Inherits cPlatinumProTable

    Private Structure structHumidityRead
        Dim DeviceID As Integer
        Dim Read As Single
        Dim Factor As Short
        Dim AD As Short
    End Structure

    Private m_structHumidityRead As structHumidityRead

    Private m_listObjHumidityRead As New List(Of structHumidityRead)
    Private m_intNOFInstalledHumiditySensor As Short

    Public Sub New()
        m_intTableCommandID = 16
        _ShowColumnsHeader = True

    End Sub

    Default Public ReadOnly Property HumidityRead(ByVal SensorID As Integer) As Single
        Get
            ' An unmatched SensorID returns the Read of a zero-filled structure, which is 0.
            Return m_listObjHumidityRead.FirstOrDefault(Function(x) x.DeviceID = SensorID).Read
        End Get
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The sensor count includes EggRoomHum only for the four listed controller types.
        Select Case m_enumPlatinumType
            Case ControllerType.WM_60, ControllerType.SM_60, ControllerType.WM_60_42, ControllerType.SM_60_42
                m_intNOFInstalledHumiditySensor = m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityIn", 0) + m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityOut", 0) + m_objDevicesGroupsManager.MaxDevicesInGroup("EggRoomHum", 0)
            Case Else
                m_intNOFInstalledHumiditySensor = m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityIn", 0) + m_objDevicesGroupsManager.MaxDevicesInGroup("HumidityOut", 0)
        End Select
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim buf_pos As Integer = 1

        Dim i As Integer
        Dim factor As Int16


        ' Cleared so that each CopyData rebuilds the list from scratch.
        m_listObjHumidityRead.Clear()

        ' Each sensor takes three consecutive fields from conv_buf, in the same order as in
        ' HumidityFactorComm.
        For i = 1 To m_intNOFInstalledHumiditySensor
            m_structHumidityRead = Nothing
            ElementConverterA(conv_buf, m_structHumidityRead.DeviceID, data_direction, buf_pos)
            ElementConverterA(conv_buf, m_structHumidityRead.Read, data_direction, buf_pos)
            ElementConverterA(conv_buf, factor, data_direction, buf_pos)
            m_structHumidityRead.Factor = factor

            m_listObjHumidityRead.Add(m_structHumidityRead)

        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3

        m_intTableTotalRows = m_intNOFInstalledHumiditySensor

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim i As Integer
        Dim dev_num As String

        ' Depends on CopyData having filled at least m_intNOFInstalledHumiditySensor entries.
        For i = 0 To m_intNOFInstalledHumiditySensor - 1
            m_structHumidityRead = m_listObjHumidityRead(i)

            dev_num = m_objDevicesGroupsManager.DeviceNumber(m_structHumidityRead.DeviceID)

            If m_objDevicesGroupsManager.GroupKeyName(m_structHumidityRead.DeviceID) = "HumidityOut" Then dev_num = ""
            dg_table.AddData(m_objDevicesGroupsManager.GroupNameForDisplay(m_structHumidityRead.DeviceID) & dev_num, i, 0)

            ' The reading and factor are shown only for connected devices; otherwise the same
            ' placeholder keys as in HumidityFactorComm are used.
            If m_objDevicesGroupsManager.IsDeviceConnected(m_structHumidityRead.DeviceID) Then
                dg_table.AddData(m_structHumidityRead.Read, i, 1)
                dg_table.AddData(m_structHumidityRead.Factor, i, 2)

            Else
                dg_table.Item(i, 1, -1) = LANG_KEY_NA
                dg_table.Item(i, 2, -1) = "LangKey_NotConnectectSign"
            End If

        Next

        UpdateHelpArray(dg_table)

    End Sub

End Class


''' <summary>
''' Sets only command 48 and hides the column headers; all other behaviour comes from
''' cPlatinumProTable.
''' </summary>
Public Class CO2Calibration
    Inherits cPlatinumProTable

    Public Sub New()
        m_intTableCommandID = 48
        _ShowColumnsHeader = False

    End Sub

End Class

''' <summary>
''' Sets the same command 48 and header setting as CO2Calibration and overrides nothing else.
''' </summary>
Public Class StaticPressureCalibration
    Inherits cPlatinumProTable

    Public Sub New()
        m_intTableCommandID = 48
        _ShowColumnsHeader = False

    End Sub

End Class

''' <summary>
''' Sets the same command 48 and header setting as CO2Calibration and overrides nothing else.
''' </summary>
Public Class LightSensorCalibration
    Inherits cPlatinumProTable

    Public Sub New()
        m_intTableCommandID = 48
        _ShowColumnsHeader = False

    End Sub

End Class
''' <summary>
''' Exchanges an 8-by-18 byte block with table command 70 and shows the first two rows of that block
''' as text.
''' </summary>
Public Class GoldPlug
    Inherits cPlatinumProTable

    ''' <summary>
    ''' VB bounds are inclusive, giving 8 rows of 18 bytes (144 bytes); CopyData walks it row by
    ''' row.
    ''' </summary>
    Private gold_plug(7, 17) As Byte

    Public Sub New()

        m_intTableCommandID = 70
        _ShowColumnsHeader = True
        m_strTableName = ""
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim buf_pos As Integer = 1

        Dim array1 As Integer
        Dim array2 As Integer


        For array1 = 0 To 7
            For array2 = 0 To 17
                ' The inner loop runs over the 18 bytes of one row, so the bytes of a row are
                ' adjacent in conv_buf.
                ElementConverterA(conv_buf, gold_plug(array1, array2), data_direction, buf_pos)
            Next
        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4

        m_intTableTotalRows = 7

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        Dim myrow As Integer
        Dim gold_plug_str(3) As String
        Dim array1 As Integer
        Dim array2 As Integer

        ' Column 0 numbers the seven rows 1 to 7.
        For myrow = 0 To m_intTableTotalRows - 1
            dg_table.Item(myrow, 0, -1) = myrow + 1

        Next

        ' Only rows 0 and 1 become text, from bytes 0 to 16; zero bytes are skipped rather than
        ' ending the string, so the bytes 65, 0, 66 read as "AB".
        For array1 = 0 To 1

            gold_plug_str(array1) = ""
            For array2 = 0 To 16

                If gold_plug(array1, array2) > 0 Then gold_plug_str(array1) = gold_plug_str(array1) & Chr(gold_plug(array1, array2))

            Next
        Next
        ' gold_plug_str has four slots, and slots 2 and 3 stay Nothing, so only rows 0 and 1 of
        ' column 1 are written; Trim removes surrounding space padding.
        For array1 = 0 To gold_plug_str.Count - 1
            If gold_plug_str(array1) IsNot Nothing Then

                dg_table.Item(array1, 1, -1) = Trim(gold_plug_str(array1))

            End If
        Next
        UpdateHelpArray(dg_table)

    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Dim array1 As Integer
        Dim array2 As Integer


        ' Rebuilds rows 0 and 1 from the column 1 text. For example, "AB" becomes 65, 66, fifteen
        ' spaces (32), then 0 in byte 17. Characters beyond the 17th are dropped, and rows 2 to 7
        ' are left unchanged.
        For array1 = 0 To 1
            For array2 = 0 To 17
                If array2 = 17 Then
                    gold_plug(array1, array2) = 0
                Else
                    If Mid(dg_table.Item(array1, 1, -1), array2 + 1, 1) = "" Then
                        gold_plug(array1, array2) = Asc(" ")
                    Else
                        gold_plug(array1, array2) = Asc(Mid(dg_table.Item(array1, 1, -1), array2 + 1, 1))
                    End If


                End If
            Next
        Next
    End Sub
End Class


''' <summary>
''' Exchanges one record (device id, direction, factor) with table command 228 and shows its
''' direction and factor in a single row.
''' </summary>
Public Class WindCalibration
    Inherits cPlatinumProTable

    Private Structure WindCalibration_Struct
        Public DeviceID As Integer
        Public Direction As Single
        Public Factor As Single
    End Structure

    ''' <summary>
    ''' Holds the single wind calibration record that CopyData fills in the order DeviceID,
    ''' Direction, Factor.
    ''' </summary>
    Private water_calib As WindCalibration_Struct

    Public Sub New()
        m_intTableCommandID = 228

    End Sub

    Public Overrides Function TableMenuCanBeDisplay() As String

        ' Returns Nothing when a device in the WinDirection group 0 is connected, and otherwise
        ' the warning key; IIf evaluates both branches.
        TableMenuCanBeDisplay = IIf(m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WinDirection", 0), Nothing, "LangKey_WindDirectionWarnningMsg")

    End Function

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim buf_pos As Integer = 1

        ElementConverterA(conv_buf, water_calib.DeviceID, data_direction, buf_pos)
        ElementConverterA(conv_buf, water_calib.Direction, data_direction, buf_pos)
        ElementConverterA(conv_buf, water_calib.Factor, data_direction, buf_pos)


    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = 1

        m_intTableTotalColumns = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        ' DeviceID is not displayed, and column 0 is not written here.
        dg_table.Item(0, 1, -1) = water_calib.Direction
        dg_table.Item(0, 2, -1) = water_calib.Factor

        UpdateHelpArray(dg_table)

    End Sub

End Class

''' <summary>
''' Exchanges one record per silo with table command 47 and shows the silo number, the system and
''' the amount for each.
''' </summary>
Public Class FeedCalibration
    Inherits cPlatinumProTable

    Private Structure FeedCalibration_Struct
        Public System As Byte
        Public Amount As Single

    End Structure

    ''' <summary>
    ''' Sized in InitializeTable; until then it is Nothing, so CopyData and the display fail if they
    ''' run first.
    ''' </summary>
    Private m_structFeedCalibration() As FeedCalibration_Struct

    Public Sub New()
        m_intTableCommandID = 47
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' With zero silos, the bounds 0 To -1 give an empty array and every loop below is skipped.
        ReDim m_structFeedCalibration(0 To m_intNumberOfSilos - 1)

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim buf_pos As Integer = 1

        Dim i As Integer
        Dim dummy As Byte

        ' Each silo uses a system byte, one byte read into dummy and discarded (sent as 0), and
        ' then a Single amount.
        For i = 0 To m_intNumberOfSilos - 1
            ElementConverterA(conv_buf, m_structFeedCalibration(i).System, data_direction, buf_pos)
            ElementConverterA(conv_buf, dummy, data_direction, buf_pos)
            ElementConverterA(conv_buf, m_structFeedCalibration(i).Amount, data_direction, buf_pos)
        Next
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim i As Integer

        For i = 0 To m_intNumberOfSilos - 1

            ' Column 0 is left unwritten; column 1 shows the 1-based silo number and column 3 the
            ' amount after WeightToViewNoFormat.
            dg_table.Item(i, 1, -1) = i + 1
            dg_table.Item(i, 2, -1) = m_structFeedCalibration(i).System
            dg_table.Item(i, 3, -1) = WeightToViewNoFormat(m_structFeedCalibration(i).Amount)

        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = m_intNumberOfSilos

        m_intTableTotalColumns = 4

    End Sub


End Class


''' <summary>
''' Exchanges four Int16 feed line values with table command 235 and shows one value per row in
''' column 1.
''' </summary>
Public Class FeedLineCalibration
    Inherits cPlatinumProTable

    Private Structure FeedLineCalibration_Struct
        Public FeedUp1 As Int16
        Public FeedDown1 As Int16
        Public FeedUp2 As Int16
        Public FeedDown2 As Int16
    End Structure

    Private m_structFeedCalibration As FeedLineCalibration_Struct

    Public Sub New()
        m_intTableCommandID = 235

        _ShowColumnsHeader = True
    End Sub

    Public Overrides Function TableMenuCanBeDisplay() As String

        ' And evaluates both checks; the table is allowed only when both the FeedLineUp and
        ' FeedLineDown groups (group 1) have a connected device.
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineUp", 1) And m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineDown", 1) Then
            TableMenuCanBeDisplay = String.Empty
        Else
            TableMenuCanBeDisplay = "FeedLines_Relay_Define_Msg"
        End If

    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)


    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim buf_pos As Integer = 1



        ElementConverterA(conv_buf, m_structFeedCalibration.FeedUp1, data_direction, buf_pos)
        ElementConverterA(conv_buf, m_structFeedCalibration.FeedDown1, data_direction, buf_pos)
        ElementConverterA(conv_buf, m_structFeedCalibration.FeedUp2, data_direction, buf_pos)
        ElementConverterA(conv_buf, m_structFeedCalibration.FeedDown2, data_direction, buf_pos)

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)

        dg_table.Item(0, 0, -1) = "PP_FeedLine_1"
        dg_table.Item(1, 0, -1) = "PP_FeedLine_3"
        dg_table.Item(2, 0, -1) = "PP_FeedLine_2"
        dg_table.Item(3, 0, -1) = "PP_FeedLine_4"


        dg_table.Item(0, 1, -1) = m_structFeedCalibration.FeedUp1
        dg_table.Item(1, 1, -1) = m_structFeedCalibration.FeedDown1
        dg_table.Item(2, 1, -1) = m_structFeedCalibration.FeedUp2
        dg_table.Item(3, 1, -1) = m_structFeedCalibration.FeedDown2

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Reads the rows back into the fields in the same order in which
        ' ConvertDataFromStructureToDataTable wrote them.
        m_structFeedCalibration.FeedUp1 = dg_table.Item(0, 1, -1)
        m_structFeedCalibration.FeedDown1 = dg_table.Item(1, 1, -1)
        m_structFeedCalibration.FeedUp2 = dg_table.Item(2, 1, -1)
        m_structFeedCalibration.FeedDown2 = dg_table.Item(3, 1, -1)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = 4

        m_intTableTotalColumns = 2

    End Sub

    ''' <summary>
    ''' A value that is not a number in the Int16 range is not applied. Otherwise it is written into a
    ''' copy of the previous table data and into help_array when that exists.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        ' ErrorCode is always clean_exit_with_no_error, even when the value is not applied.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.clean_exit_with_no_error
        m_objCheckValidationResult.ErrorMsg = ""

        ' Math.Round rounds halves to even, so 32767.5 becomes 32768 and is rejected, while
        ' -32768.5 becomes -32768 and is accepted. An accepted value such as "12.4" is stored as
        ' the original text, not as the rounded number.
        If Not IsNumeric(value) OrElse Math.Round(CDbl(value)) < Int16.MinValue OrElse Math.Round(CDbl(value)) > Int16.MaxValue Then Return m_objCheckValidationResult
        If help_array IsNot Nothing Then help_array(row_num, col_num) = value
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        Return m_objCheckValidationResult

    End Function

End Class

''' <summary>
''' Exchanges a cooling value, one value per water meter and a fogger value with table command 48,
''' and shows all of them in column 1.
''' </summary>
Public Class WaterCalibration
    Inherits cPlatinumProTable

    Private m_listWaterCalib As New List(Of Single)

    Private m_intWaterCalib_Cool As Single
    Private m_intWaterCalib_Fogger As Single
    ''' <summary>
    ''' Set by CopyData, so SetRowsAndColsNum gives the right row count only after CopyData has run.
    ''' </summary>
    Private m_intMaxWaterMeterInGroup As Short

    Public Sub New()
        m_intTableCommandID = 48
        _ShowColumnsHeader = False
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim buf_pos As Integer = 1
        Dim waterCalib As Single
        Dim i As Integer

        ' The meter count is read again on every CopyData, so the buffer layout follows the
        ' current size of the WaterMeter group.
        m_intMaxWaterMeterInGroup = m_objDevicesGroupsManager.MaxDevicesInGroup("WaterMeter", 0)

        ' In the buffer the cooling value comes first and the fogger value last, but on the grid
        ' both come after the meters.
        ElementConverterA(conv_buf, m_intWaterCalib_Cool, data_direction, buf_pos)

        m_listWaterCalib.Clear()

        For i = 0 To m_intMaxWaterMeterInGroup - 1
            ElementConverterA(conv_buf, waterCalib, data_direction, buf_pos)
            m_listWaterCalib.Add(waterCalib)
        Next


        ElementConverterA(conv_buf, m_intWaterCalib_Fogger, data_direction, buf_pos)

    End Sub


    Public Overrides Sub SetRowsAndColsNum()

        ' For example, 3 meters give 5 rows: one per meter plus the cooling row and the fogger
        ' row.
        m_intTableTotalRows = m_intMaxWaterMeterInGroup + 2

        m_intTableTotalColumns = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim i As Integer


        ' After the loop, i equals Count, so the cooling value goes in row Count and the fogger
        ' value in row Count+1; with no meters they land in rows 0 and 1.
        For i = 0 To m_listWaterCalib.Count - 1
            dg_table.Item(i, 1, -1) = m_listWaterCalib(i)
        Next

        dg_table.Item(i, 1, -1) = m_intWaterCalib_Cool
        i += 1
        dg_table.Item(i, 1, -1) = m_intWaterCalib_Fogger

        UpdateHelpArray(dg_table)
    End Sub

End Class

Public Class PotentiometerCalibration
    Inherits cPlatinumProTable

    Public Sub New()
        m_intTableCommandID = 48
        _ShowColumnsHeader = False
    End Sub

End Class

''' <summary>
''' VBFixedArray(19) declares 20 elements (0 to 19) per array, but the arrays stay Nothing until
''' Initialize allocates them.
''' </summary>
Friend Structure NippleFlush_Struct

    <VBFixedArray(19)> Dim From_T() As Short
    <VBFixedArray(19)> Dim On_T() As Byte
    <VBFixedArray(19)> Dim Status() As Byte

    Public Sub Initialize()
        ReDim From_T(19)
        ReDim On_T(19)
        ReDim Status(19)
    End Sub

End Structure
