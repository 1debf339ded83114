' Fills dashboard rows, alarm lists, reminder and warning texts, the overview status, siren reset
' and the user list for this controller, using main-screen objects, configuration fields and
' tables read from the controller. FillDashboardInfoInRow sets each still-empty column from a
' main-screen property or a DashboardFill helper. It then gathers active alarms, either through
' GetFullTableByClassType or through the older alarm read. GetFullTableByClassType and
' GetTableByClassType run the same setup and read steps and share the fields
' _TableRelatedObjectList, m_dtDataForGUI, m_boolRequestForHistoryTable and m_objControllerAlarms,
' so one call's state replaces the previous one's.
Imports DalnoMex

Imports VelvonoMain_screenClass

Imports ValbeTix.CONTROLLER_CONST
Imports SelveMex
Imports Newtonsoft.Json.Linq

Partial Friend Class cControl_PlatinumPro
    Inherits BasePlatinumController

    ''' <summary>
    ''' Each name in listColumns must name a DashboardHouseFields member. Helper branches get the
    ''' whole row and leave value empty, so the write at the end of the loop is skipped for them.
    ''' </summary>
    Public Overrides Sub FillDashboardInfoInRow(ByRef dataRow As System.Data.DataRow, ByRef Alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As DalnoMex.UnitsHolder)
        For Each key In listColumns
            Try
                ' Only DBNull columns are filled. A column that already holds a value, from the
                ' caller or from a helper called earlier in this loop, is left as it is.
                If Not IsDBNull(dataRow.Item(key)) Then
                    Continue For
                End If
                Dim value As String = String.Empty
                ' Enum.Parse throws for a name that is not a member, and the Catch below logs it
                ' and moves on to the next column. Parse returns Object, so the comparisons that
                ' follow are late-bound.
                Dim dashboardHouseField = [Enum].Parse(GetType(DashboardHouseFields), key)

                If dashboardHouseField = DashboardHouseFields.CO2 Then
                    ' An empty CO2 reading becomes the text of NULL_EMPTY_VAL, so the column gets
                    ' a placeholder instead of staying DBNull.
                    value = m_objMain_Screen.DeviceValue("CO2", 1)
                    If String.IsNullOrEmpty(value) Then
                        value = CStr(NULL_EMPTY_VAL)
                    End If
                ElseIf dashboardHouseField = DashboardHouseFields.CO2Treatment Then
                    DashboardFillCO2Treatment(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.CO2AlarmSettings Then
                    DashboardFillAlarmsSettings(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.Humidity Then
                    value = m_objMain_Screen.Humidity_avg
                ElseIf dashboardHouseField = DashboardHouseFields.HumidityTreatment Then
                    DashboardFillHumidityTreatment(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.HumidityAlarmSettings Then
                    DashboardFillAlarmsSettings(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.AverageTemperature Then
                    value = m_objMain_Screen.AvrageTemperature
                ElseIf dashboardHouseField = DashboardHouseFields.TemprtureTreatment Then 'Current temperature curve
                    ' The current, minimum and maximum temperature curve fields all go through the
                    ' same helper.
                    DashboardFillTempCurve(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.MinTempCurve Then
                    DashboardFillTempCurve(dataRow, DashboardUnits)

                ElseIf dashboardHouseField = DashboardHouseFields.MaxTempCurve Then
                    DashboardFillTempCurve(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.WaterConsumption Then
                    value = m_objMain_Screen.DailyWater
                ElseIf dashboardHouseField = DashboardHouseFields.MetersFeedRate Then
                    value = m_objMain_Screen.Daily_WaterFeedRate
                ElseIf dashboardHouseField = DashboardHouseFields.FeedConsumption Then
                    value = m_objMain_Screen.DailyFeed
                ElseIf dashboardHouseField = DashboardHouseFields.BirdsWeight Then
                    value = m_objMain_Screen.AvrageWeight
                ElseIf dashboardHouseField = DashboardHouseFields.HeatersConsumption Then
                    DashboardFillHeatersTotal(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.PrecisionLevel Then
                    value = CStr(m_objMain_Screen.PrecisionLevel)
                ElseIf dashboardHouseField = DashboardHouseFields.TunnelVentilation Then
                    ' value is a String, so the Boolean is stored as the text "True" or "False".
                    If m_objProgramConfigData.TunnelVentilation = YES_NO.Yes Then
                        value = True
                    Else
                        value = False
                    End If
                ElseIf dashboardHouseField = DashboardHouseFields.Silo1Weight Then
                    value = CStr(m_objMain_Screen.Silo_Current_1)
                ElseIf dashboardHouseField = DashboardHouseFields.Silo2Weight Then
                    value = CStr(m_objMain_Screen.Silo_Current_2)
                ElseIf dashboardHouseField = DashboardHouseFields.Silo3Weight Then
                    value = CStr(m_objMain_Screen.Silo_Current_3)
                ElseIf dashboardHouseField = DashboardHouseFields.Silo4Weight Then
                    value = CStr(m_objMain_Screen.Silo_Current_4)

                ElseIf dashboardHouseField = DashboardHouseFields.Silo1AlarmSettings Then
                    DashboardFillAlarmsSettings(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.Silo2AlarmSettings Then
                    DashboardFillAlarmsSettings(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.Silo3AlarmSettings Then
                    DashboardFillAlarmsSettings(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.Silo4AlarmSettings Then
                    DashboardFillAlarmsSettings(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.Silo1Capacity Then
                    ' All four silo capacity fields get the same single MaxSiloCapacity value.
                    value = CStr(config_set.comm_set.MaxSiloCapacity)
                ElseIf dashboardHouseField = DashboardHouseFields.Silo2Capacity Then
                    value = CStr(config_set.comm_set.MaxSiloCapacity)
                ElseIf dashboardHouseField = DashboardHouseFields.Silo3Capacity Then
                    value = CStr(config_set.comm_set.MaxSiloCapacity)
                ElseIf dashboardHouseField = DashboardHouseFields.Silo4Capacity Then
                    value = CStr(config_set.comm_set.MaxSiloCapacity)
                ElseIf dashboardHouseField = DashboardHouseFields.BlowerSpeed Then
                    ' Blower speed is always written as "0", whatever the controller reports.
                    value = "0"
                ElseIf dashboardHouseField = DashboardHouseFields.PressureValue Then
                    ' StaticPressure receives whether the pressure card is marked failed, the
                    ' configured zero-pressure value and the LangKey_Fail key.
                    value = m_objMain_Screen.StaticPressure(m_enumPressureCardFailed = YES_NO.Yes, m_objProgramConfigData.ZeroPressure, "LangKey_Fail")
                ElseIf dashboardHouseField = DashboardHouseFields.PressureTarget Then
                    value = m_objMain_Screen.TargetPressureAsString
                ElseIf dashboardHouseField = DashboardHouseFields.Pressure1AlarmSettings Then
                    DashboardFillPressureAlarms(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.Pressure2AlarmSettings Then
                    DashboardFillPressureAlarms(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.BroilerCount Then
                    DashboardFillBirdsInventory(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.BirdsCount Then
                    DashboardFillBirdsInventory(dataRow, DashboardUnits)
                ElseIf dashboardHouseField = DashboardHouseFields.BirdsLivability Then
                    value = CStr(m_objMain_Screen.BirdsLivability)
                ElseIf dashboardHouseField = DashboardHouseFields.SetPointMode Then
                    ' SetPointMode is skipped, so its column stays DBNull.
                    Continue For
                ElseIf dashboardHouseField = DashboardHouseFields.GrowthDay Then
                    value = CStr(m_intGrowthDay)
                ElseIf dashboardHouseField = DashboardHouseFields.SiloTotalWeight Then
                    value = CStr(m_objMain_Screen.Silo_Current_Total)
                ElseIf dashboardHouseField = DashboardHouseFields.CurrentLevel_CFM Then
                    value = CStr(m_objMain_Screen.CurrentLevelCFM)
                ElseIf dashboardHouseField = DashboardHouseFields.CFMPrecentage Then
                    value = CStr(m_objMain_Screen.CFMPercentage)
                ElseIf dashboardHouseField = DashboardHouseFields.CycleStatusComparison Then
                    value = CStr(MainScreen.CycleStatusComparison)
                Else
                    ' An enum member with no branch here is only logged. value stays empty and the
                    ' column stays DBNull.
                    Utilities.WriteLoggerFile("cControler_PlatinumPro", "FillDashboardInfoInRow",
                        m_intControllerNumber, 0, String.Format("[WEB] Controller is missing case for dashboard field '{0}'.",
                        key), 0, False, False, "", False, False, "", False)
                End If
                ' An empty value is never written, so the column stays DBNull and can be filled on
                ' a later call.
                If Not String.IsNullOrEmpty(value) Then dataRow(key) = value
            Catch ex As Exception
                ' A failure on one column is logged and does not stop the other columns.
                Utilities.WriteErrorToFile("cControl_PlatinumPro", "FillDashboardInfoInRow", m_intControllerNumber, 0, "Could not update dashboard row: " & ex.ToString, 0, False, "")
            End Try
        Next

        ' Get active alarms
        Dim OutTableAlarmData As New datagridTable
        ' Memory version 13 and higher reads the ActiveAlarm table. Lower versions read raw alarm
        ' codes and map them to messages.
        If CtrlMemoryVersion >= 13 Then
            ' Caching is off here, so the table is always read fresh from the controller, together
            ' with its related tables. If this returns Nothing, no alarms are added.
            If GetFullTableByClassType(GetType(PlatinumPro.ActiveAlarm), OutTableAlarmData, True, False) IsNot Nothing Then
                ' V1.7 or greater
                For Each objRow As DataRow In OutTableAlarmData.TheDataTable.Rows
                    ' Each row supplies a day, a time text parsed by TimeSpan.Parse, and a
                    ' message. This loop is outside the per-column Try, so a parse exception
                    ' leaves the method.
                    Dim alarm = New clsAlarm(m_intControllerNumber, CInt(objRow("ActiveAlarm_Day")), CType(TimeSpan.Parse(CStr(objRow("ActiveAlarm_Time"))), Nullable(Of TimeSpan)), True, CStr(objRow("ActiveAlarm_Message")))
                    Alarms.Add(alarm)
                Next
            End If
        Else
            ' The older alarm read gives only codes, with no day or time.
            Dim objActiveAlarms = New SolnoLio.cNetAlarm

            If ReadAlarmFromController(objActiveAlarms) Then
                For nIndex As Integer = 0 To objActiveAlarms.AlarmCount - 1
                    Dim key As Object = DalnoMex.Utilities.GetAlarmMessage(objActiveAlarms.AlarmCode(nIndex), False)
                    ' -1 and TimeSpan.Zero fill the day and time that the older read doesn't
                    ' provide.
                    Dim alarm = New clsAlarm(m_intControllerNumber, -1, TimeSpan.Zero, True, CStr(key))
                    Alarms.Add(alarm)
                Next
            End If
        End If

    End Sub

    ' Actually, the current implementation is to push to the containing object all LangKey keys
    ' for the GUI Layer to concatenate (replacing the keys with actual values in memory)
    ' at the user display layer. In this function, only update the language key, the
    ' caller function will take care of adding the actual value to the key in the GUI layer.

    Public Overrides Sub ShowReminder(tempReminder As Object, ByRef tempReminderStatus As Object)
        ' tempReminder and tempReminderStatus are Object, so these members are resolved at run
        ' time. The format keeps one decimal: a target of 20 gives "20.0" and 18.44 gives "18.4".
        tempReminderStatus.PreviousTemperature = String.Format("{0:0.0}", (tempReminder.PrevTarget))
        tempReminderStatus.PreviousTemperatureMsg = "LangKey_TempReminderPreviousTemp"
        tempReminderStatus.TempReminderMsg = "LangKey_TempReminderMainMsg"
        tempReminderStatus.ReferenceTemperatureMsg = "LangKey_TempReminderCurrentTemp"
        tempReminderStatus.ReminderDayMsg = "LangKey_TempReminderPreviousDay"
        ' The reminder day is passed through unformatted, next to its LangKey label.
        tempReminderStatus.ReminderDay = tempReminder.Day
        tempReminderStatus.ReferenceTemperature = String.Format("{0:0.0}", (tempReminder.CurrentTarget))
    End Sub

    Public Overrides Sub ShowWarning(tempReminder As Object, ByRef WarningStatus As Object)
        ' Only the warning language key is set. The GUI layer supplies the text.
        WarningStatus.WarningMsg = "LangKey_Warning"
    End Sub

    ''' <summary>
    ''' The body runs under m_objOverviewStatusLock, so calls that take the same lock don't
    ''' interleave with these reads or with the update of m_controllerTime. Any exception is logged,
    ''' and the partly filled status is still returned.
    ''' </summary>
    Public Overrides Function ExportOverviewStatus(ByVal SelectedLanguage As DalnoMex.Lang) As clsOverviewStatus
        Dim objStatus As New clsOverviewStatus
        SyncLock m_objOverviewStatusLock

            Try
                ' If Day cannot be converted by CInt, the exception skips the rest of the block,
                ' and ControllerDT and the brooding mode keep their defaults.
                objStatus.GrowthDay = CInt(Me.m_objMain_Screen.Day)

                ' set ControllerDT
                Dim dt As New structDT
                ' The date comes from the PC clock and only hour and minute come from the
                ' controller: from the fast main screen where it is read, else from its time table (93).
                dt.Year = Date.Today.Year
                dt.Month = Date.Today.Month
                dt.Day = Date.Today.Day
                ' After UpdateOverviewStatusData the fast main screen is checked again below, so
                ' any hour or minute it now holds overrides m_controllerTime. Example: with the
                ' stored time at 14:05 and the screen then reading "14" and "06", the result is
                ' 14:06.
                If Me.m_objFastMain_Screen.Hour = String.Empty Then
                    UpdateOverviewStatusData()
                    dt.Hour = Me.m_controllerTime.Hour
                    dt.Minute = Me.m_controllerTime.Minute
                End If
                If Me.m_objFastMain_Screen.Hour <> String.Empty Then
                    dt.Hour = CInt(Me.m_objFastMain_Screen.Hour)
                End If
                If Me.m_objFastMain_Screen.Minute <> String.Empty Then
                    dt.Minute = CInt(Me.m_objFastMain_Screen.Minute)
                End If

                objStatus.ControllerDT = dt
                objStatus.HouseBoordingStatus = Me.HouseBroodingMode
                ' An unread fast main screen has no hour, and its Time would read as midnight.
                If Me.m_objFastMain_Screen.Hour <> String.Empty Then
                    ' The stored time is what the empty-hour branch above uses on the next call.
                    Me.m_controllerTime = CDate(Me.m_objFastMain_Screen.Time)
                End If

            Catch ex As Exception
                Utilities.WriteErrorToFile("cControl_PlatinumPro", "ExportOverviewStatus", 0, 0, ex.Message, 0, False, "")
            End Try
        End SyncLock


        Return objStatus
    End Function

    ''' <summary>
    ''' Reads the table named by the type's Name and returns the cTable, or Nothing if any step
    ''' fails. The same name is used to look up the menu id for the cache. On success OutTableData
    ''' holds a grid built from the read.
    ''' </summary>
    Private Function GetFullTableByClassType(ByVal TableType As System.Type, ByRef OutTableData As datagridTable, ByVal ReadRelatedTable As Boolean, ByVal GetFromCacheIfAvaliable As Boolean) As SolnoLio.cTable

        Dim tableName As String
        Dim objTable As SolnoLio.cTable
        tableName = TableType.Name

        Dim menuNumber As Integer = MenuManager.GetMenuIDByClassName(tableName)
        ' The cache is used only when the caller asks for it, a cache manager exists, and the
        ' class name maps to a menu (the id is not -1).
        If GetFromCacheIfAvaliable AndAlso CacheTableManager IsNot Nothing AndAlso menuNumber <> -1 Then
            objTable = CacheTableManager.GetCacheMenuTableObjectIfAvailable(menuNumber)
            If objTable IsNot Nothing Then
                OutTableData = New datagridTable
                OutTableData.Initialize(New DataTable)
                ' If the cached table cannot be converted, the method falls through to a fresh
                ' read from the controller.
                If ConvertTableRawDataToGridView(objTable, False, OutTableData, DalnoMex.Lang.ENGLISH) Then
                    Return objTable
                End If
            End If
        End If

        objTable = CreateTableObject(tableName)    'create new object

        ' The previous related-object list is disposed before every new setup, even when creating
        ' the table fails.
        Utilities.DisposeObject(_TableRelatedObjectList)
        If objTable Is Nothing Then Return Nothing

        m_boolRequestForHistoryTable = False
        m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName

        objTable.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)

        ' m_dtDataForGUI is reused across calls. It is created only when missing and is renamed to
        ' the current type each time.
        If m_dtDataForGUI Is Nothing Then m_dtDataForGUI = New DataTable
        m_dtDataForGUI.TableName = TableType.Name
        InitDataHolderObject(m_dtDataForGUI)


        PrepareToShowTable()


        ' The And here does not short-circuit, so both operands are evaluated. Without a history
        ' DB manager, no history setup happens. The casts below throw InvalidCastException if a
        ' table reports IsHistoryTable but is not a cHistoryTable.
        If (objTable.IsHistoryTable And (Not IsNothing(m_objHistoryDBManager))) Then
            m_objHistoryDBManager.SetTable(objTable, objTable.TableName, objTable.TableName)
            m_boolRequestForHistoryTable = True
            ' Only the HistoryAlarms request replaces m_objControllerAlarms with a new alarm
            ' object.
            If m_strRequestedTableKeyName = "HistoryAlarms" Then
                m_objControllerAlarms = New SolnoLio.cNetAlarm
            End If
            CType(objTable, SolnoLio.cHistoryTable).StartReadProcess()
            CType(objTable, SolnoLio.cHistoryTable).LogReadHistory = m_boolLogReadHistory
        End If
        ' For tables that need it, the size is read before the data. If that read fails, the
        ' method returns Nothing and does not read the data.
        If objTable.ReadTableSizeFromController Then
            If Not GetCommandSize(objTable) Then Return Nothing
        End If
        If ReadTable(objTable) Then

            ' Related tables are read only when requested and when some exist. If reading them
            ' fails, the method returns Nothing and produces no grid.
            If ReadRelatedTable Then
                If objTable.RelatedObjects IsNot Nothing AndAlso
                    objTable.RelatedObjects.Count > 0 Then
                    If Not objTable.ReadRelatedTables Then Return Nothing

                End If
            End If

            ' After a successful conversion, OutTableData is rebuilt from m_dtObjTableData.
            ' Callers such as FillDashboardInfoInRow read its TheDataTable.
            If Not ConvertTableRawDataToGridView(objTable, , Nothing, DalnoMex.Lang.ENGLISH) Then
                Return Nothing
            End If
            ' Make a copy, just in case
            OutTableData = New datagridTable
            OutTableData.Initialize(New DataTable)
            OutTableData.Copy(m_dtObjTableData.TheDataTable)

        Else
            Return Nothing
        End If
        ' Only a fresh read made with caching requested is stored, replacing any older entry for
        ' the same menu.
        If GetFromCacheIfAvaliable AndAlso menuNumber <> -1 Then
            CacheTableManager.RemoveCachedMenu(menuNumber)
            CacheTableManager.SetCacheMenuTableObject(menuNumber, objTable)

        End If


        Return objTable
    End Function

    ''' <summary>
    ''' Runs the same setup, history handling, size read and table read as GetFullTableByClassType,
    ''' without the cache and without building a grid. Callers read the values from the returned
    ''' object's fields.
    ''' </summary>
    Private Function GetTableByClassType(ByVal TableType As System.Type, ByVal ReadRelatedTable As Boolean) As SolnoLio.cTable

        Dim tableName As String
        Dim objTable As SolnoLio.cTable
        tableName = TableType.Name
        objTable = CreateTableObject(tableName)    'create new object

        Utilities.DisposeObject(_TableRelatedObjectList)
        If objTable Is Nothing Then Return Nothing

        m_boolRequestForHistoryTable = False
        m_strRequestedTableMultiLanguageName = m_strRequestedTableKeyName

        objTable.InitializeTable(m_objTablesPreferencesInitiator, _TableRelatedObjectList)

        If m_dtDataForGUI Is Nothing Then m_dtDataForGUI = New DataTable
        m_dtDataForGUI.TableName = TableType.Name
        InitDataHolderObject(m_dtDataForGUI)

        PrepareToShowTable()


        If (objTable.IsHistoryTable And (Not IsNothing(m_objHistoryDBManager))) Then
            m_objHistoryDBManager.SetTable(objTable, objTable.TableName, objTable.TableName)
            m_boolRequestForHistoryTable = True
            If m_strRequestedTableKeyName = "HistoryAlarms" Then
                m_objControllerAlarms = New SolnoLio.cNetAlarm
            End If
            CType(objTable, SolnoLio.cHistoryTable).StartReadProcess()
            CType(objTable, SolnoLio.cHistoryTable).LogReadHistory = m_boolLogReadHistory
        End If
        If objTable.ReadTableSizeFromController Then
            If Not GetCommandSize(objTable) Then Return Nothing
        End If
        If ReadTable(objTable) Then


            If ReadRelatedTable Then
                If objTable.RelatedObjects IsNot Nothing AndAlso
                    objTable.RelatedObjects.Count > 0 Then
                    If Not objTable.ReadRelatedTables Then Return Nothing

                End If

            End If
            ' Moves the data just read from the controller into the table object's fields. The
            ' caller uses the returned object, so this copy must happen before it is returned.
            objTable.CopyData(DataDirection.FromControllerToObject)
        Else
            Return Nothing
        End If


        Return objTable
    End Function

    ''' <summary>
    ''' Reads the AlarmReset record, sets Reset to 2, copies the object into the controller buffer
    ''' and transmits it. The result is the transmit result. Any exception is logged and gives
    ''' False.
    ''' </summary>
    Public Overrides Function StopSiren() As Boolean

        Try
            Dim objAlarmReset As New PlatinumPro.AlarmReset

            objAlarmReset.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
            objAlarmReset.ReadData(m_intControllerNumber, 0)
            objAlarmReset.Reset = 2
            objAlarmReset.CopyData(DataDirection.FromObjectToController)
            If objAlarmReset.TransmitData(m_intControllerNumber, 0) Then
                Return True
            Else
                Return False
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("cControl_PlatinumPro", "StopSiren", m_intControllerNumber, 0, "Couldn't stop siren due to an error: " & ex.ToString, 0, False, "")
            Return False
        End Try

    End Function

    ''' <summary>
    ''' this function read the users 
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Function GetUsers() As List(Of clsUser)
        ' Reads the Password table. If the read fails, it returns an empty list and leaves
        ' control_pass unchanged.
        Dim lstUsers As New List(Of clsUser)
        password = New PlatinumPro.Password
        password.InitializeTable(m_objTablesPreferencesInitiator, Nothing)
        If Not password.ReadData(m_intControllerNumber, 0) Then
            Utilities.WriteLoggerFile("cControl_PlatinumPro", "GetUsers", CByte(m_intControllerNumber), 0, " Failed to get users from the controller", 0, True, False, "", False, False, "", False)
            Return lstUsers
        End If

        Dim intMasterPassword As Integer = 0

        password.CopyData(DataDirection.FromControllerToObject)

        ' control_pass slot 0 takes the master password, slots 1 to 5 the user passwords, and slot
        ' 6 the visitor password. Zero passwords are still stored in control_pass but left out of
        ' the list.
        control_pass(0) = password.MasterPassword
        If password.MasterPassword <> 0 Then
            lstUsers.Add(New clsUser(CType(0, PasswordLevel).ToString, CStr(password.MasterPassword), False))
        End If
        Dim i As Integer = 0
        ' Level names come from PasswordLevel by index. Example: master 1234, users all 0 and
        ' visitor 55 give two clsUser entries, and control_pass becomes 1234, 0, 0, 0, 0, 0, 55.
        For i = 1 To 5
            control_pass(i) = password.UserPassword(i)
            If password.UserPassword(i) <> 0 Then
                lstUsers.Add(New clsUser([Enum].GetName(GetType(DalnoMex.PasswordLevel), i), CStr(password.UserPassword(i)), False))
            End If
        Next
        control_pass(6) = password.VisitorPassword
        If password.VisitorPassword <> 0 Then
            lstUsers.Add(New clsUser(CType(6, PasswordLevel).ToString, CStr(password.VisitorPassword), False))
        End If

        intMasterPassword = password.MasterPassword

        Return lstUsers
    End Function

End Class
