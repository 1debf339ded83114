' Moves three controller tables between a raw byte buffer, in-memory fields and the grid shown to
' the user. AlarmEcPhAlarmSetting unpacks ten alarm rows from conv_buf in CopyData and shows them
' in ConvertDataFromStructureToDataTable. It then checks edits against help_array in
' CheckValidation and writes them back in UpdateStruct. VersionInfo reads nothing from the
' controller and fills its grid from house information and from two DLL files beside the running
' assembly. MainScreenStatuses unpacks dashboard status bytes, and watches the fertigation state
' and a signature byte to decide when to re-read and what to log.
Imports System.IO
Imports ControllerConfiguration
Imports DalnoMex

''' <summary>
''' Ten EC/pH alarm items, each with irrigation-stop, dose-stop and alarm flags plus a delay in
''' seconds, exchanged as one record under command 141.
''' </summary>
Public Class AlarmEcPhAlarmSetting
    Inherits cIrriProTable

    Private Const ALARM_SETTING_ITEMS As Integer = 10
    ''' <summary>
    ''' Arrays are sized to ALARM_SETTING_ITEMS, so index cnt in CopyData and row i1 in the grid
    ''' methods refer to the same alarm.
    ''' </summary>
    Private m_structAlarmSettings = New AlarmEcPhAlarmSettingsData(ALARM_SETTING_ITEMS)

    Private Structure AlarmEcPhAlarmSettingsData
        Public stop_irri() As Byte '      , 2 =  8 	  'yes,no,nc
        Public stop_fert() As Byte '      , 2 =  8 	  'yes,no,nc
        Public alarm() As Byte '      , 2 =  8 	  'yes,no,nc
        Public delay() As UInteger '      , 2 = 16

        Public Sub New(ByVal Qty As Byte)
            ' Qty - 1 is the upper bound, so Qty 10 gives indices 0 to 9.
            ReDim stop_irri(Qty - 1), stop_fert(Qty - 1), alarm(Qty - 1), delay(Qty - 1)
        End Sub
    End Structure

    Private Const DESCRIPTION_COL As Byte = 0
    Private Const IRRIGATION_COL As Byte = 1
    Private Const DOSE_COL As Byte = 2
    Private Const DELAY_COL As Byte = 3
    Private Const ALARM_ACTIVE_COL As Byte = 4
    Private m_objStruct(ALARM_SETTING_ITEMS, 5) As Byte

    ''' <summary>
    ''' Description keys in row order; the ten entries must stay in step with ALARM_SETTING_ITEMS
    ''' when an alarm is added.
    ''' </summary>
    Private AlarmSettingsItems As New List(Of String)(New String() {"LangKey_EcHighFail", "LangKey_EcLow", "LangKey_PhHigh", "LangKey_PhLowFail", "LangKey_EcPhFail", "LangKey_EcPreLow", "LangKey_ETankFresh", "LangKey_ETankDrain", "LangKey_EcSensorDif", "LangKey_PhSensorDif"})


    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 141
        m_enumTableVersion = TableVersion.VERSION_0
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The whole structure is one record, so record size and total table size are the same
        ' value.
        struct_size = Utilities.sizeof(m_structAlarmSettings)

        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Offset starts at 1, so byte 0 of conv_buf is skipped. Fields are taken in buffer order
        ' stop_irri, stop_fert, alarm, delay, which differs from grid order, where delay (column
        ' 3) comes before alarm (column 4).
        Dim offset As Int32 = 1

        For cnt As Int32 = 0 To ALARM_SETTING_ITEMS - 1
            Utilities.ElementConverter(conv_buf, m_structAlarmSettings.stop_irri(cnt), data_direction, offset, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structAlarmSettings.stop_fert(cnt), data_direction, offset, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structAlarmSettings.alarm(cnt), data_direction, offset, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structAlarmSettings.delay(cnt), data_direction, offset, IsBigEndian)
        Next

    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("EcPhAlarmSettings", "PrepareMDT", 0, 0, ex.Message, Nothing, Nothing, "", Nothing)
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()

        ' Five columns match DESCRIPTION_COL through ALARM_ACTIVE_COL (0 to 4), with one row per
        ' alarm item.
        m_intTableTotalColumns = 5
        m_intTableTotalRows = ALARM_SETTING_ITEMS

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try

            For i1 As Int32 = 0 To ALARM_SETTING_ITEMS - 1
                dg_table.AddData(AlarmSettingsItems(i1), i1, DESCRIPTION_COL)
                dg_table.AddData(m_structAlarmSettings.stop_irri(i1), i1, IRRIGATION_COL)
                dg_table.AddData(m_structAlarmSettings.stop_fert(i1), i1, DOSE_COL)
                ' Delay is kept as whole seconds and shown as minutes and seconds; UpdateStruct
                ' turns it back with FromTimeToNum.
                dg_table.AddData(Utilities.FromSecondsToMM99SS59(m_structAlarmSettings.delay(i1)), i1, DELAY_COL)
                dg_table.AddData(m_structAlarmSettings.alarm(i1), i1, ALARM_ACTIVE_COL)
            Next
            ' Copies the grid into help_array, the last accepted values that CheckValidation
            ' restores on rejection.
            MyBase.UpdateHelpArray(dg_table)

        Catch ex As Exception
            Utilities.WriteErrorToFile("EcPhAlarmSettings", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString, Nothing, Nothing, "", Nothing)
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try

            ' The column numbers here are the same as the *_COL constants. If a cell throws,
            ' the rows before it have already been written, the error is logged and the
            ' transmit is aborted.
            For i1 As Int32 = 0 To ALARM_SETTING_ITEMS - 1
                m_structAlarmSettings.stop_irri(i1) = dg_table.item(i1, 1)
                m_structAlarmSettings.stop_fert(i1) = dg_table.item(i1, 2)
                m_structAlarmSettings.delay(i1) = Utilities.FromTimeToNum(dg_table.item(i1, 3))
                m_structAlarmSettings.alarm(i1) = dg_table.item(i1, 4)
            Next

        Catch ex As Exception
            Utilities.WriteErrorToFile("EcPhAlarmSettings", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString, Nothing, Nothing, "", Nothing)
            AbortTransmit = True
        End Try
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        ' Reset starts the result from the table as it was before the edit; only the changed cell
        ' is rewritten below.
        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        Dim default_values_check As CheckValidErrorCodes = CheckDefaultValidation(value)

        If default_values_check <> CheckValidErrorCodes.NO_ERROR Then
            Return m_objCheckValidationResult
        End If
        ' An empty cell is put back to its help_array value; for example, clearing a delay of
        ' 01:30 shows 01:30 again.
        If value.ToString = "" Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If
        ' The delay column holds minutes and seconds as text.
        If Not (Utilities.CheckMinus(value)) Or (col_num <> DELAY_COL And Not IsNumeric(value)) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' An accepted value goes into both the result and help_array, so later rejections fall
        ' back to it.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        help_array(row_num, col_num) = value
        Return m_objCheckValidationResult
    End Function

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        ' Every cell gets 0 for both limits and an empty message, whatever row or column is asked
        ' for.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Return m_objNumricMinMaxValue
    End Function


