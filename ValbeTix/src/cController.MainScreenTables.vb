' Builds and refreshes the two DataSets behind the main screen and the fast main screen: one table
' per ParameterTable value plus a units table, with rows for each main-screen parameter key.
' DefaultMainScreen must run first to store the parameters manager, since
' CreateMainScreenDataHolder does nothing while it is Nothing. The first build resets both
' DataSets and adds rows. A later call finds the t_parameter_value table already in the fast
' DataSet and instead clears and re-adds relay, analog and temperature rows through
' UpdateMainScreenTables. The manager is shared state: row-adding methods record in it each key's
' row index per DataSet, and the update methods read those indexes back to write values into the
' right rows. CreateBaseTableObject separately climbs a class's base types by reflection to
' instantiate a named table class from a referenced assembly.
#Region " Imports "

Imports DalnoMex
Imports SolnoLio.cTable
Imports SolnoLio.cTableCommandsLog
Imports System.Reflection

#End Region ' Imports

Partial Public MustInherit Class cController

#Region " Members "

#End Region ' Members

#Region " Methods "

    ''' <summary>
    ''' Create base table instance
    ''' </summary>
    ''' <param name="ClassInstance"></param>
    ''' <param name="TblClassName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function CreateBaseTableObject(ClassInstance As Object, TblClassName As String) As SolnoLio.cTable
        ' Tbl stays Nothing unless a matching class is instantiated. The next line instantiates
        ' the base type of ClassInstance, found by full name alone, so that type must be
        ' resolvable from the calling assembly or the core library and needs a public
        ' parameterless constructor; each recursion below passes that instance in, so the search
        ' climbs one inheritance level per call.
        Dim Tbl As SolnoLio.cTable = Nothing

        ' Create general type tables
        Dim TblT = Activator.CreateInstance(Type.GetType(ClassInstance.GetType().BaseType.FullName))

        ' Get name of assembly  
        Dim TblAssemblyNameProp As PropertyInfo = TblT.GetType().GetProperty("TblAssemblyName")
        ' A base type with no TblAssemblyName property ends the search with Nothing, which is one
        ' of the points where the recursion stops.
        If TblAssemblyNameProp Is Nothing Then Return Nothing
        ' The value is compared below with the simple names of the referenced assemblies.
        Dim TblAssemblyName = TblAssemblyNameProp.GetValue(TblT)

        ' Get Name spaces
        Dim currentAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetExecutingAssembly()
        ' Only assemblies referenced by the executing assembly are searched; an assembly that is
        ' loaded but not referenced from here is never considered.
        Dim referencedAssemblies As AssemblyName() = currentAssembly.GetReferencedAssemblies()

        For Each refAsm As System.Reflection.AssemblyName In referencedAssemblies
            If refAsm.Name = TblAssemblyName Then  ' AC2000_Breeder , AC2000_Broiler

                ' Assembly.GetTypes throws ReflectionTypeLoadException if any type in the loaded
                ' assembly cannot be loaded.
                Dim loadedAsm As System.Reflection.Assembly = System.Reflection.Assembly.Load(refAsm)
                ' The match below is on the simple type name; SingleOrDefault throws
                ' InvalidOperationException if two types in this assembly share TblClassName, even
                ' in different namespaces.
                Dim types() As Type = loadedAsm.GetTypes()

                ' Lets find AC2000Common table class
                Dim tblOBJ As Type = types.SingleOrDefault(Function(x) x.Name = TblClassName)

                ' Create an instance of controller general instance
                ' Pass table instance to table constructor
                If tblOBJ IsNot Nothing Then
                    ' CreateInstance by full name uses the public parameterless constructor, and
                    ' the result is assigned to a cTable variable, so the found class must convert
                    ' to cTable.
                    Tbl = loadedAsm.CreateInstance(tblOBJ.FullName)
                    If Tbl Is Nothing Then
                        ' A Nothing result moves on to the next referenced assembly instead of
                        ' recursing.
                        Continue For
                    Else
                        Return Tbl
                    End If

                Else
                    ' Worked trace: for an object of class C deriving from B deriving from A, the
                    ' first call instantiates B and searches B's TblAssemblyName assembly; if
                    ' TblClassName is not there, this passes the B instance, so the next call
                    ' instantiates A and searches A's assembly.
                    Return CreateBaseTableObject(TblT, TblClassName)
                End If
            End If
        Next
        ' Reached with Nothing when no referenced assembly name equals TblAssemblyName, or when
        ' every matching assembly's instance came back Nothing.
        Return Tbl

    End Function

#Region " virtual methods "

    '/**
    ' * This method defines the main screen variables
    ' */
    Public Overridable Sub DefaultMainScreen(objMainScreenParametersManager As clsMainScreenParametersManager)
        ' CreateMainScreenDataHolder and every row-adding and update method here read this field;
        ' while it is Nothing the data holder is never built.
        m_objMainScreenParametersManager = objMainScreenParametersManager
    End Sub

    '/**
    ' * This method checks the user password
    ' * 
    ' * @return true if ok, else false
    ' */
    Public Overridable Function CheckPassword(Optional fromSystemLock As Boolean = False) As Boolean
        ' The base implementation accepts every call, whatever fromSystemLock is.
        Return True
    End Function

    Protected Overridable Sub UpdateOverviewStatusData()

    End Sub

    Public Overridable Function ExportOverviewStatus(SelectedLanguage As Lang) As clsOverviewStatus
        ' The base returns Nothing, so callers get no overview status unless a derived class
        ' overrides this.
        ExportOverviewStatus = Nothing

    End Function

    ''' <summary>
    ''' Both hooks are empty in the base, so the ByRef status arguments come back unchanged.
    ''' </summary>
    Public Overridable Sub ShowReminder(ByVal tempReminder As Object, ByRef tempReminderStatus As Object)
    End Sub
    Public Overridable Sub ShowWarning(ByVal WarningReminder As Object, ByRef WarningStatus As Object)
    End Sub
    ''' <summary>
    ''' Returns a new empty list rather than Nothing, so callers can iterate the result without a
    ''' null check.
    ''' </summary>
    Public Overridable Function GetUsers() As List(Of clsUser)
        Return New List(Of clsUser)()
    End Function

    ''' <summary>
    ''' Return number of installed devices by group.
    ''' </summary>
    ''' <param name="DeviceGroupName"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetTotalInstalledDevicesForGroup(DeviceGroupName As String, Optional _TypeOfIO As TypeOfIO = TypeOfIO.DIGITAL) As Integer

    End Function

    ''' <summary>
    ''' Return connected device number for device by order number starts from 0
    ''' </summary>
    ''' <param name="DeviceGroupName">Group name (house)</param>
    ''' <param name="OrderNumber">Order number starts from 0</param>
    ''' <returns>number</returns>
    ''' <remarks></remarks>
    Protected Overridable Function GetConnectedDeviceNumber(DeviceGroupName As String, OrderNumber As Short) As Integer

    End Function

    ''' <summary>
    ''' Reports every device as connected in the base. GetTotalInstalledDevicesForGroup and
    ''' GetConnectedDeviceNumber above have empty bodies and so return 0.
    ''' </summary>
    Protected Overridable Function IsDeviceConnectedByMainScreenParameter(DeviceGroupName As String, MainScreenParamter As MainScreenParametersKeys,
                                                                    Optional _TypeOfIO As TypeOfIO = TypeOfIO.DIGITAL,
                                                                    Optional _DeviceNumber As Short = -1) As Boolean
        Return True
    End Function

#End Region ' virtual methods

    ''' <summary>
    ''' Create Main & Fast screen data tables
    ''' </summary>
    ''' <remarks></remarks>
    Friend Sub CreateMainScreenDataHolder()

        ' Needs DefaultMainScreen to have stored the manager; without it the method exits quietly
        ' and neither DataSet is touched.
        If m_objMainScreenParametersManager Is Nothing Then Exit Sub
        Utilities.WriteLoggerFile("cController", "CreateMainScreenDataHolder", Me.m_intControllerNumber, 0, "Start CreateMainScreenDataHolder")

        ' Create data screen holder
        If m_dsFastMainScreenTouchData.Tables.Contains(DalnoMex.ParameterTable.t_parameter_value.ToString) Then
            ' The t_parameter_value table in the fast DataSet marks an earlier full build, so only
            ' relay, analog and temperature rows are rebuilt instead of recreating all tables.
            UpdateMainScreenTables()
            Exit Sub
        End If

        ' Reset drops all tables; without it the Tables.Add calls below would throw on table names
        ' already present.
        m_dsFastMainScreenTouchData.Reset()
        m_dsMainScreenTouchData.Reset()

        ' Every ParameterTable value gets a table in the main DataSet, while the fast DataSet gets
        ' only those the manager marks as fast.
        For Each Tbl As ParameterTable In [Enum].GetValues(GetType(ParameterTable))
            If m_objMainScreenParametersManager.IsFastMainScreenTable(Tbl) Then
                CreateMainScreenTables(Tbl, m_dsFastMainScreenTouchData)
            End If
            CreateMainScreenTables(Tbl, m_dsMainScreenTouchData)
        Next

        ' Both DataSets get the units table; if ExtendedControllerInfo is Nothing, AddUnitsTable
        ' logs the problem and adds no table.
        AddUnitsTable(m_dsMainScreenTouchData)
        AddUnitsTable(m_dsFastMainScreenTouchData)

        ' Add main screen date by main screen parameter
        Dim lstMainScreenParameters As New List(Of String)(System.Enum.GetNames(GetType(MainScreenParametersKeys)))
        ' Offset applied to light key values: the light case adds RangeDifference + 1 to reach the
        ' dimmer key, and the analog case skips a window shifted by it.
        Dim RangeDifference As Integer = 10

        ' Keys come in order of their underlying values. Only keys the manager reports as relevant
        ' get rows, and ItemTable picks the table kind used by the inner Select.
        For Each ParamKey As String In lstMainScreenParameters
            Dim ParamKeyEnum = CType([Enum].Parse(GetType(MainScreenParametersKeys), ParamKey), MainScreenParametersKeys)
            If m_objMainScreenParametersManager.ItemRelevant(ParamKeyEnum) Then

                Dim TableItem As ParameterTable = m_objMainScreenParametersManager.ItemTable(ParamKeyEnum)
                ' The Select takes the first matching case, so cycle, light, weight-history and
                ' temperature-history keys go to their own case whatever table ItemTable reports.
                ' Each of those cases has its own Try, so a failure is logged and only that key is
                ' skipped.
                Select Case ParamKeyEnum

                    Case MainScreenParametersKeys.CycleStatus ' cycle parameter
                        Try
                            AddCycleParametersRows(m_dsMainScreenTouchData, ParamKeyEnum)
                        Catch ex As Exception
                            DalnoMex.Utilities.WriteErrorToFile("cController", "CreateMainScreenDataHolder Cycle", m_intControllerNumber, 0, ex.Message)
                        End Try

                    ' Matches any key whose value lies between RoomLight1 and RoomLight10
                    ' inclusive.
                    Case MainScreenParametersKeys.RoomLight1_MiCodeConnuction To MainScreenParametersKeys.RoomLight10_MiCodeConnuction
                        ' Find light connection module
                        ' Remark : Add lights dimmer data
                        Try
                            ' Add Relay status / Connection module
                            AddRelaysDevicesRows(ParamKeyEnum)
                            Dim lstMainScreenParametersKeys = [Enum].GetValues(GetType(MainScreenParametersKeys))
                            ' GetValues orders members by value, and the index is the light key's
                            ' value plus 11. Example: a key with value 20 passes the element at
                            ' index 31 of that array to AddDimmerParametersRows.
                            AddDimmerParametersRows(lstMainScreenParametersKeys(ParamKeyEnum + RangeDifference + 1))


                        Catch ex As Exception
                            DalnoMex.Utilities.WriteErrorToFile("cController", "CreateMainScreenDataHolder Light", m_intControllerNumber, 0, ex.Message)

                        End Try

                    Case MainScreenParametersKeys.Last10DayAvgBirdWeight
                        Try
                            AddWeightHistoryRows(ParamKeyEnum)

                        Catch ex As Exception
                            DalnoMex.Utilities.WriteErrorToFile("cController", "CreateMainScreenDataHolder Last10DayAvgBirdWeight", m_intControllerNumber, 0, ex.Message)

                        End Try

                    Case MainScreenParametersKeys.Last24HourTemperature
                        Try
                            AddTemperatureHistoryRows(ParamKeyEnum)

                        Catch ex As Exception
                            DalnoMex.Utilities.WriteErrorToFile("cController", "CreateMainScreenDataHolder Last24HourTemperature", m_intControllerNumber, 0, ex.Message)

                        End Try

                    ' Calls in this branch have no Try, so an exception here leaves the method,
                    ' and the remaining keys and all fast rows are not added.
                    Case Else
                        Select Case TableItem
                            Case ParameterTable.t_module_status_relay_out

                                ' Add Relay status / Connection module
                                AddRelaysDevicesRows(ParamKeyEnum)

                            Case ParameterTable.t_temperature_sensors
                                ' Add temp sensors data

                                AddTemperatureSensorsRows(ParamKeyEnum)

                            Case ParameterTable.t_module_analog

                                ' Keys valued from RoomLight1 + 10 up to RoomLight10 + 11 get no
                                ' analog row here; this window covers each light key + 11 that the
                                ' light case passes to AddDimmerParametersRows. With RoomLight1 at
                                ' 20 and RoomLight10 at 29, values 30 to 40 are skipped. Continue
                                ' For moves on to the next key of the outer loop.
                                If ParamKeyEnum >= MainScreenParametersKeys.RoomLight1_MiCodeConnuction + RangeDifference AndAlso ParamKeyEnum <= MainScreenParametersKeys.RoomLight10_MiCodeConnuction + RangeDifference + 1 Then
                                    Continue For
                                End If

                                AddAnalogOutDevicesRows(m_dsMainScreenTouchData, ParamKeyEnum, "MAIN")

                            Case Else ' ParameterTable.t_parameter_value
                                ' Any other table kind, including t_parameter_value, gets a
                                ' general parameter row in the main DataSet.
                                AddMainScreenParametersRows(m_dsMainScreenTouchData, ParamKeyEnum, "MAIN")

                        End Select
                End Select
            End If
        Next

        ' The fast list is taken from the manager as given and, unlike the main loop, is not
        ' filtered by ItemRelevant.
        lstMainScreenParameters = m_objMainScreenParametersManager.FastMainScreenParameters

        ' Each key has its own Try, so a failing key is logged and the remaining fast rows
        ' are still added.
        For Each FastMainScreenParmaterKey As String In lstMainScreenParameters
            Try

                ' A name that is not a MainScreenParametersKeys member makes Enum.Parse throw, and
                ' the Try logs it before moving to the next key.
                Dim ParamKeyEnum = CType([Enum].Parse(GetType(MainScreenParametersKeys), FastMainScreenParmaterKey), MainScreenParametersKeys)

                Dim TableItem As ParameterTable = m_objMainScreenParametersManager.ItemTable(ParamKeyEnum)
                ' Only three paths exist here: cycle rows, analog rows or general parameter rows.
                ' Relay and temperature keys fall into the general branch.
                If ParamKeyEnum = MainScreenParametersKeys.CycleStatus Then ' cycle parameter

                    AddCycleParametersRows(m_dsFastMainScreenTouchData, ParamKeyEnum, "FAST")

                ElseIf TableItem = ParameterTable.t_module_analog Then
                    ' Add relay data

                    AddAnalogOutDevicesRows(m_dsFastMainScreenTouchData, ParamKeyEnum, "FAST")

                Else
                    ' Add general parameter data
                    AddMainScreenParametersRows(m_dsFastMainScreenTouchData, ParamKeyEnum, "FAST")

                End If
            Catch ex As Exception
                DalnoMex.Utilities.WriteErrorToFile("cController", "CreateMainScreenDataHolder Fast", m_intControllerNumber, 0, ex.Message)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Create main & fast screen data tables
    ''' </summary>
    ''' <param name="ParameterTable">Specific parameter table type</param>
    ''' <param name="ScreenTouchData">DataSet structure</param>
    ''' <remarks></remarks>
    Private Sub CreateMainScreenTables(ParameterTable As DalnoMex.ParameterTable, ScreenTouchData As DataSet)
        ' The table is named after the enum value, which is how the other methods find it through
        ' Tables(ParameterTable.ToString).
        Dim TableData = New DataTable(ParameterTable.ToString)

        ' Columns added by name only are of type String, so every value written later is stored as
        ' text.
        TableData.Columns.Add(DalnoMex.ColName.ParameterRoomNumber.ToString)
        TableData.Columns.Add(DalnoMex.ColName.ParameterKeyName.ToString)
        TableData.Columns.Add(DalnoMex.ColName.ParameterDisplayName.ToString)
        TableData.Columns.Add(DalnoMex.ColName.ParameterValue.ToString)
        TableData.Columns.Add(DalnoMex.ColName.ParameterData.ToString)
        TableData.Columns.Add(DalnoMex.ColName.ParameterTitle.ToString)
        TableData.Columns.Add(DalnoMex.ColName.ParameterUnitType.ToString)

        ' Only three table kinds get extra columns; every other kind keeps just the seven common
        ' ones.
        Select Case ParameterTable

            Case DalnoMex.ParameterTable.t_module_analog

                TableData.Columns.Add(DalnoMex.ColName.ParameterCategory.ToString)
                TableData.Columns.Add(DalnoMex.ColName.ParameterPosition.ToString)

            Case DalnoMex.ParameterTable.t_module_status_relay_out

                TableData.Columns.Add(DalnoMex.ColName.IsDeviceActive.ToString)

            Case DalnoMex.ParameterTable.t_temperature_sensors

                TableData.Columns.Add(DalnoMex.ColName.Icon.ToString)
                TableData.Columns.Add(DalnoMex.ColName.UnitOfMeasurement.ToString)

        End Select

        ' Tables.Add throws DuplicateNameException if a table of this name is already in the
        ' DataSet, which is why the caller resets it first.
        ScreenTouchData.Tables.Add(TableData)
    End Sub

    ''' <summary>
    ''' Add units to main screen data set
    ''' </summary>
    ''' <param name="MainScreenDataSet"></param>
    ''' <remarks></remarks>
    Protected Sub AddUnitsTable(MainScreenDataSet As DataSet)
        ' Add houses units 
        Dim TableData = New DataTable(SELECTED_HOUSE_UNITS_TABLE)
        ' One column per ControllerMainScreenUnits name, and a single row holding this
        ' controller's unit strings.
        Dim lstUnitsKeys As String() = [Enum].GetNames(GetType(ControllerMainScreenUnits))
        Dim HousesUnitsRow = TableData.NewRow()
        Dim ControllerData = Me.ExtendedControllerInfo ' ExtendedControllerInfo

        ' Add units columns
        For Each Key As String In lstUnitsKeys
            TableData.Columns.Add(Key)
        Next
        ' The columns already exist, but the table is never added, so in this case the DataSet has
        ' no units table.
        If ControllerData Is Nothing Then
            Utilities.WriteErrorToFile("cController", "AddUnitsToMainScreen", Me.m_intControllerNumber, 0, "Current controller doesn't impelement extended controller information.")
            Exit Sub

        End If
        ' Add units to units row

        For Each Key As String In lstUnitsKeys
            Select Case CType([Enum].Parse(GetType(ControllerMainScreenUnits), Key), ControllerMainScreenUnits)
                Case ControllerMainScreenUnits.CapacityUnits
                    HousesUnitsRow(Key) = ControllerData.strCapcityUnit
                Case ControllerMainScreenUnits.LengthUnits
                    HousesUnitsRow(Key) = ControllerData.strLengthUnit
                Case ControllerMainScreenUnits.PressureUnits
                    ' A pressure unit equal to NOT_RELEVANT is shown as a dash placeholder instead
                    ' of the enum name.
                    If ControllerData.strPressureUnit = DalnoMex.PressureUnits.NOT_RELEVANT.ToString Then
                        HousesUnitsRow(Key) = "- - -"

                    Else
                        HousesUnitsRow(Key) = ControllerData.strPressureUnit
                    End If
                Case ControllerMainScreenUnits.TemperatureUnits
                    HousesUnitsRow(Key) = ControllerData.strTemperatureUnit
                Case ControllerMainScreenUnits.VolumeUnits
                    HousesUnitsRow(Key) = ControllerData.strVolumeUnit
                Case ControllerMainScreenUnits.WeightUnits
                    HousesUnitsRow(Key) = ControllerData.strWeightUnit
                Case Else
                    ' An unhandled unit is logged and its cell is left as DBNull; the row is still
                    ' added.
                    Utilities.WriteErrorToFile("cController", "AddUnitsToMainScreen", Me.m_intControllerNumber, 0, String.Format("Controller unit '{0}' case is not implemented.", Key))
            End Select
        Next

        ' Add houses units to table
        TableData.Rows.Add(HousesUnitsRow)

        ' Add units to main screen data set
        MainScreenDataSet.Tables.Add(TableData)
    End Sub

    ''' <summary>
    ''' Update main screen data tables- for medium & large controller 
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateMainScreenTables()
        ' Runs only after a full build, so the named tables are expected to exist. Relay rows are
        ' rebuilt in the main DataSet only, analog and temperature rows in both.
        With m_objMainScreenParametersManager

            ' Refresh relays module and light parameters
            Dim ModuleStatusRelate As List(Of String) = New List(Of String)(.GetTableItems(DalnoMex.ParameterTable.t_module_status_relay_out.ToString))

            ' Clearing restarts row numbering at zero, so each key's stored row index is cleared
            ' before its rows are re-added and then filled with current values.
            m_dsMainScreenTouchData.Tables(DalnoMex.ParameterTable.t_module_status_relay_out.ToString).Clear()
            For Each ModuleItem As String In ModuleStatusRelate
                ' Errors for a relay key are swallowed without a log, and the loop continues with
                ' the next key.
                Try
                    Dim Param As DalnoMex.MainScreenParametersKeys = [Enum].Parse(GetType(DalnoMex.MainScreenParametersKeys), ModuleItem)

                    m_objMainScreenParametersManager.ClearItemMainScreenRowIndex(Param)
                    AddRelaysDevicesRows(Param)

                    Me.UpdateRelaysDevicesRows(Param)

                Catch ex As Exception
                End Try
            Next

            ' Analog modules parameters
            ModuleStatusRelate = m_objMainScreenParametersManager.GetTableItems(DalnoMex.ParameterTable.t_module_analog.ToString)

            m_dsMainScreenTouchData.Tables(ParameterTable.t_module_analog.ToString).Clear()
            m_dsFastMainScreenTouchData.Tables(ParameterTable.t_module_analog.ToString).Clear()

            For Each ModuleItem As String In ModuleStatusRelate
                Try
                    Dim Param As DalnoMex.MainScreenParametersKeys = [Enum].Parse(GetType(DalnoMex.MainScreenParametersKeys), ModuleItem)

                    ' Both index maps are cleared because the key is re-added to both DataSets,
                    ' main first and then fast.
                    m_objMainScreenParametersManager.ClearItemFastMainScreenRowIndex(Param)
                    m_objMainScreenParametersManager.ClearItemMainScreenRowIndex(Param)

                    AddAnalogOutDevicesRows(m_dsMainScreenTouchData, Param, "MAIN")
                    UpdateAnalogDevicesRows(m_dsMainScreenTouchData, Param, "MAIN")

                    AddAnalogOutDevicesRows(m_dsFastMainScreenTouchData, Param, "FAST")
                    UpdateAnalogDevicesRows(m_dsFastMainScreenTouchData, Param, "FAST")

                Catch ex As Exception
                End Try
            Next

            ' Add temperature sensors
            ModuleStatusRelate = m_objMainScreenParametersManager.GetTableItems(DalnoMex.ParameterTable.t_temperature_sensors.ToString)

            Dim lstAvaibleTempSensors As New List(Of String)

            For Each ItemTempSensor As String In ModuleStatusRelate

                Dim ItemParamEnum = CType([Enum].Parse(GetType(MainScreenParametersKeys), ItemTempSensor), MainScreenParametersKeys)

                ' Only sensors passing ItemRelevant are rebuilt. The list is filtered before
                ' the tables are cleared, so a failing parse here is not caught by the
                ' per-item Try.
                If m_objMainScreenParametersManager.ItemRelevant(ItemParamEnum) Then
                    lstAvaibleTempSensors.Add(ItemTempSensor)
                End If


            Next

            ' Both temperature tables are cleared even if no sensor passed the filter, which
            ' leaves them empty.
            m_dsMainScreenTouchData.Tables(ParameterTable.t_temperature_sensors.ToString).Clear()
            m_dsFastMainScreenTouchData.Tables(ParameterTable.t_temperature_sensors.ToString).Clear()
            For Each ModuleItem As String In lstAvaibleTempSensors

                Try
                    Dim Param As DalnoMex.MainScreenParametersKeys = [Enum].Parse(GetType(DalnoMex.MainScreenParametersKeys), ModuleItem)

                    m_objMainScreenParametersManager.ClearItemFastMainScreenRowIndex(Param)
                    m_objMainScreenParametersManager.ClearItemMainScreenRowIndex(Param)

                    ' Add temperature sensors
                    AddTemperatureSensorsRows(Param)
                    ' Both update calls come after AddTemperatureSensorsRows, so the rows and
                    ' their indexes exist before values are written.
                    UpdateTemperatureSensorParameter(Param, False)
                    UpdateTemperatureSensorParameter(Param, True)

                Catch ex As Exception
                    ' Unlike the relay and analog loops, failures here are logged with the full
                    ' exception text.
                    Utilities.WriteErrorToFile(Me.GetType.Name, "AddTemperatureSensorsRows", Me.m_intControllerNumber, 0, ex.ToString)
                End Try
            Next

        End With

    End Sub


    ''' <summary>
    ''' Adds three rows, named as the key plus Status, Time and Next, with only the room number and
    ''' key name set. Values are written later by UpdateCycleParameter or
    ''' UpdateCycleParameterFromFastMain. Any DataSetType other than MAIN records the indexes in the
    ''' fast map.
    ''' </summary>
    Private Sub AddCycleParametersRows(MainScreenDataSet As DataSet, ParameterKey As MainScreenParametersKeys, Optional DataSetType As String = "MAIN")
        Dim ParameterKeyFriendlyName As String = m_objMainScreenParametersManager.GetItemUnitTypeByKey(ParameterKey)
        Dim ParameterTable As ParameterTable = m_objMainScreenParametersManager.ItemTable(ParameterKey)
        ' RowIndex is read as Rows.Count just before each Rows.Add, which is the new row's index:
        ' with 4 rows already present, Status gets 4, Time 5 and Next 6.
        Dim RowIndex As Integer
        Dim DSRow As DataRow

        ' Add cycle status
        RowIndex = MainScreenDataSet.Tables(ParameterTable.ToString).Rows.Count
        DSRow = MainScreenDataSet.Tables(ParameterTable.ToString).NewRow()
        DSRow(DalnoMex.ColName.ParameterRoomNumber.ToString) = RoomNumber
        DSRow(DalnoMex.ColName.ParameterKeyName.ToString) = ParameterKey.ToString + "Status"

        MainScreenDataSet.Tables(ParameterTable.ToString).Rows.Add(DSRow)

        If DataSetType = "MAIN" Then
            ' The index is stored under the same composite name that the update methods read back.
            m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString + "Status") = RowIndex
        Else
            m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString + "Status") = RowIndex
        End If


        RowIndex = MainScreenDataSet.Tables(ParameterTable.ToString).Rows.Count
        DSRow = MainScreenDataSet.Tables(ParameterTable.ToString).NewRow()
        DSRow(DalnoMex.ColName.ParameterRoomNumber.ToString) = RoomNumber
        DSRow(DalnoMex.ColName.ParameterKeyName.ToString) = ParameterKey.ToString + "Time"

        MainScreenDataSet.Tables(ParameterTable.ToString).Rows.Add(DSRow)

        If DataSetType = "MAIN" Then
            m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString + "Time") = RowIndex
        Else
            m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString + "Time") = RowIndex
        End If


        ' Add text displayed in Main screen next cycle
        RowIndex = MainScreenDataSet.Tables(ParameterTable.ToString).Rows.Count
        DSRow = MainScreenDataSet.Tables(ParameterTable.ToString).NewRow()
        DSRow(DalnoMex.ColName.ParameterRoomNumber.ToString) = RoomNumber
        DSRow(DalnoMex.ColName.ParameterKeyName.ToString) = ParameterKey.ToString + "Next"

        MainScreenDataSet.Tables(ParameterTable.ToString).Rows.Add(DSRow)
        If DataSetType = "MAIN" Then
            m_objMainScreenParametersManager.MainScreenItemRowIndex(ParameterKey.ToString + "Next") = RowIndex
        Else
            m_objMainScreenParametersManager.FastMainScreenItemRowIndex(ParameterKey.ToString + "Next") = RowIndex
        End If

    End Sub

    ''' <summary>
    ''' Update cycle parameter - for large & medium main screen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateCycleParameter(Optional UpdateFromFast As Boolean = False)
        ' Needs the main DataSet's cycle rows and their indexes from AddCycleParametersRows. Each
        ' row is first set from MainScreen and, when UpdateFromFast is True, overwritten with the
        ' FastMainScreen value.
        Dim RowIndex As Integer
        Dim DSRow As DataRow

        Dim ParameterTable As ParameterTable = m_objMainScreenParametersManager.ItemTable(MainScreenParametersKeys.CycleStatus)

        RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(MainScreenParametersKeys.CycleStatus.ToString + "Status")
        DSRow = m_dsMainScreenTouchData.Tables(ParameterTable.ToString).Rows(RowIndex)
        DSRow("ParameterValue") = Me.MainScreen.CycleStatus

        If UpdateFromFast Then

            DSRow("ParameterValue") = Me.FastMainScreen.CycleStatus
        End If

        RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(MainScreenParametersKeys.CycleStatus.ToString + "Time")

        DSRow = m_dsMainScreenTouchData.Tables(ParameterTable.ToString).Rows(RowIndex)
        DSRow("ParameterValue") = Me.MainScreen.CycleTime
        If UpdateFromFast Then
            DSRow("ParameterValue") = Me.FastMainScreen.CycleTime
        End If

        RowIndex = m_objMainScreenParametersManager.MainScreenItemRowIndex(MainScreenParametersKeys.CycleStatus.ToString + "Next")
        DSRow = m_dsMainScreenTouchData.Tables(ParameterTable.ToString).Rows(RowIndex)
        ' The Next row holds a language key chosen by IsCycleOn rather than display text.
        DSRow("ParameterValue") = IIf(Me.MainScreen.IsCycleOn, "LangKey_NextOn", "LangKey_NextOff")

        If UpdateFromFast Then
            DSRow("ParameterValue") = IIf(Me.FastMainScreen.IsCycleOn, "LangKey_NextOn", "LangKey_NextOff")
        End If

    End Sub

    ''' <summary>
    ''' Update cycle parameter - for large & medium main screen
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateCycleParameterFromFastMain()
        ' Writes the fast DataSet rows through the fast index map, then calls
        ' UpdateCycleParameter(True) so the main DataSet rows end with the same FastMainScreen
        ' values; cycle rows must exist in both DataSets.
        Dim RowIndex As Integer
        Dim ParameterTable As ParameterTable = m_objMainScreenParametersManager.ItemTable(MainScreenParametersKeys.CycleStatus)

        RowIndex = m_objMainScreenParametersManager.FastMainScreenItemRowIndex(MainScreenParametersKeys.CycleStatus.ToString + "Status")
        m_dsFastMainScreenTouchData.Tables(ParameterTable.ToString).Rows(RowIndex)("ParameterValue") = Me.FastMainScreen.CycleStatus

        RowIndex = m_objMainScreenParametersManager.FastMainScreenItemRowIndex(MainScreenParametersKeys.CycleStatus.ToString + "Time")
        m_dsFastMainScreenTouchData.Tables(ParameterTable.ToString).Rows(RowIndex)("ParameterValue") = Me.FastMainScreen.CycleTime

        RowIndex = m_objMainScreenParametersManager.FastMainScreenItemRowIndex(MainScreenParametersKeys.CycleStatus.ToString + "Next")
        m_dsFastMainScreenTouchData.Tables(ParameterTable.ToString).Rows(RowIndex)("ParameterValue") = IIf(Me.FastMainScreen.IsCycleOn, "LangKey_NextOn", "LangKey_NextOff")

        ' With True, each main-row value first set from MainScreen is replaced by the
        ' FastMainScreen one.
        UpdateCycleParameter(True)
    End Sub

#End Region ' Methods

End Class
