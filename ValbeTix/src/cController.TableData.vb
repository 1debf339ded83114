' Moves table data between a controller's raw buffers, its table objects and the DataTables shown
' in the GUI, and maps main screen parameters to device group names. The shared
' m_objTablesPreferencesInitiator is filled by InitTablePreferencesBasicData,
' InitiateTablePreferences and SetWorkMode, then handed to InitializeTable for the requested table
' and its related tables. On the read path, ConvertBufferDataToDatatable calls the DataSet
' overload of ConvertTableRawDataToGridView, which wraps a fresh "Data" table and calls the core
' overload to copy the buffer, build the grid and prepare metadata. On the transmit path,
' TransmitProcessConvertDataTableToStructure and then TransmitProcessConvertStructureToBuffer send
' edited GUI data back, each returning True when it fails.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Partial Public MustInherit Class cController


    ''' <summary>
    ''' Clean datatable from all old values 
    ''' </summary>
    Private Sub CleanFastMainscreenEmptyValue()
        ' Removes rows whose ParameterValue is empty from every fast main screen table except
        ' SELECTED_HOUSE_UNITS_TABLE, so stale entries are not shown.
        Dim intI As Integer

        For intI = 0 To m_dsFastMainScreenTouchData.Tables.Count - 1
            ' Fast Mainscreen table totak relate to spesific HU to be updated with data
            If m_dsFastMainScreenTouchData.Tables(intI).TableName <> SELECTED_HOUSE_UNITS_TABLE Then
                ' Select returns an array, so ToList gives a snapshot; rows can then be removed
                ' from the table without changing the collection being looped over.
                Dim rowsToBeDeleted As List(Of DataRow) = m_dsFastMainScreenTouchData.Tables(intI).Select("ParameterValue = ''").ToList
                For Each item In rowsToBeDeleted
                    Try
                        ' Rows are kept when the first column contains "Light" or the second
                        ' contains "Scale". For example, an empty row ("Heat 1", "Temp") is
                        ' removed, but an empty row ("Light 2", "Temp") stays. The operator is
                        ' And, so both ToString calls always run.
                        If Not item.ItemArray(0).ToString.Contains("Light") And Not item.ItemArray(1).ToString.Contains("Scale") Then
                            m_dsFastMainScreenTouchData.Tables(intI).Rows.Remove(item)
                        End If
                    Catch ex As Exception
                        ' A failure on one row is logged and the loop moves on to the next row, so
                        ' one bad row does not stop the cleanup.
                        WriteErrorToFile("cController", "CleanFastMainscreenEmptyValue", 0, 0, ex.Message)
                    End Try
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Fills the map from main screen parameter key to device group name. The fixed keys map one to
    ''' one, and the house unit keys are then filled in consecutive runs.
    ''' </summary>
    Public Overridable Sub SetGroupNameToDevices()
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ANALOG_VALUE_HEAT) = "Heat"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ANALOG_VALUE_RADIANT_LOW) = "RadiantLow"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ANALOG_VALUE_RADIANT_HIGH) = "RadiantHigh"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ANALOG_VALUE_TUNNEL_FANS) = "TunnelFan"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ANALOG_VALUE_EXHAUST_FAN) = "ExhaustFan"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ANALOG_VALUE_STIR_FAN) = "StirFan"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ANALOG_VALUE_COOL) = "Cool"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ANALOG_VALUE_COOLPAD) = "CoolPad"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ANALOG_VALUE_FOGGER) = "Fogger"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.WATER_USAGE_HEADER) = "Water"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.FEED_AUGER_USAGE_HEADER) = "Feed"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.HOPPER_PRESET_HEADER) = "Auger"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.WATER_MAIN) = "WaterMain"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.WATER_BYPASS) = "WaterBypass"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.WATER_LINE) = "WaterLine"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.WATER_ON_DEMAND) = "WaterOnDemand"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.SVALVE) = "S-Valve"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.ATTIC_INLET_OPEN) = "AtticOpen"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.LIGHT) = "Light"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.EXTRA_SYSTEM_MAIN_SCREEN) = "ExtraSystem"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.CHICKEN_NEST_AUTO_DOOR_OPEN) = "NestOpen"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.LIGHT_DIMMER) = "LightDimmer"
        m_listMainScreenParameterToDeviceGroup(MainScreenParametersKeys.VARIABLE_HEAT) = "VariableHeat"

        'houseunit
        Dim currentParameter As MainScreenParametersKeys = MainScreenParametersKeys.HOUSE_UNITS_TUNNEL_STATUS
        ' Each house unit group takes as many consecutive keys, starting at its base key, as
        ' MaxDevicesInGroup reports. For example, a result of 3 for "TunnelOpen" maps
        ' HOUSE_UNITS_TUNNEL_STATUS, +1 and +2. A result of 0 maps nothing for that group.
        For i As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen")
            m_listMainScreenParameterToDeviceGroup(currentParameter) = "TunnelOpen"
            currentParameter += 1
        Next
        currentParameter = MainScreenParametersKeys.HOUSE_UNITS_CURTIANS_STATUS
        For i As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen")
            m_listMainScreenParameterToDeviceGroup(currentParameter) = "CurtainOpen"
            currentParameter += 1
        Next
        currentParameter = MainScreenParametersKeys.HOUSE_UNITS_LIGHT_DIMMER_A_LEVEL
        For i As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer")
            m_listMainScreenParameterToDeviceGroup(currentParameter) = "LightDimmer"
            currentParameter += 1
        Next
        currentParameter = MainScreenParametersKeys.HOUSE_UNITS_INLETS_STATUS
        For i As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("InletOpen")
            m_listMainScreenParameterToDeviceGroup(currentParameter) = "InletOpen"
            currentParameter += 1
        Next
        currentParameter = MainScreenParametersKeys.HOUSE_UNITS_ZONE_INLET_PARAMETERS
        For i As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("ZoneInletOpen")
            m_listMainScreenParameterToDeviceGroup(currentParameter) = "ZoneInletOpen"
            currentParameter += 1
        Next
        currentParameter = MainScreenParametersKeys.HOUSE_UNITS_VARIABLE_HEAT
        For i As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("VariableHeat")
            m_listMainScreenParameterToDeviceGroup(currentParameter) = "VariableHeat"
            currentParameter += 1
        Next

    End Sub


    ''' <summary>
    ''' return the value of dimming relay 
    ''' </summary>                '16.2.22
    Protected Overridable Function LightDimmerValue(DimmerNumber As Integer) As Integer
        ' The base implementation returns 0 for any dimmer number, and overriding controllers
        ' supply the real value.
        Return 0
    End Function

    ''' <summary>
    ''' return the value of Variable Heater
    ''' </summary>                '19.10.23
    Protected Overridable Function VariableHeaterValue(VariableHeaterNumber As Integer) As Integer
        ' The base implementation returns 0 for any heater number, and overriding controllers
        ' supply the real value.
        Return 0
    End Function

    Public Overridable Function ReadTable(TableObj As cTable) As Boolean
        ' The read is delegated to the table object along with this controller's number, and the
        ' table's success flag is returned unchanged.
        Return (TableObj.ReadData(m_intControllerNumber))
    End Function

    ''' <summary>
    ''' Only the reference is stored, so rows the controller later writes into m_dtDataForGUI show
    ''' up in the caller's table.
    ''' </summary>
    Friend Sub InitDataHolderObject(ByRef DataForGUI As DataTable)
        m_dtDataForGUI = DataForGUI
    End Sub
    Friend Sub InitDataMainScreenHolderObject(ByRef DataForGUI As DataTable)
        m_dtDataMainScreenForGUI = DataForGUI
    End Sub
    Friend Sub InitDataFastMainScreenHolderObject(ByRef DataForGUI As DataTable)
        m_dtDataFastMainScreenForGUI = DataForGUI
    End Sub

    ''' <summary>
    ''' Copies the communication settings into the shared initiator before any table is initialized
    ''' with it.
    ''' </summary>
    Public Overridable Sub InitTablePreferencesBasicData()
        ' initalize the Tables object need from below
        m_objTablesPreferencesInitiator.CommunicationMessageAssembly = m_objCommincationMessageAssembly
        m_objTablesPreferencesInitiator.IsBigEndian = _IsBigEndian

        m_objTablesPreferencesInitiator.DeviceID = m_intControllerNumber
        m_objTablesPreferencesInitiator.FuncCreateReferenceToTableObject = m_objFuncCreateReferenceToTableObject
        ' The cast needs the initiator to really be a TablesPreferencesInitiator, or an
        ' InvalidCastException is thrown. The delegate lets tables call back into this
        ' controller's GetTableSizeAndVersion.
        CType(m_objTablesPreferencesInitiator, TablesPreferencesInitiator).GetTableSizeAndVersion = AddressOf GetTableSizeAndVersion
    End Sub
    ''' <summary>
    ''' Copies the controller's current runtime state into the initiator. If one assignment throws,
    ''' the error is logged, the remaining assignments are skipped and nothing is rethrown.
    ''' </summary>
    Public Overridable Sub InitiateTablePreferences()
        Try
            m_objTablesPreferencesInitiator.CurrentUserPassword = Me.PasswordLevel    ' need to set the password to get the right device configuration
            m_objTablesPreferencesInitiator.GrowthDay = m_intGrowthDay

            m_objTablesPreferencesInitiator.RelayStatus = _RelaysStatus
            m_objTablesPreferencesInitiator.TargetPressure = m_floatTargetPressure
            m_objTablesPreferencesInitiator.VentMode = Me.VentMode
            m_objTablesPreferencesInitiator.EventManager = EventManagerObj
        Catch ex As Exception
            WriteErrorToFile("Controller", "InitiateTablePreferences", m_intControllerNumber, 0, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' These two flags are read by tables initialized later through the same initiator.
    ''' </summary>
    Public Overridable Sub SetWorkMode(ByVal IsOfflineMode As Boolean, ByVal IsSaveToOffline As Boolean)
        m_objTablesPreferencesInitiator.IsOfflineMode = IsOfflineMode  '23.11.12
        m_objTablesPreferencesInitiator.IsSaveToOffline = IsSaveToOffline '23.11.12
    End Sub

    ''' <summary>
    ''' Initializes each non-null table in _TableRelatedObjectList, passing its own RelatedObjects
    ''' list, and then initializes the objects in that list. The recursion goes exactly two levels
    ''' deep.
    ''' </summary>
    Public Overridable Sub InitiateRelatedTable()
        If _TableRelatedObjectList Is Nothing OrElse _TableRelatedObjectList.Count <= 0 Then Return
        For intTableCounter As Integer = 0 To _TableRelatedObjectList.Count - 1
            If (Not _TableRelatedObjectList(intTableCounter) Is Nothing) Then
                _TableRelatedObjectList(intTableCounter).InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList(intTableCounter).RelatedObjects)
                InitiateRelatedTable(_TableRelatedObjectList(intTableCounter).RelatedObjects)
            End If
        Next
    End Sub
    Public Overridable Sub InitiateRelatedTable(RelatedTablesList As List(Of Object))
        If RelatedTablesList.Count <= 0 Then Return   ' if no related tables skip the loop 
        For intTableCounter As Integer = 0 To RelatedTablesList.Count - 1
            ' Each object gets the whole list it belongs to as its related objects. The calls are
            ' late bound because the list is typed as Object.
            RelatedTablesList(intTableCounter).InitializeTable(m_objTablesPreferencesInitiator, RelatedTablesList)
        Next

    End Sub

    ''' <summary>
    ''' Related tables are initialized first, so the requested table can be initialized with
    ''' _TableRelatedObjectList already prepared.
    ''' </summary>
    Public Sub InitializeRequestedTableObject(ByRef _TableObj As cTable, RequestedTableLangaugeName As String)   '16.3.14
        InitiateRelatedTable()         ' initialize all table list that relate to the UI table  '16.6.14

        ' A non-empty language name becomes both the initiator's caption and the table's name.
        ' With an empty name, the request key name is used as the multi-language name instead.
        If RequestedTableLangaugeName <> "" Then  'v366
            m_objTablesPreferencesInitiator.TableCaption = RequestedTableLangaugeName 'v366    'v369
            _TableObj.TableLangaugeName = RequestedTableLangaugeName
        Else    'v355
            m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName    'v355
        End If     'v355
        _TableObj.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)       'v355
    End Sub

    ''' <summary>
    ''' Wraps the GUI table in a new datagridTable and clears both rows and columns, so the next
    ''' conversion rebuilds the schema from scratch. If no GUI table was registered,
    ''' m_dtObjTableData stays unchanged.
    ''' </summary>
    Public Overridable Sub PrepareToShowTable()
        If Not m_dtDataForGUI Is Nothing Then
            m_dtObjTableData = New datagridTable
            m_dtObjTableData.Initialize(m_dtDataForGUI)
            m_dtObjTableData.TheDataTable.Rows.Clear()
            m_dtObjTableData.TheDataTable.Columns.Clear()
        End If
    End Sub

    Public Overridable Sub StopLoadControllerConfigDataThread() '27.10.15
    End Sub

    ''' <summary>
    ''' Returns the table's own result. An exception is logged with the table command and reported
    ''' as False.
    ''' </summary>
    Friend Overridable Function GetCommandSize(ByRef Table As cTable) As Boolean
        Try
            Return Table.GetCommandSize(Table)   ' to update the TABLE object with details of the comming data
        Catch ex As Exception
            WriteErrorToFile("cController", "GetCommandSize", m_intControllerNumber, Table.TableCmd, ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Converts the received buffer of TableObj into ResultDataSet, not in history mode. Any
    ''' exception leaves the result False.
    ''' </summary>
    Friend Function ConvertBufferDataToDatatable(TableObj As cTable, ByRef ResultDataSet As DataSet, ClientLanguage As Lang) As Boolean
        WriteLoggerFile("cController", "ReadDataDone", 0, 0, "", 0, config_set.DebugSet.LogStandardTableRead, True)   '4.10.16
        Dim isSucceed As Boolean = False
        Try

            WriteLoggerFile("cController", "ReadDataDone", 0, 0, "Start Convert Data", 0, config_set.DebugSet.LogStandardTableRead, True) '3.10.16
            isSucceed = ConvertTableRawDataToGridView(TableObj, ResultDataSet, False, ClientLanguage)
            If isSucceed Then
                WriteLoggerFile("cController", "ReadDataDone", 0, 0, "Set GUI Layout", 0, config_set.DebugSet.LogStandardTableRead, True)   '4.10.16
            End If

        Catch ex As Exception
            WriteErrorToFile("cController", "ReadDataDone", ControlNumber, 0, ex.ToString)
        End Try
        ' The history DB manager is freed whether or not the conversion succeeded.
        If Not m_objHistoryDBManager Is Nothing Then    'v255
            m_objHistoryDBManager.FreeObject()
        End If
        Return isSucceed


    End Function

    ''' <summary>
    ''' Builds a temporary "Data" table, fills it through the core overload and, only on success,
    ''' adds it and the metadata tables to ResultDataSet.
    ''' </summary>
    Protected Function ConvertTableRawDataToGridView(TableObj As cTable, ByRef ResultDataSet As DataSet, Optional ForNewHistory As Boolean = False, Optional ClientLanguage As Lang = Lang.ENGLISH) As Boolean    'v360  'v380

        Dim tmpTable As New DataTable
        tmpTable.TableName = "Data"
        Dim tmpDatagridTable As New datagridTable
        tmpDatagridTable.Initialize(tmpTable)

        Dim Res As Boolean = ConvertTableRawDataToGridView(TableObj, ForNewHistory, tmpDatagridTable, ClientLanguage)     'v380

        If Res Then
            ' If the set already holds a "Data" table, that table is kept and the newly filled one
            ' is dropped.
            If Not ResultDataSet.Tables.Contains(tmpTable.TableName) Then
                ResultDataSet.Tables.Add(tmpTable)
            End If

            ' Add the MDT to the data set
            TableObj.MetadataTable.TableName = "MDT"   'v359
            ' Copies are added because a DataTable can belong to only one DataSet at a time. The
            ' secondary metadata copy is added only when its name is not already present.
            If Not ResultDataSet.Tables.Contains(TableObj.SecondaryMetadataTable.TableName) Then
                ResultDataSet.Tables.Add(TableObj.SecondaryMetadataTable.Copy)     'v359
            End If

            'Add the attributes table to the data set
            If Not ResultDataSet.Tables.Contains(TableObj.AttributesTable.TableName) Then
                ResultDataSet.Tables.Add(TableObj.AttributesTable.Copy)     'v360
            Else
                ' The attributes table is always replaced, so the set carries the attributes of
                ' the latest read.
                ResultDataSet.Tables.Remove(TableObj.AttributesTable.TableName)
                ResultDataSet.Tables.Add(TableObj.AttributesTable.Copy)
            End If
        End If

        Return Res
    End Function

    ''' <summary>
    ''' convert raw data into Datatable and into Datagrid control
    ''' </summary>
    Protected Function ConvertTableRawDataToGridView(TableObj As cTable, Optional ForNewHistory As Boolean = False, Optional ByRef DataResultTable As datagridTable = Nothing, Optional ClientLanguage As Lang = Lang.ENGLISH) As Boolean  'v380

        ' Res never changes from True. Failures leave the method through the explicit Return False
        ' paths instead.
        Dim Res As Boolean = True

        Dim tmpDatagridTable As datagridTable

        ' A caller-supplied grid is filled when one is given. Otherwise the result goes to
        ' m_dtObjTableData, which PrepareToShowTable created.
        If Not DataResultTable Is Nothing Then
            tmpDatagridTable = DataResultTable
        Else
            tmpDatagridTable = m_dtObjTableData
        End If


        Try
            ' The buffer is copied into the table structure only on the first load, and never for
            ' history conversions.
            If TableObj.FirstLoad Then

                Try
                    ' Copy the data from the byte array to the data structure fields

                    WriteLoggerFile("cController", "ConvertTableRawDataToGridView", 0, 0, "Copy Data", 0, config_set.DebugSet.LogStandardTableRead, True)   '4.10.16


                    If Not ForNewHistory Then    'v365
                        TableObj.CopyData(DataDirection.FromProcessToTable)     ' copy the data to the table object structure for display in GUI
                    End If  'v365
                Catch ex As Exception
                    WriteErrorToFile("cController", "ConvertTableRawDataToGridView", ControlNumber, TableObj.TableCmd, "Failed to copy data from byte array to structure: " & ex.ToString)
                    Return False
                End Try

            End If

            'v147 extend the device status table row number
            TableObj.SetRowsAndColsNum()

            ' Grid rows and columns are built for normal reads and for the history tables that
            ' SpecialHistoryTable accepts. Because the operator is Or, SpecialHistoryTable is
            ' called even when ForNewHistory is False.
            If Not ForNewHistory Or SpecialHistoryTable(TableObj) Then
                WriteLoggerFile("cController", "ConvertTableRawDataToGridView", 0, 0, "Add Rows And Columns To Datatable", 0, config_set.DebugSet.LogStandardTableRead, True)   '4.10.16
                ' Add the rows and columns to the datatable
                TableObj.AddRowsAndColumnsToDatatable(tmpDatagridTable)
            End If

            Try
                ' To update the data in the GUI 26.5.11
                WriteLoggerFile("cController", "ConvertTableRawDataToGridView", 0, 0, "Convert Data From Structure To Data Table", 0, config_set.DebugSet.LogStandardTableRead, True) '4.10.16

                ' The grid is filled from the structure on every call, with text in the client's
                ' language.
                TableObj.ConvertDataFromStructureToDataTable(tmpDatagridTable, ClientLanguage)  'v370
            Catch ex As Exception
                WriteErrorToFile("cController", "ConvertTableRawDataToGridView", ControlNumber, TableObj.TableCmd, "Failed to convert data from structure to data table: " & ex.ToString)
                Return False
            End Try

            Try

                If TableObj.FirstLoad Then
                    ' Metadata is prepared only on the first load. Because the operator is Or,
                    ' both PrepareMDT and PrepareSecondaryMDT always run, and either one returning
                    ' False fails the conversion.
                    If Not TableObj.PrepareMDT(ClientLanguage, m_boolIsWeb) Or Not TableObj.PrepareSecondaryMDT() Then        'v358   'v369
                        WriteErrorToFile("cController", "ConvertTableRawDataToGridView", 0, 0, "Failed to prepare MDT or Secondary MDT for the table.")
                        Return False
                    End If
                End If
                TableObj.SetMetaDataFieldsNameInDataTable(tmpDatagridTable)     'v357
                TableObj.SetCurrentLangStrInMetaData(ClientLanguage)    'v359
                ' FirstLoad is cleared only after every step succeeds. Any earlier failure leaves
                ' it True, so the next call repeats the buffer copy and the metadata preparation.
                TableObj.FirstLoad = False      'v357

                Return Res
            Catch ex As Exception
                WriteErrorToFile("cController", "ConvertTableRawDataToGridView", ControlNumber, TableObj.TableCmd, "Failed to prepare the data grid view control for displaying the table data: " & ex.ToString)
                Return False
            End Try
        Catch ex As Exception
            WriteErrorToFile("cController", "ConvertTableRawDataToGridView", ControlNumber, TableObj.TableCmd, ex.ToString)
        End Try
        ' Reached only when the outer Try catches an exception.
        Return False
    End Function

    ''' <summary>
    ''' Chooses the case by the text of TableObj.ToString. For example, text containing
    ''' "AnimalCount" returns True, and any text without one of the four substrings returns False.
    ''' </summary>
    Protected Overridable Function SpecialHistoryTable(TableObj As cTable) As Boolean
        If TableObj.ToString.Contains("HistoryViewItemsDefinition") Then
            Return True
        ElseIf TableObj.ToString.Contains("Management") Then
            Return True
        ElseIf TableObj.ToString.Contains("PoultryCount") Then
            Return True
        ElseIf TableObj.ToString.Contains("AnimalCount") Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Overridable Function GetTempReminderTable() As cPlatinumTable
        ' The base controller has no reminder table and returns Nothing.
        Return Nothing
    End Function
    ''' <summary>
    ''' read controller relay oin/out configuration and simulated data 
    ''' </summary>
    Public Overridable Sub ReadControllerExtraConfigurationData() '4.7.13
    End Sub
    ''' <summary>
    ''' Reset the controller error value
    ''' </summary>                         '17.3.14
    Public Sub ResetLastTableError()
        ' Clears the stored error text so the next table operation starts without an old error.
        m_strLastTableError = Nothing
    End Sub

    ''' <summary>
    ''' Returns True on failure. The edited DataTable is wrapped in m_dtObjTableData, which must
    ''' already exist, and UpdateStruct writes its values into the table structure. An exception
    ''' forces the error flag to True.
    ''' </summary>
    Public Function TransmitProcessConvertDataTableToStructure(DataToTransmit As DataTable, TableObj As cTable) As Boolean
        Dim e As Boolean = False
        Try
            m_dtObjTableData.Initialize(DataToTransmit)

            TableObj.UpdateStruct(m_dtObjTableData, e)

        Catch ex As Exception
            e = True
            WriteErrorToFile("cController", "TransmitProcessConvertDataTableToStructure", ControlNumber, TableObj.TableCmd, "Table: " & TableObj.ToString & vbTab & ex.ToString)
        End Try
        Return e
    End Function
    ''' <summary>
    ''' Second transmit step, run after the DataTable has been converted to the structure. It copies
    ''' the structure into the process buffer and returns True if the copy throws.
    ''' </summary>
    Public Function TransmitProcessConvertStructureToBuffer(TableObj As cTable) As Boolean
        Dim e As Boolean = False
        Try
            TableObj.CopyData(DataDirection.FromTableToProcess)
        Catch ex As Exception
            e = True
            WriteErrorToFile("cController", "TransmitProcessConvertStructureToBuffer", ControlNumber, TableObj.TableCmd, "Table: " & TableObj.ToString & vbTab & ex.ToString)
        End Try
        Return e
    End Function

End Class


#Region " Remarks "
'4.7.2013  1. m_intControllerNumber was added once we realize that the controller number sometimes not set when reading tables - This call to have problems in the CController TestData sub
'
#End Region