End Class

''' <summary>
''' Read-only sheet (command 254, no column headers) listing the controller type and version and the
''' versions of two local DLLs.
''' </summary>
Public Class VersionInfo
    Inherits cIrriProTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 254
        _ShowColumnsHeader = False
        m_strTableName = "TableName_Version"
    End Sub

    Public Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 4
    End Sub

    ''' <summary>
    ''' Returns True without reading, so ConvertDataFromStructureToDataTable builds every row
    ''' locally.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primery As Byte, offset As UInt16) As Boolean

        Return True

    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim tmpcounter As Int16 = 0
        Utilities.WriteLoggerFile("GENERAL", "TABLE VERSION", enumLoggerLevel.DEBUG, 0, "VERSION==>")
        ' CodeBase is a URI; System.Uri.LocalPath turns it into a file path, and both DLLs are
        ' looked for in its directory.
        Dim strPath As String = Path.GetDirectoryName(New System.Uri(System.Reflection.Assembly.GetExecutingAssembly.GetName().CodeBase).LocalPath)
        Utilities.WriteLoggerFile("GENERAL", "ConvertDataFromStructureToDataTable", enumLoggerLevel.DEBUG, 0, strPath)
        Dim DalraZoDLLPath As String = strPath & "\DalraZo.WebSite.dll"
        Dim RNBLClientDllPath As String = strPath & "\ValbeTix.dll"
        ' Joins the three parts with dots; for example, major 3, minor 12 and revision 5 give
        ' "3.12.5".
        Dim controllerversion As String = m_objConfigurator.m_objHouseInfo.ControllerVersionMajor.ToString() & "." & m_objConfigurator.m_objHouseInfo.ControllerVersionMinor.ToString() & "." & m_objConfigurator.m_objHouseInfo.ControllerVersionRevision.ToString()

        ' Rows 0 to 3 match the four rows in SetRowsAndColsNum. Column 0 holds a language key,
        ' column 1 the value, and column 2 a file date on the DLL rows only.
        dg_table.AddData("AP_HouseScan_CONTROLLER_TYPE", tmpcounter, 0)
        dg_table.AddData("AP_ControllerTypes_" & m_objConfigurator.m_objHouseInfo.strControllerType, tmpcounter, 1)
        tmpcounter += 1

        dg_table.AddData("LangKey_ContVersion", tmpcounter, 0)
        dg_table.AddData(controllerversion, tmpcounter, 1)
        tmpcounter += 1


        dg_table.AddData("LangKey_UIServerVersion", tmpcounter, 0)
        ' Assembly.LoadFrom loads the file into this process to read its version. With no Try
        ' here, a missing or unloadable file throws to the caller and the rows after it stay
        ' empty.
        dg_table.AddData(Reflection.Assembly.LoadFrom(DalraZoDLLPath).GetName.Version, tmpcounter, 1)
        dg_table.AddData(My.Computer.FileSystem.GetFileInfo(DalraZoDLLPath).LastWriteTime, tmpcounter, 2)
        tmpcounter += 1

        dg_table.AddData("LangKey_UIClientVersion", tmpcounter, 0)
        dg_table.AddData(Reflection.Assembly.LoadFrom(RNBLClientDllPath).GetName.Version, tmpcounter, 1)
        dg_table.AddData(My.Computer.FileSystem.GetFileInfo(RNBLClientDllPath).LastWriteTime, tmpcounter, 2)


        MyBase.UpdateHelpArray(dg_table)

    End Sub

End Class
''' <summary>
''' Dashboard status table (command 22) that turns flushing, misting, cooling, irrigation,
''' fertigation and booster bytes into On/Off keys or raw numbers for the main screen.
''' </summary>
Public Class MainScreenStatuses
    Inherits DashBoard

    ''' <summary>
    ''' Flushing holds four bytes: status, delta pressure, active flag and filter quantity, in the
    ''' order the properties below read them.
    ''' </summary>
    Public m_structDashboardStatuses As DashboardStatusesStruct = New DashboardStatusesStruct(4)
    Public LastFertStatus As ON_OFF = ON_OFF.OFF
    ''' <summary>
    ''' Counts the coming ShouldReadEC_PH_Status calls that return True whatever Fert holds.
    ''' </summary>
    Public ReloadCounter As Integer = 0

    Structure DashboardStatusesStruct
        Public Flushing() As Byte
        Public Misting As Byte
        Public Cooling As Byte
        Public Irrigation As Byte
        Public Fert As Byte
        Public Booster As Byte
        Public signaturedChangedFlag As Byte
        Public alarmChangeFlag As Byte

        ''' <summary>
        ''' The argument is not used; the constructor only allocates Flushing with bounds 0 to 3.
        ''' </summary>
        Public Sub New(ByVal Dummy As Int32)
            ReDim Flushing(3)
        End Sub
    End Structure

    Public Const QTY_FERT As Byte = 4

    Public ReadOnly Property Flushing_Status As String '0,0,0,0
        Get
            ' 0 and 1 map to the Off and On keys; any other value is returned as its number in
            ' text, so 2 gives "2".
            If m_structDashboardStatuses.Flushing(0) = 0 Then
                Return "LangKey_Off"
            ElseIf m_structDashboardStatuses.Flushing(0) = 1 Then
                Return "LangKey_On"
            Else
                Return m_structDashboardStatuses.Flushing(0)
            End If
        End Get
    End Property

    Public ReadOnly Property Flushing_Delta_Pressure() As String
        Get
            Return PressureToView(m_structDashboardStatuses.Flushing(1))
        End Get
    End Property


    ''' <summary>
    ''' Every read changes ReloadCounter. With Fert off and the counter at 0, calls alternate
    ''' between False (counter set to 1) and True (counter back to 0). After a Fert change the
    ''' counter is 3, so the next three calls return True and the fourth returns whether Fert is 1.
    ''' </summary>
    Public ReadOnly Property ShouldReadEC_PH_Status() As Boolean
        Get
            If ReloadCounter > 0 Then
                ReloadCounter -= 1
                Return True
            Else
                ReloadCounter = 1
                Return m_structDashboardStatuses.Fert = 1
            End If
        End Get
    End Property


    Public ReadOnly Property Flushing_Active() As String
        Get
            Return CStr(m_structDashboardStatuses.Flushing(2))
        End Get
    End Property


    Public ReadOnly Property Flushing_Filter_Qty() As String
        Get
            Return m_structDashboardStatuses.Flushing(3)
        End Get
    End Property


    Public ReadOnly Property Misting_() As String
        Get
            ' Only exactly 1 shows On; any other byte, not just 0, shows Off.
            If m_structDashboardStatuses.Misting = 1 Then
                Return "LangKey_On"
            Else
                Return "LangKey_Off"
            End If
        End Get
    End Property


    Public ReadOnly Property Cooling_() As String
        Get
            If m_structDashboardStatuses.Cooling = 1 Then
                Return "LangKey_On"
            Else
                Return "LangKey_Off"
            End If
        End Get
    End Property

    Public ReadOnly Property Irrigation_() As String
        Get
            If m_structDashboardStatuses.Irrigation = 1 Then
                Return "LangKey_On"
            Else
                Return "LangKey_Off"
            End If
        End Get
    End Property

    Public ReadOnly Property Fert_() As String
        Get
            If m_structDashboardStatuses.Fert = 1 Then
                Return "LangKey_On"
            Else
                Return "LangKey_Off"
            End If
        End Get
    End Property

    Public ReadOnly Property Booster_() As String
        Get
            If m_structDashboardStatuses.Booster = 1 Then
                Return "LangKey_On"
            Else
                Return "LangKey_Off"
            End If
        End Get
    End Property
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 22
        m_enumTableVersion = TableVersion.VERSION_0
    End Sub

    ''' <summary>
    ''' Reads the statuses table of controller Primary the way the main screen is read; True when
    ''' the controller answered, and CopyData then converts it.
    ''' </summary>
    Public Function ReadMainScreenStatuses(ByVal Primary As Integer) As Boolean
        Return ReadMainScreen(CByte(Primary), False) = 0
    End Function



    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        'get starting index
        Dim index As Int32 = 1
        ' Index 1 skips byte 0 of conv_buf. The fields are unpacked before the Try, so a
        ' conversion error is not caught here.
        ReadStatusAndInfoData(index, m_enumTableVersion)
        Try
            ' A zero reference means none has been taken yet, so the first signature read becomes
            ' the reference. If the controller sends 0, the reference stays 0 and is taken again
            ' on the next call.
            If m_intSignatureReference = 0 Then
                m_intSignatureReference = m_structDashboardStatuses.signaturedChangedFlag
                Utilities.WriteLoggerFile("FastMainScreen", "CopyData", m_intControllerID, 0, String.Format("Start Signature With Value: {0}", m_intSignatureReference))
            End If

            ' The reference is not updated in this method, so every later CopyData with a
            ' different signature logs again.
            If m_intSignatureReference <> m_structDashboardStatuses.signaturedChangedFlag Then
                Utilities.WriteLoggerFile("FastMainScreen", "CopyData", m_intControllerID, 0, String.Format("Read New Signature Value: Current Value:{0} New Value read:{1}", m_intSignatureReference, m_structDashboardStatuses.signaturedChangedFlag))
            End If

        Catch ex As Exception
            m_StringExc = ex
            Utilities.WriteErrorToFile("FastMainScreen", "ReadDeviceData", 0, 0, ex.Message, Nothing, Nothing, "", Nothing)
        End Try

    End Sub


    Protected Sub ReadStatusAndInfoData(ByRef index As Int32, ByVal table_version As TableVersion)
        ' Fert is saved before it is overwritten, so the comparison below sees the previous read.
        LastFertStatus = m_structDashboardStatuses.Fert
        ' Every field shares index, so they are taken in this fixed order; moving a line shifts
        ' every later field.
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.Flushing(0), DataDirection.ObjectToBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.Flushing(1), DataDirection.ObjectToBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.Flushing(2), DataDirection.ObjectToBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.Flushing(3), DataDirection.ObjectToBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.Misting, DataDirection.ObjectToBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.Cooling, DataDirection.ObjectToBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.Irrigation, DataDirection.ObjectToBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.Fert, DataDirection.ObjectToBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.Booster, DataDirection.ObjectToBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.signaturedChangedFlag, DataDirection.ObjectToBuffer, index)
        Utilities.ElementConverterA(conv_buf, m_structDashboardStatuses.alarmChangeFlag, DataDirection.ObjectToBuffer, index)
        ' A change either way, on to off or off to on, forces the next three
        ' ShouldReadEC_PH_Status reads to True.
        If LastFertStatus <> m_structDashboardStatuses.Fert Then
            ReloadCounter = 3
        End If
    End Sub


End Class
