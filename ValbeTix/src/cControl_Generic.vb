' Drives a generic controller by reading each room's dashboard as an XML element and turning its
' Property name/value pairs into main-screen DataTables, status-bar fields and dashboard overview
' cells. The element comes from the controller through the message assembly, or from a saved file
' in offline mode. ReadAndDisplayMainScreenData first runs ReadMainScreenTable, which stores the
' element per room in m_dicRoomsMainScreenElements. It then runs CreateMainScreenTable, which
' loads field metadata from GenericMDTFields.xml and passes the properties to
' InitMainScreenParameters and SetStatusBarParameters. For each property key, the metadata decides
' which output table gets rows and whether the value is plain, a time or a comma-separated device
' list. FillOverviewInfoInRow reads the same stored element later, and the remaining members read,
' transmit and look up settings tables through the shared m_objTablesPreferencesInitiator, read
' passwords and send an alarm reset.
Imports System.Xml.Serialization
Imports System.Xml.Linq
Imports CSharpLibraries
Imports PlatinumPro.AlarmCode
Imports PlatinumPro.DataCollect
Imports PlatinumPro.DataRead
Imports PlatinumPro.SecurityConfig
Imports PlatinumPro.TimeZones
Imports PlatinumPro
Imports System.IO
Imports System.Data
Imports DalnoMex
Imports SolnoLio
Imports DalnoMex.modConsts

''' <summary>
''' CreateMainScreenTable, InitMainScreenParameters and ReadMainScreenTable are Overridable and
''' share their state through the protected fields below.
''' </summary>
Friend Class cControl_Generic
    Inherits BasePlatinumController

#Region "Const"
    ''' <summary>
    ''' Column names of every main-screen DataTable built by AddParameterTableToMainScreen; the last
    ''' four columns exist only in tables created for a device field.
    ''' </summary>
    Protected Const ParameterKeyName As String = "ParameterKeyName"
    Protected Const ParameterDisplayName As String = "ParameterDisplayName"
    Protected Const ParameterValue As String = "ParameterValue"
    Protected Const ParameterData As String = "ParameterData"
    Protected Const ParameterTitle As String = "ParameterTitle"
    Protected Const ParameterUnitType As String = "ParameterUnitType"
    Protected Const IsDeviceActive As String = "IsDeviceActive"
    Protected Const UnitOfMeasurement As String = "UnitOfMeasurement"
    Protected Const ParameterRoomNumber As String = "ParameterRoomNumber"
    Protected Const Icon As String = "Icon"
    Protected Const ParameterCategory As String = "ParameterCategory"
#End Region


#Region "Variables"
    Protected m_objMain_Screen As Object
    Protected m_enumMainScreenReadResult As Communication.ProtocolError
    ''' <summary>
    ''' Block list and current index compared by GetNextMainScreenBlock.
    ''' </summary>
    Protected m_listObjDataBlocksAttribute As New List(Of DalnoMex.CommunicationBlockAttribute)
    Protected m_intCurrentMainScreenBlockIndex As Byte
    Protected m_arrayByteMainScreenData() As Byte
    Public password As PlatinumPro.Password
    Protected m_listStrRelatedTablesObjectNames As List(Of String)
    ''' <summary>
    ''' Last dashboard XML element per room, keyed by room number; written by ReadMainScreenTable
    ''' and read by CreateMainScreenTable and FillOverviewInfoInRow, whose lookups throw for a room
    ''' with no entry yet.
    ''' </summary>
    Protected m_dicRoomsMainScreenElements As New Dictionary(Of Int16, XElement)
    ''' <summary>
    ''' Typed as Object so it can hold a SerializableDictionary of any T; its members are called
    ''' late-bound, and InitMainScreenParameters reads its values as GenericMDTField.
    ''' </summary>
    Protected m_dicGenericMDTFields As Object
    Protected m_strMDTXmlFilePath As String
    ''' <summary>
    ''' Set from the ControlStatus property by SetStatusBarParameters; HouseBroodingMode does not
    ''' read it.
    ''' </summary>
    Protected m_intHouseMode As eHouseBroodingMode
    ''' <summary>
    ''' Set from the AlarmSignal property by SetStatusBarParameters and exposed through
    ''' IsAlarmsExist.
    ''' </summary>
    Protected m_boolIsActiveAlarmsExists As Boolean

#End Region

    Sub New(ByVal _objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)
        m_boolSupportSignatureBL = False
        m_boolLoadConfigProcessSucceded = True
        m_intControllerMemoryVersion = 1 ' by default memory version is 1
        m_intControllerVerMajor = 1 ' by default Main version is 1

        ' Wraps CreateTableObject so InitTablePreferencesBasicData can pass it to the initiator as
        ' FuncCreateReferenceToTableObject.
        m_objFuncCreateReferenceToTableObject = New Func(Of String, cTable)(AddressOf CreateTableObject)
        m_objTablesPreferencesInitiator = New TablesPreferencesInitiator(_objCommincationMessageAssembly)
        ' A plain concatenation, so XMLFolder serves as a directory prefix; the file is opened
        ' again on each CreateMainScreenTable call.
        m_strMDTXmlFilePath = XMLFolder & "GenericMDTFields.xml"
    End Sub

    ''' <summary>
    ''' Returns the general mode constant regardless of the ControlStatus value kept in
    ''' m_intHouseMode.
    ''' </summary>
    Public Overrides ReadOnly Property HouseBroodingMode As Byte
        Get
            Return eHouseBroodingMode.BROODER_MODE_GENERAL
        End Get
    End Property

    Public ReadOnly Property IsAlarmsExist() As Boolean
        Get
            Return m_boolIsActiveAlarmsExists
        End Get
    End Property

    Public Overrides ReadOnly Property EmptyHouse() As YES_NO
        Get
            Return YES_NO.NO
        End Get

    End Property

    ''' <summary>
    ''' Builds a new object on every get; each unit string is a language-key lookup indexed by the
    ''' controller's current unit setting, for example TempUnit selects the temperature unit key.
    ''' </summary>
    Public Overrides ReadOnly Property ExtendedControllerInfo() As DalnoMex.ExtandControllerInfo
        Get
            Dim tempExtendedControllerInfo As New DalnoMex.ExtandControllerInfo()
            With tempExtendedControllerInfo
                .strCapcityUnit = DalnoMex.Utilities.LANG_KEY_CAPACITY_UNITS(CapacityUnit)
                .strLengthUnit = DalnoMex.Utilities.LANG_KEY_METRIC_NONE_METRIC(LengthUnit)
                .strPressureUnit = DalnoMex.Utilities.LANG_KEY_PRESSURE_UNIT(PressureUnit)
                .strTemperatureUnit = DalnoMex.Utilities.LANG_KEY_TEMP_UNITS(TempUnit)
                .strWeightUnit = DalnoMex.Utilities.LANG_KEY_WEIGHT_UNIT(WeightUnit)
                .strVolumeUnit = DalnoMex.Utilities.LANG_KEY_VOLUME_UNIT(VolumeUnit)
            End With
            Return tempExtendedControllerInfo
        End Get
    End Property

    ''' <summary>
    ''' With EmptyHouse as overridden here returning NO, this yields an empty string.
    ''' </summary>
    Public ReadOnly Property HouseModeString() As String
        Get
            If (Me.EmptyHouse = YES_NO.YES) Then
                Return "Empty House"
            Else
                Return String.Empty
            End If

        End Get
    End Property

#Region "Configuration"
    Protected Overrides ReadOnly Property MetadataType() As DataLoadingType
        Get
            Return DataLoadingType.Generic
        End Get
    End Property

    ''' <summary>
    ''' Only stores the manager; AddNewMainScreenRow and device rows later use it for display-name
    ''' lookups, so it has to be set before a main screen is built.
    ''' </summary>
    Public Overrides Sub DefaultMainScreen(ByVal objMainScreenParametersManager As clsMainScreenParametersManager)
        m_objMainScreenParametersManager = objMainScreenParametersManager
    End Sub


#End Region

    ''' <summary>
    ''' Returns False without reading alarms or changing the passed object.
    ''' </summary>
    Public Overrides Function ReadAlarmFromController(ByRef Alarms As cNetAlarm) As Boolean
        Return False
    End Function

    ''' <summary>
    ''' TableObj is not used; the main screen comes from the room's dashboard element, and any
    ''' exception from reading or building is logged and reported as the Error state.
    ''' </summary>
    Public Overrides Function ReadAndDisplayMainScreenData(ByVal TableObj As SolnoLio.cTable, ByVal SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        Try
            ' Read the actual data from the controller
            ReadMainScreenTable()
            ' The Boolean from ReadMainScreenTable is not checked: after a failed read the room's
            ' previously stored element, if any, is rendered again; otherwise the dictionary
            ' lookup in CreateMainScreenTable throws and the Error state is returned.
            CreateMainScreenTable(Of GenericMDTField)(SelectedLanguage) ' Create MS while overriding default object type

            ' Success moves the read process on to its background-command validation state.
            Return MainScreenTableReadProcessStates.MainScreenTableReadProcess_BackgroundCommandsValidation

        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl_Generic", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, ex.ToString)
            Return MainScreenTableReadProcessStates.MainScreenTableReadProcess_Error
        End Try
    End Function

    ''' <summary>
    ''' T is the type the metadata file is deserialized into; the caller in this class passes
    ''' GenericMDTField, which InitMainScreenParameters expects.
    ''' </summary>
    Protected Overridable Sub CreateMainScreenTable(Of T)(ByVal SelectedLanguage As Lang)
        Utilities.WriteLoggerFile("cControl_Generic", "CreateMainScreenTable", , , "Creating main screen table process has started.")

        ' Pick up all properties nodes from rooms elements
        Dim tempMainScreenElement As XElement = m_dicRoomsMainScreenElements(RoomNumber).Descendants("Properties").FirstOrDefault()
        Dim tempMainScreenProperties As New Dictionary(Of String, Object)
        ' Only Property nodes under the first Properties node are taken; with no Properties node
        ' the element is Nothing and this loop throws out of the method.
        For Each tempPropertyElement In tempMainScreenElement.Descendants("Property")
            Try
                ' A duplicate name keeps the last value; a Property missing its name or value
                ' attribute throws, is logged and skipped, and the loop goes on.
                tempMainScreenProperties(tempPropertyElement.Attribute("name").Value) = tempPropertyElement.Attribute("value").Value
            Catch ex As Exception
                Utilities.WriteErrorToFile("cControl_Generic", "CreateMainScreenTable", 0, 0, ex.Message)
            End Try
        Next

        ' Create XML serializer object
        Dim serializer As New XmlSerializer(GetType(SerializableDictionary(Of String, T)))

        ' Verify the MDT file exists
        If Not File.Exists(Me.m_strMDTXmlFilePath) Then
            ' When the metadata file is missing the method returns before any table or status-bar
            ' field is touched, so the previous main-screen data stays in place.
            Utilities.WriteErrorToFile("cControl_Generic", "CreateMainScreenTable", 0, 0, String.Format("Metadata file ""{0}"" was not found.", Me.m_strMDTXmlFilePath))
            Return
        End If

        ' Read MDT file
        Using xmlFileReader As New StreamReader(Me.m_strMDTXmlFilePath)
            Me.m_dicGenericMDTFields = New SerializableDictionary(Of String, T)
            ' The Deserialize result replaces the empty dictionary created just above.
            Me.m_dicGenericMDTFields = serializer.Deserialize(xmlFileReader)
        End Using

        ' Set the Main Screen Tables
        InitMainScreenParameters(tempMainScreenProperties, SelectedLanguage)

        ' Set the Status Bar parameters
        SetStatusBarParameters(tempMainScreenProperties)
    End Sub

    ''' <summary>
    ''' DataSet.Clear empties the rows but keeps the tables, so on later refreshes the Contains
    ''' check below finds the tables already present and only new rows are added.
    ''' </summary>
    Protected Overridable Sub InitMainScreenParameters(ByVal mainScreenProperties As Dictionary(Of String, Object),
                                                       ByVal selectedLanguage As Lang)

        ' Reset the main screen touch data table
        Me.m_dsMainScreenTouchData.Clear()

        ' Setup parameters metadata
        Me.AddConntrollerConnectionStatusFieldToMainScreen(selectedLanguage)

        ' Iterate over the properties of the main screen
        For Each key In mainScreenProperties.Keys
            Try
                ' Properties without a metadata entry are ignored; a key that fails is logged and
                ' the remaining keys still run.
                If Me.m_dicGenericMDTFields.ContainsKey(key) Then

                    ' Convert the generic key value to a generic object and use it
                    Dim mdtField As GenericMDTField = Me.m_dicGenericMDTFields(key)

                    ' Add the table metadata if it hasn't already been added
                    If Not Me.m_dsMainScreenTouchData.Tables.Contains(mdtField.OutputTable) Then
                        ' DataSet.Tables.Add throws on a duplicate name, hence the check; a
                        ' table's column set is fixed by whichever field creates it first.
                        AddParameterTableToMainScreen(mdtField)
                    End If

                    ' Add a parament to the current table
                    AddParameterToMainScreenTable(key, mainScreenProperties(key), mdtField, selectedLanguage)
                End If
            Catch ex As Exception
                Utilities.WriteErrorToFile("cControl_Generic", "InitMainScreenParameters", 0, 0, ex.Message)
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Copies four status-bar values out of the dashboard properties; other keys are ignored and a
    ''' parse failure affects only its own key.
    ''' </summary>
    Protected Sub SetStatusBarParameters(ByVal mainScreenProperties As Dictionary(Of String, Object))

        ' Iterate over the properties of the main screen
        For Each key In mainScreenProperties.Keys
            Try
                ' Set the status bar parameter
                Select Case key
                    Case "Day"
                        ' Integer.Parse throws on an empty or non-numeric value, which leaves the
                        ' previous growth day in place.
                        Me.m_intGrowthDay = Integer.Parse(mainScreenProperties(key))
                    Case "ControlStatus"
                        Me.m_intHouseMode = Integer.Parse(mainScreenProperties(key))
                    Case "Time"
                        Me.m_controllerTime = Utilities.FromDosTimeFormatToTime(mainScreenProperties(key))
                    Case "AlarmSignal"
                        ' Only the exact string "1" counts as an active alarm; "0", "" or "01" all
                        ' give False.
                        Me.m_boolIsActiveAlarmsExists = IIf(mainScreenProperties(key) = "1", True, False)
                End Select
            Catch ex As Exception
                Utilities.WriteErrorToFile("cControl_Generic", "SetStatusBarParameters", Me.m_intControllerNumber, 0, "Could not update overview row: " & ex.ToString())
            End Try
        Next
    End Sub

    ''' <summary>
    ''' Runs before any dashboard property is added, so the connection-status row is the first row
    ''' of the General table; the table is created from the HouseConnectionStatus metadata entry
    ''' when missing.
    ''' </summary>
    Private Sub AddConntrollerConnectionStatusFieldToMainScreen(selectedLanguage As Lang)
        Utilities.WriteLoggerFile("cControl_Generic", "AddConntrollerConnectionStatusFieldToMainScreen", m_intControllerNumber, , "started ")



        If Not Me.m_dsMainScreenTouchData.Tables.Contains("General") Then
            Me.AddParameterTableToMainScreen(Me.m_dicGenericMDTFields("HouseConnectionStatus"))
        End If


        ' Empty value and text unit type; the display name is looked up because the key is a
        ' MainScreenParametersKeys name.
        Dim dr As DataRow = AddNewMainScreenRow(MainScreenParametersKeys.HOUSE_CONNECTION_STATUS.ToString(), String.Empty, PlatinumPro.eUnitType.UNITTYPE_Text, MainScreenParametersKeys.HOUSE_CONNECTION_STATUS.ToString(), String.Empty, selectedLanguage, "General")

        Me.m_dsMainScreenTouchData.Tables("General").Rows.Add(dr)


    End Sub

    ''' <summary>
    ''' Creates the table named by the field's OutputTable with seven untyped columns, plus four
    ''' more when the field is a device field so its rows can hold activity, unit, icon and
    ''' category.
    ''' </summary>
    Protected Sub AddParameterTableToMainScreen(ByVal GenericField As GenericMDTField)
        Dim dt As New DataTable(GenericField.OutputTable)

        dt.Columns.Add(ParameterRoomNumber)
        dt.Columns.Add(ParameterKeyName)
        dt.Columns.Add(ParameterDisplayName)
        dt.Columns.Add(ParameterValue)
        dt.Columns.Add(ParameterData)
        dt.Columns.Add(ParameterTitle)
        dt.Columns.Add(ParameterUnitType)

        If GenericField.FieldType = GenericFieldType.DeviceField Then
            dt.Columns.Add(IsDeviceActive)
            dt.Columns.Add(UnitOfMeasurement)
            dt.Columns.Add(Icon)
            dt.Columns.Add(ParameterCategory)
        End If

        Me.m_dsMainScreenTouchData.Tables.Add(dt)
    End Sub

    ''' <summary>
    ''' Turns one dashboard value into zero or more rows of the field's output table, which the
    ''' caller has already created.
    ''' </summary>
    Protected Sub AddParameterToMainScreenTable(ByVal FieldKey As String,
                                                ByVal FieldValue As String,
                                                ByVal GenericField As GenericMDTField,
                                                ByVal SelectedLanguage As Lang)


        Select Case GenericField.FieldType
            Case GenericFieldType.PropertyField
                ' The string is compared with the number 255 after conversion, so "255" marks a
                ' disconnected reading; the handling mode then rewrites FieldValue through its
                ' ByRef parameter.
                If FieldValue = 255 Then
                    SetFieldDisconnectionDisplay(FieldValue, GenericField.HandleDisconnection)
                End If

                ' Remove mode leaves an empty string, so no row is added; for example "255" with
                ' ShowNA becomes the N/A language key and is added.
                If FieldValue <> String.Empty Then
                    Dim dr As DataRow = AddNewMainScreenRow(GenericField.OutputName, FieldValue, GenericField.UnitType, GenericField.ParameterDisplayName, GenericField.OutputName, SelectedLanguage, GenericField.OutputTable)
                    Me.m_dsMainScreenTouchData.Tables(GenericField.OutputTable).Rows.Add(dr)
                End If
            Case GenericFieldType.TimeField
                ' Time values pass through the DOS time conversion before being stored; no
                ' disconnection check is made for them.
                Dim dr As DataRow = AddNewMainScreenRow(GenericField.OutputName, Utilities.FromDosTimeFormatToTime(FieldValue), GenericField.UnitType, GenericField.ParameterDisplayName, GenericField.OutputName, SelectedLanguage, GenericField.OutputTable)
                Me.m_dsMainScreenTouchData.Tables(GenericField.OutputTable).Rows.Add(dr)

            Case GenericFieldType.DeviceField
                ' A device value is a comma-separated list with one entry per device; "21,255,23"
                ' gives three candidate rows.
                Dim stringArray As String() = FieldValue.Split(CChar(","))
                For j = 1 To stringArray.Length

                    Dim row As DataRow = Me.m_dsMainScreenTouchData.Tables(GenericField.OutputTable).NewRow
                    row(ParameterRoomNumber) = RoomNumber
                    ' "#" in OutputName is replaced by the 1-based index, so "Sensor#" yields
                    ' Sensor1, Sensor2 and Sensor3 for the example above.
                    row(ParameterKeyName) = GenericField.OutputName.Replace("#"c, j)

                    Dim strTempValue As String = stringArray(j - 1)

                    ' A disconnected entry gets its value rewritten and no unit, so no unit is
                    ' shown beside the replacement text; other entries get the field's unit.
                    If strTempValue = 255 Then
                        SetFieldDisconnectionDisplay(strTempValue, GenericField.HandleDisconnection)
                        ' In Remove mode the row was created but is skipped here before it is
                        ' added to the table.
                        If (strTempValue = String.Empty) Then
                            'This field has a disconnection status and we diced to remove it.
                            Continue For
                        End If
                        'when value is in valid, we should not display the unit of measure to the user.
                    Else
                        row(UnitOfMeasurement) = GenericField.UnitOfMeasurement
                    End If

                    row(ParameterValue) = strTempValue
                    Dim outputKeyName As String = GenericField.OutputName.Replace("#"c, j)
                    Dim tempKey As MainScreenParametersKeys
                    ' The display name is set only when the numbered key parses as a
                    ' MainScreenParametersKeys name; otherwise the column stays DBNull.
                    If Not String.IsNullOrEmpty(outputKeyName) AndAlso [Enum].TryParse(outputKeyName, tempKey) Then
                        row(ParameterDisplayName) = Me.m_objMainScreenParametersManager.GetItemNameByKey(tempKey, SelectedLanguage)
                    End If
                    row(ParameterCategory) = GenericField.ParameterCategory
                    Dim icon_id As eTemperatureSensorsIcon
                    ' The icon is stored as the enum's integer only when the metadata name parses;
                    ' an unknown name leaves the column empty.
                    If [Enum].TryParse(Of eTemperatureSensorsIcon)(GenericField.Icon, icon_id) Then
                        row(Icon) = CInt(icon_id)
                    End If
                    row(ParameterUnitType) = GenericField.UnitType

                    Me.m_dsMainScreenTouchData.Tables(GenericField.OutputTable).Rows.Add(row)
                Next


        End Select
    End Sub


    ''' <summary>
    ''' Rewrites the value in place according to the field's disconnection mode; any other mode
    ''' leaves the value unchanged.
    ''' </summary>
    Protected Sub SetFieldDisconnectionDisplay(ByRef FailedReason As String,
                                               ByVal handleDisconnection As HandleDisconnectedDevice)

        Select Case handleDisconnection
            Case HandleDisconnectedDevice.ShowEmpty
                FailedReason = Utilities.DASHBOARD_NONE_STRING
            Case HandleDisconnectedDevice.ShowNA
                FailedReason = Utilities.LANG_KEY_NA
            Case HandleDisconnectedDevice.Remove
                FailedReason = String.Empty
        End Select
    End Sub

    ''' <summary>
    ''' Builds the row but does not add it; callers add it to outputTableName, which must already
    ''' exist. ParameterData and ParameterTitle are not filled here.
    ''' </summary>
    Protected Function AddNewMainScreenRow(ByVal keyName As String, ByVal value As String, ByVal unitType As String, ByVal displayName As String, ByVal outputName As String, ByVal selectedLanguage As Lang, ByVal outputTableName As String) As DataRow

        Dim tempRow As DataRow = Me.m_dsMainScreenTouchData.Tables(outputTableName).NewRow

        tempRow(ParameterRoomNumber) = Me.RoomNumber
        tempRow(ParameterKeyName) = keyName
        tempRow(ParameterValue) = value
        tempRow(ParameterUnitType) = unitType

        Dim tempKey As MainScreenParametersKeys
        ' The lookup key is parsed from outputName, while displayName only has to be non-empty.
        If Not String.IsNullOrEmpty(displayName) AndAlso [Enum].TryParse(outputName, tempKey) Then
            tempRow(ParameterDisplayName) = Me.m_objMainScreenParametersManager.GetItemNameByKey(tempKey, selectedLanguage)
        End If

        Return tempRow
    End Function


    ''' <summary>
    ''' Reads this room's main screen, the XML request named by comm_set.XMLDashboardRequestName,
    ''' as the rooms manager reads the active alarms (from the saved file when offline), and keeps
    ''' it for CreateMainScreenTable. False, with the protocol error kept, when the read fails.
    ''' </summary>
    Protected Overridable Function ReadMainScreenTable() As Boolean
        ' Placeholder element; both branches that reach the store below replace or fill it.
        Dim xMainScreen As New XElement("XMLRequest")
        If IsOfflineMode Then
            ' Offline mode loads XMLFolder\controller\room\request.xml; XElement.Load throws if
            ' that file is missing.
            xMainScreen = XElement.Load($"{XMLFolder}{m_intControllerNumber}\{RoomNumber}\{config_set.comm_set.XMLDashboardRequestName}.xml")
        ElseIf Not CType(m_objCommincationMessageAssembly, Communication.MessageAssembly).ReadMessage(xMainScreen, CByte(m_intControllerNumber), RoomNumber, 0, config_set.comm_set.XMLDashboardRequestName) Then
            ' The protocol error is kept, and the room's previously stored element is left
            ' unchanged.
            m_enumMainScreenReadResult = CType(m_objCommincationMessageAssembly, Communication.MessageAssembly).GetProtocolError()
            Return False
        End If
        ' A successful read replaces the room's element, keyed as a Short.
        m_dicRoomsMainScreenElements(CShort(RoomNumber)) = xMainScreen
        Return True
    End Function

    Private Function GetNextMainScreenBlock() As Boolean
        ' True when another block follows the current index: with three blocks, index 1 gives True
        ' and index 2 gives False.
        If m_intCurrentMainScreenBlockIndex + 1 < m_listObjDataBlocksAttribute.Count Then
            Return True
        End If
        Return False
    End Function

    Friend Overrides Sub InitMainScreenTableData()
    End Sub

    ''' <summary>
    ''' Copies the controller's settings into the shared initiator that every InitializeTable call
    ''' in this class receives, so tables initialised earlier saw whatever the initiator held at
    ''' that moment.
    ''' </summary>
    Public Overrides Sub InitTablePreferencesBasicData()
        m_objTablesPreferencesInitiator.IsBigEndian = _IsBigEndian
        m_objTablesPreferencesInitiator.DeviceID = m_intControllerNumber
        m_objTablesPreferencesInitiator.platinumtype = m_enumControllerType
        m_objTablesPreferencesInitiator.MemoryVersion = m_intControllerMemoryVersion
        m_objTablesPreferencesInitiator.DataForGUI = m_dsDataForGUI
        m_objTablesPreferencesInitiator.TableContainerAssemblyName = TablesAssemblyName()
        m_objTablesPreferencesInitiator.RelatedTablesObjectNames = m_listStrRelatedTablesObjectNames
        m_objTablesPreferencesInitiator.FuncCreateReferenceToTableObject = m_objFuncCreateReferenceToTableObject
        ' GetTableSizeAndVersion exists only on the concrete TablesPreferencesInitiator type,
        ' hence the cast.
        CType(m_objTablesPreferencesInitiator, TablesPreferencesInitiator).GetTableSizeAndVersion = AddressOf GetTableSizeAndVersion
        m_objTablesPreferencesInitiator.AllTablesMetadata = MDTTable
    End Sub


    ''' <summary>
    ''' Prepares a menu table for display by initialising it and, for history tables, switching
    ''' ReadTable to the history database path.
    ''' </summary>
    Protected Overrides Function CreateMenuFromTableObj(ByRef TableObj As SolnoLio.cTable, ByVal MenuID As Integer) As Boolean
        ' Runs before the null check, so the previous table's related objects are released even
        ' when no table is given.
        Utilities.DisposeObject(_TableRelatedObjectList)

        If TableObj Is Nothing Then
            Return False
        End If
        m_boolRequestForHistoryTable = False
        m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName

        TableObj.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)

        PrepareToShowTable()

        If TableObj.IsHistoryTable Then
            ' The menu name is passed both as the table name and as the display name.
            Me.m_objHistoryDBManager.SetTable(TableObj, m_objMenuManager.MenuName(MenuID), m_objMenuManager.MenuName(MenuID))
            m_boolRequestForHistoryTable = True

            If m_strRequestedTableKeyName = "HistoryAlarms" Then
                ' Opening the alarm history starts from an empty alarm collection.
                m_objControllerAlarms = New cNetAlarm
            End If

            CType(TableObj, cHistoryTable).StartReadProcess()
            CType(TableObj, cHistoryTable).LogReadHistory = m_boolLogReadHistory
        End If


        Return True
    End Function

    ''' <summary>
    ''' Dispatches on the flag set by CreateMenuFromTableObj or the GetTable helpers, so one of
    ''' those has to run first for the same table.
    ''' </summary>
    Public Overrides Function ReadTable(ByVal TableObj As SolnoLio.cTable) As Boolean
        ' If table is history then we read the entire table
        If m_boolRequestForHistoryTable Then
            m_objHistoryDBManager.LoadHistoryTable()
            If m_objHistoryDBManager.ErrorExist Then
                ' Only the most recent history error is reported.
                m_strLastTableError = m_objHistoryDBManager.Errors(m_objHistoryDBManager.Errors.Count - 1).ErrorDescription
                Return False
            End If
            Return True
        Else
            Return TableObj.ReadData(Me.m_intControllerNumber, RoomNumber)
        End If
    End Function

    ''' <summary>
    ''' The result is inverted: True means the transmit returned False or threw, False means it
    ''' succeeded.
    ''' </summary>
    Public Overrides Function TransmitProcessDoTransmit(ByVal TableObj As SolnoLio.cTable, ByVal HouseNumber As Integer) As Boolean
        Dim ReturnValue As Boolean = False
        Try
            If Not (TableObj.TransmitData(m_intControllerNumber, CUShort(RoomNumber))) Then ReturnValue = True
        Catch ex As Exception
            ReturnValue = True
            Utilities.WriteErrorToFile("cController", "TransmitProcessDoTransmit", ControlNumber, TableObj.TableCmd, "Table: " & TableObj.ToString & vbTab & ex.ToString)
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Clears PasswordRequired, reads the password table and fills control_pass: index 0 master, 1
    ''' to 5 users, 6 visitor.
    ''' </summary>
    Public Overrides Function CheckPassword(Optional ByVal fromSystemLock As Boolean = False) As Boolean
        PasswordRequired = False
        Try
            password = New PlatinumPro.Password
            password.LoadMetadata = False 'The metadata of the password is different from the Smart_Tables's  metadata
            CType(password, cPlatinumProTable).InitializeTable(m_objTablesPreferencesInitiator, Nothing)
            Dim tempStatusRead = password.ReadData(m_intControllerNumber)
            If tempStatusRead = False Then
                Utilities.WriteLoggerFile("Controller Pro", "CheckPassword", , , " FAILED to read PWD Data -> return status SEARCH_BARN_DONE_FAILED")
                Return False
            End If
            password.CopyData(DataDirection.FromOriginal)
            control_pass(0) = password.MasterPassword
            For userNum As Integer = 1 To 5
                control_pass(userNum) = password.UserPassword(userNum)
            Next
            control_pass(6) = password.VisitorPassword

            ' Zero and non-zero master passwords only produce different log lines; the result is
            ' the read status in both cases, which is True at this point.
            If (Not password.MasterPassword = 0) Then
                Utilities.WriteLoggerFile("Controller Pro", "CheckPassword", , , " password.MasterPassword <> 0 -> return status CHECK_PASSWORD")
            Else
                Utilities.WriteLoggerFile("Controller Pro", "CheckPassword", , , " password.MasterPassword = 0 -> return status SEARCH_BARN_DONE_OK")
            End If
            Return tempStatusRead
        Catch ex As Exception
            Utilities.WriteLoggerFile("Controller Pro", "CheckPassword", , , " FAILED to read PWD Data -> return status SEARCH_BARN_DONE_FAILED")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Passed to the initiator as TableContainerAssemblyName.
    ''' </summary>
    Public Overrides Function TablesAssemblyName() As String
        Return "PlatinumPro"
    End Function

    Public Overrides Sub SetGroupNameToDevices()
    End Sub

    Protected Overrides Sub UpdateOverviewStatusData()

    End Sub

    ''' <summary>
    ''' FillOverviewInfoInRow as defined here adds no alarms, so the caller receives a new empty
    ''' list.
    ''' </summary>
    Public Overrides Sub FillDashboard_OverviewInfoInRow(ByRef dataRow As DataRow, ByRef Alarms As List(Of clsAlarm),
                                                         ByVal listColumns As List(Of String), ByVal DashboardUnits As DalnoMex.UnitsHolder)
        Alarms = New List(Of clsAlarm)
        FillOverviewInfoInRow(dataRow, Alarms, listColumns, DashboardUnits)
    End Sub

    ''' <summary>
    ''' Fills only empty overview cells from this room's stored dashboard element, so a main-screen
    ''' read must have stored it first; a missing room throws outside the per-column try.
    ''' </summary>
    Public Overrides Sub FillOverviewInfoInRow(ByRef dataRow As DataRow, ByRef Alarms As List(Of clsAlarm),
                                               ByVal listColumns As List(Of String), ByVal DashboardUnits As DalnoMex.UnitsHolder)

        ' Unlike CreateMainScreenTable, this takes every Property descendant of the element, not
        ' only those under the first Properties node.
        Dim listMainScreenProperties =
            Me.m_dicRoomsMainScreenElements(RoomNumber).Descendants("Property").Select(
                Function(prop) New With {.PropName = prop.Attribute("name").Value, .PropValue = prop.Attribute("value").Value}).ToList()

        For Each column In listColumns
            Try
                'It is checked before because the overview table should take into consideration values that were read before the table
                If Not IsDBNull(dataRow(column)) Then Continue For

                ' An empty val leaves the cell as DBNull, as happens for the two calculation-date
                ' columns.
                Dim val As String = String.Empty

                ' Enum.Parse throws for a column that is not a DashboardHouseFields name; that
                ' column is logged and skipped.
                Select Case [Enum].Parse(GetType(DashboardHouseFields), column)
                    Case DashboardHouseFields.TEMPERATURE
                        ' Single throws when the property is missing or appears twice, so the cell
                        ' stays DBNull and the error is logged.
                        val = listMainScreenProperties.Where(Function(obj) obj.PropName = "AvgTemperature").Select(Function(obj) obj.PropValue).Single().ToString

                    Case DashboardHouseFields.HUMIDITY_SETPOINT
                        val = listMainScreenProperties.Where(Function(obj) obj.PropName = "HumidityTreatment").Select(Function(obj) obj.PropValue).Single().ToString

                    Case DashboardHouseFields.POLYGON_VENTILATION_CYCLE
                        val = listMainScreenProperties.Where(Function(obj) obj.PropName = "VentilationCycle").Select(Function(obj) obj.PropValue).Single().ToString

                    Case DashboardHouseFields.CURRENT_VENTILATION
                        val = listMainScreenProperties.Where(Function(obj) obj.PropName = "CFM").Select(Function(obj) obj.PropValue).Single().ToString

                    Case DashboardHouseFields.DAILY_WATER_USAGE
                        val = listMainScreenProperties.Where(Function(obj) obj.PropName = "DailyWater").Select(Function(obj) obj.PropValue).Single().ToString

                    Case DashboardHouseFields.DAILY_FEED_USAGE
                        val = listMainScreenProperties.Where(Function(obj) obj.PropName = "DailyFeed").Select(Function(obj) obj.PropValue).Single().ToString

                    ' No value is read for these columns.
                    Case DashboardHouseFields.LAST_BRD_CALC_DATE, DashboardHouseFields.LAST_WGT_CALC_DATE

                    Case DashboardHouseFields.DAY_NUM
                        ' For example a Day property with value "12" puts "12" into the DAY_NUM
                        ' cell.
                        val = listMainScreenProperties.Where(Function(obj) obj.PropName = "Day").Select(Function(obj) obj.PropValue).Single().ToString

                    Case DashboardHouseFields.STATIC_PRESSURE
                        val = listMainScreenProperties.Where(Function(obj) obj.PropName = "Pressure").Select(Function(obj) obj.PropValue).Single().ToString
                End Select

                If Not String.IsNullOrEmpty(val) Then
                    dataRow(column) = val
                End If
            Catch ex As Exception
                Utilities.WriteErrorToFile("cControl_Generic", "FillOverviewInfoInRow", Me.m_intControllerNumber, 0,
                                           "Could not update overview row: " & ex.ToString())
            End Try
        Next

    End Sub


    ''' <summary>
    ''' Both arguments are late-bound; targets are formatted with one decimal, so 21.46 becomes
    ''' "21.5", and the message fields receive language keys.
    ''' </summary>
    Public Overrides Sub ShowReminder(ByVal tempReminder As Object, ByRef tempReminderStatus As Object)
        tempReminderStatus.PreviousTemperature = String.Format("{0:0.0}", tempReminder.PrevTarget)
        tempReminderStatus.PreviousTemperatureMsg = "LangKey_TempReminderPreviousTemp"
        tempReminderStatus.TempReminderMsg = "LangKey_TempReminderMainMsg"
        tempReminderStatus.ReferenceTemperatureMsg = "LangKey_TempReminderCurrentTemp"
        tempReminderStatus.ReminderDayMsg = "LangKey_TempReminderPreviousDay"
        tempReminderStatus.ReminderDay = tempReminder.Day
        tempReminderStatus.ReferenceTemperature = String.Format("{0:0.0}", tempReminder.CurrentTarget)
    End Sub
    Public Overrides Sub ShowWarning(ByVal WarningReminder As Object, ByRef WarningStatus As Object)
        WarningStatus.WarningMsg = "LangKey_Warning"
    End Sub


    ''' <summary>
    ''' Returns a new status object with nothing filled in.
    ''' </summary>
    Public Overrides Function ExportOverviewStatus(ByVal SelectedLanguage As Lang) As clsOverviewStatus
        Dim OverviewStatus As New clsOverviewStatus
        Return OverviewStatus
    End Function


    ''' <summary>
    ''' Returns a table of the given class, with its data converted for a grid in OutTableData, or
    ''' Nothing on any failure; a cached copy is used when allowed and available.
    ''' </summary>
    Private Function GetFullTableByClassType(ByVal TableType As Type, ByRef OutTableData As datagridTable, ByVal ReadRelatedTable As Boolean, ByVal GetFromCacheIfAvaliable As Boolean) As cTable
        Dim tableName As String = TableType.Name
        ' Try to get the table from the Cache Table Manager, if it doesn't exist then create a new object and read it from the controller
        If GetFromCacheIfAvaliable AndAlso CacheTableManager IsNot Nothing Then
            ' The class name is the menu lookup key; -1 means no menu entry, so the cache is
            ' skipped.
            Dim tableMenuId As Integer = MenuManager.GetMenuIDByClassName(tableName)
            If (-1 <> tableMenuId) Then
                Dim cachedTableObj As SolnoLio.cTable = CacheTableManager.GetCacheMenuTableObjectIfAvailable(tableMenuId)
                If (cachedTableObj IsNot Nothing) Then
                    OutTableData = New datagridTable
                    OutTableData.Initialize(New DataTable)
                    ' If converting the cached table fails, OutTableData has already been replaced
                    ' and the method falls through to a fresh read from the controller.
                    If ConvertTableRawDataToGridView(cachedTableObj, False, OutTableData, 1) Then
                        Return cachedTableObj
                    End If
                End If
            End If
        End If
        Dim TableObj As cTable = CreateTableObject(tableName)

        Utilities.DisposeObject(_TableRelatedObjectList)
        If TableObj Is Nothing Then Return Nothing
        m_boolRequestForHistoryTable = False
        m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName

        TableObj.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)

        If (m_dtDataForGUI Is Nothing) Then
            m_dtDataForGUI = New DataTable
        End If


        ' The shared GUI data table is renamed after the class and reinitialised before reading.
        m_dtDataForGUI.TableName = TableType.Name
        InitDataHolderObject(m_dtDataForGUI)


        PrepareToShowTable()

        If TableObj.IsHistoryTable Then
            Me.m_objHistoryDBManager.SetTable(TableObj, TableObj.TableName, TableObj.TableName)
            m_boolRequestForHistoryTable = True

            If m_strRequestedTableKeyName = "HistoryAlarms" Then
                m_objControllerAlarms = New cNetAlarm
            End If

            CType(TableObj, cHistoryTable).StartReadProcess()
            CType(TableObj, cHistoryTable).LogReadHistory = m_boolLogReadHistory
        End If

        ' Tables that take their size from the controller need GetCommandSize to succeed before
        ' any read.
        If (TableObj.ReadTableSizeFromController AndAlso Not GetCommandSize(TableObj)) Then
            Return Nothing ' Failed to retrieve command size
        End If

        If ReadTable(TableObj) Then
            If ReadRelatedTable AndAlso
                TableObj.RelatedObjects IsNot Nothing AndAlso
                TableObj.RelatedObjects.Count > 0 AndAlso
                Not TableObj.ReadRelatedTables() Then
                Return Nothing
            End If
            ' Converts into the shared m_dtObjTableData, which is then copied into a new
            ' OutTableData; on any earlier failure OutTableData keeps the value it came in with.
            If Not ConvertTableRawDataToGridView(TableObj, False, Nothing, 1) Then Return Nothing

            OutTableData = New datagridTable
            OutTableData.Initialize(New DataTable)
            OutTableData.Copy(m_dtObjTableData.TheDataTable)
        Else
            Return Nothing
        End If

        Return TableObj
    End Function

    ''' <summary>
    ''' Same steps as the fresh-read path of GetFullTableByClassType, without the cache or grid
    ''' conversion; returns the table object or Nothing.
    ''' </summary>
    Private Function GetTableByClassType(ByVal TableType As Type, ByVal ReadRelatedTable As Boolean) As cTable
        'V.7 in case the relates table is missing it is inside of the table obj
        Dim tableName As String = TableType.Name
        Dim TableObj As cTable = CreateTableObject(tableName)

        Utilities.DisposeObject(_TableRelatedObjectList)
        If TableObj Is Nothing Then Return Nothing
        m_boolRequestForHistoryTable = False
        m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName

        TableObj.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)

        If (m_dtDataForGUI Is Nothing) Then
            m_dtDataForGUI = New DataTable
        End If

        m_dtDataForGUI.TableName = TableType.Name
        InitDataHolderObject(m_dtDataForGUI)

        PrepareToShowTable()

        If TableObj.IsHistoryTable Then
            Me.m_objHistoryDBManager.SetTable(TableObj, TableObj.TableName, TableObj.TableName)
            m_boolRequestForHistoryTable = True

            If m_strRequestedTableKeyName = "HistoryAlarms" Then
                m_objControllerAlarms = New cNetAlarm
            End If

            CType(TableObj, cHistoryTable).StartReadProcess()
            CType(TableObj, cHistoryTable).LogReadHistory = m_boolLogReadHistory
        End If


        If (TableObj.ReadTableSizeFromController AndAlso Not GetCommandSize(TableObj)) Then
            Return Nothing ' Failed to retrieve command size
        End If
        If ReadTable(TableObj) Then
            If ReadRelatedTable AndAlso
                TableObj.RelatedObjects IsNot Nothing AndAlso
                TableObj.RelatedObjects.Count > 0 AndAlso
                Not TableObj.ReadRelatedTables() Then
                Return Nothing
            End If
            ' Uses the same CopyData direction that CheckPassword uses after its read.
            TableObj.CopyData(DataDirection.FromOriginal)


        Else
            Return Nothing
        End If
        Return TableObj
    End Function


    ''' <summary>
    ''' Reads the reset table, sets Reset to 2 and transmits it; returns the transmit result, or
    ''' False after logging any exception.
    ''' </summary>
    Public Overrides Function StopSiren() As Boolean
        Try
            Dim AlarmRest As New AlarmReset
            CType(AlarmRest, cPlatinumProTable).InitializeTable(m_objTablesPreferencesInitiator, Nothing)

            AlarmRest.ReadData(m_intControllerNumber)  'need to do this to initialise the  object
            AlarmRest.Reset = 2
            AlarmRest.CopyData(DataDirection.ToOriginal)   ' Save the object in local memory

            If AlarmRest.TransmitData(m_intControllerNumber) Then
                Return True
            End If
            Return False
        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl_PlatinumPro", "StopSiren", m_intControllerNumber, 0, "Couldn't stop siren due to an error: " & ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Returns True without reading anything or setting VersionObject.
    ''' </summary>
    Public Overrides Function ReadVersion(ByRef VersionObject As Object) As Boolean

        Return True
    End Function

    ''' <summary>
    ''' Returns True without contacting the controller.
    ''' </summary>
    Public Overrides Function PingController() As Boolean


        Return True

    End Function


End Class
