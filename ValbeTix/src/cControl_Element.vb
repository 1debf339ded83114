' Turns a dictionary of element controller values into main-screen data tables, and derives the
' alarms, house mode and growth day from them. InitMainScreenParameters looks up each known key in
' m_dicGenericMDTFields and passes it to AddParameterToMainScreenTable. That method creates output
' tables on demand, writes rows and fills the alarm-group and alarm-number lists.
' ReadAndDisplayMainScreenData then runs InitAlarms, InitHouseMode and InitGrowthDay, which read
' those lists and the General table into fields. ExportOverviewStatus, ReadAlarmFromController,
' HouseBroodingMode and the dashboard alarm conversion later report those fields, so they hold the
' values from the most recent successful read.
Imports DalnoMex
Imports SolnoLio

Class cControl_Element
    Inherits cControl_Generic
    ''' <summary>
    ''' Name of the output table where InitHouseMode and InitGrowthDay look for the House_Mode and
    ''' Growth_Day rows.
    ''' </summary>
    Private Const GeneralTable As String = "General"
    Private m_houseMode As String
    Private m_objAlarms As cNetAlarm
    ''' <summary>
    ''' Filled by splitting the comma-separated value of an AlarmGroupField; InitAlarms parses it
    ''' into m_objAlarms.
    ''' </summary>
    Private m_activeAlarmGroups As New List(Of String)
    ''' <summary>
    ''' Filled by splitting the comma-separated value of an AlarmNumberField;
    ''' ConvertAlarmsIdsToMessages reads it by alarm index.
    ''' </summary>
    Private m_activeAlarmNumbers As New List(Of String)

    Public ReadOnly Property ActiveAlarmNumbers As List(Of String)
        Get
            Return m_activeAlarmNumbers
        End Get
    End Property

    Sub New(_objCommincationMessageAssembly As Object)
        MyBase.New(_objCommincationMessageAssembly)
        ' The field definitions that steer how each main-screen value is shown come from this file
        ' in XMLFolder.
        m_strMDTXmlFilePath = XMLFolder & "ElementMDTFields.xml"
        m_objAlarms = New cNetAlarm
    End Sub

    ''' <summary>
    ''' Exports output object which previously called RNBL_DeviceStatus.
    ''' </summary>
    ''' <param name="SelectedLanguage"></param>
    ''' <returns></returns>
    Public Overrides Function ExportOverviewStatus(SelectedLanguage As Lang) As clsOverviewStatus
        ' The snapshot holds the values stored by the last InitHouseMode and InitGrowthDay calls,
        ' with the controller time split into its date and time parts.
        Return New clsOverviewStatus With {.HouseBoordingStatus = m_houseMode, .GrowthDay = m_intGrowthDay, .ControllerDT = New structDT With {.Year = ControllerTime.Year, .Month = ControllerTime.Month, .Day = ControllerTime.Day, .Hour = ControllerTime.Hour, .Minute = ControllerTime.Minute}}
    End Function

    ''' <summary>
    ''' Copies the current alarms into alarms parameter
    ''' </summary>
    ''' <param name="Alarms"></param>
    Overrides Function ReadAlarmFromController(ByRef Alarms As cNetAlarm) As Boolean
        ' The caller's object receives a copy of the alarms built by the last InitAlarms call, and
        ' the result is True in every case.
        Alarms.Copy(m_objAlarms)
        Return True
    End Function

    ''' <summary>
    ''' Reads main screen data
    ''' </summary>
    ''' <param name="TableObj">
    ''' The controller table information
    ''' </param>
    ''' <param name="SelectedLanguage">The languge to display</param>
    ''' <returns>Enum, Display_All_Data - data shocked that not in database
    ''' or data that change</returns>
    Public Overrides Function ReadAndDisplayMainScreenData(TableObj As SolnoLio.cTable,
                                                           SelectedLanguage As Lang) As MainScreenTableReadProcessStates
        Try
            'Read main screen data-----------------------------------------
            ReadMainScreenTable()
            ' The Init calls below read m_activeAlarmGroups and the General table, so they must
            ' run after the main screen table has been built.
            CreateMainScreenTable(Of ElemetMDTField)(SelectedLanguage)
            InitAlarms()
            InitHouseMode()
            InitGrowthDay()

            Return MainScreenTableReadProcessStates.DisplayAllData
        Catch ex As Exception
            ' Any failure in the sequence above returns NotDisplay, so the caller shows nothing
            ' from this read.
            WriteErrorToFile("cControl_Generic", "ReadAndDisplayMainScreenData", m_intControllerNumber, 0, ex.ToString)
            Return MainScreenTableReadProcessStates.NotDisplay
        End Try
    End Function

    ''' <summary>
    ''' Fills datasset and text values
    ''' </summary>
    ''' <param name="mainScreenProperties">The params dictionary</param>
    ''' <param name="selectedLanguage">the lang for the text</param>
    Protected Overrides Sub InitMainScreenParameters(mainScreenProperties As Dictionary(Of String, Object), selectedLanguage As Lang)

        ' Keys with no field definition are skipped. An error on one key is logged and the loop
        ' continues with the next key.
        For Each key In mainScreenProperties.Keys
            Try
                If m_dicGenericMDTFields.ContainsKey(key) Then
                    Dim elementField As ElemetMDTField = m_dicGenericMDTFields(key)
                    ' An output table is created the first time any field targets it, so its
                    ' column layout follows the FieldType of that first field.
                    If Not m_dsMainScreenTouchData.Tables.Contains(elementField.OutputTable) Then
                        AddParameterTableToMainScreen(elementField)
                    End If
                    AddParameterToMainScreenTable(key, mainScreenProperties(key), elementField, selectedLanguage)
                End If
            Catch ex As Exception
                WriteErrorToFile("cControl_Generic", "InitMainScreenParameters", 0, 0, ex.Message)
            End Try
        Next

    End Sub

    ''' <summary>
    ''' Add table for group disp
    ''' </summary>
    ''' <param name="elementField">The values to display </param>
    Protected Sub AddParameterTableToMainScreen(elementField As ElemetMDTField)
        Dim table As New DataTable(elementField.OutputTable)
        table.Columns.Add(ParameterRoomNumber)
        table.Columns.Add(ParameterKeyName)
        table.Columns.Add(ParameterDisplayName)
        table.Columns.Add(ParameterValue)
        table.Columns.Add(ParameterData)
        table.Columns.Add(ParameterTitle)
        table.Columns.Add(ParameterUnitType)
        ' Device rows write these four extra columns, so a device field needs its output table to
        ' have been created by a device field.
        If elementField.FieldType = ElementMDTFieldType.DeviceField Then
            table.Columns.Add(IsDeviceActive)
            table.Columns.Add(UnitOfMeasurement)
            table.Columns.Add(Icon)
            table.Columns.Add(ParameterCategory)
        End If
        m_dsMainScreenTouchData.Tables.Add(table)
    End Sub

    ''' <summary>
    ''' Add values into table
    ''' </summary>
    ''' <param name="fieldKey">Key</param>
    ''' <param name="fieldValue">Value</param>
    ''' <param name="elementField">The values to display</param>
    ''' <param name="selectedLanguage">The lang to add</param>
    Protected Sub AddParameterToMainScreenTable(fieldKey As String,
                                                fieldValue As String,
                                                elementField As ElemetMDTField,
                                                selectedLanguage As Lang)
        Select Case elementField.FieldType
            Case ElementMDTFieldType.PropertyField
                If CDbl(fieldValue) = 255 Then
                    SetFieldDisconnectionDisplay(fieldValue, elementField.HandleDisconnection)
                End If
                ' An empty value adds no row for a property field.
                If fieldValue <> "" Then
                    Dim row As DataRow = m_dsMainScreenTouchData.Tables(elementField.OutputTable).NewRow
                    row = AddNewMainScreenRow(elementField.OutputName, fieldValue,
                                              CByte(elementField.UnitType),
                                              elementField.ParameterDisplayName, elementField.OutputName,
                                              selectedLanguage, elementField.OutputTable)
                    m_dsMainScreenTouchData.Tables(elementField.OutputTable).Rows.Add(row)
                End If
            Case ElementMDTFieldType.TimeField
                Dim row As DataRow = m_dsMainScreenTouchData.Tables(elementField.OutputTable).NewRow
                ' The converted time is also kept in m_controllerTime, besides being shown in the
                ' row.
                m_controllerTime = FromDosTimeFormatToTime(CLng(fieldValue))
                row = AddNewMainScreenRow(elementField.OutputName, m_controllerTime,
                                          CByte(elementField.UnitType),
                                          elementField.ParameterDisplayName, elementField.OutputName, selectedLanguage,
                                          elementField.OutputTable)
                m_dsMainScreenTouchData.Tables(elementField.OutputTable).Rows.Add(row)
            Case ElementMDTFieldType.DateField
                Dim row As DataRow = m_dsMainScreenTouchData.Tables(elementField.OutputTable).NewRow
                ' Only the date part of the DOS-format value is shown.
                row = AddNewMainScreenRow(elementField.OutputName, FromDosTimeFormatToTime(CLng(fieldValue), Date_Part.DATE_PART_DATE),
                                          CByte(elementField.UnitType),
                                          elementField.ParameterDisplayName, elementField.OutputName, selectedLanguage,
                                          elementField.OutputTable)
                m_dsMainScreenTouchData.Tables(elementField.OutputTable).Rows.Add(row)
            Case ElementMDTFieldType.AlarmGroupField
                ' Clear empties the old list object before a fresh list from the split replaces
                ' it.
                m_activeAlarmGroups.Clear()
                m_activeAlarmGroups = fieldValue.Split(",").ToList
            Case ElementMDTFieldType.AlarmNumberField
                ' Clearing first also empties any list a caller obtained earlier through
                ' ActiveAlarmNumbers.
                m_activeAlarmNumbers.Clear()
                m_activeAlarmNumbers = fieldValue.Split(",").ToList
            Case ElementMDTFieldType.DeviceField
                ' One comma-separated value carries every device of this field, and each device
                ' gets its own row.
                Dim tempFieldValues() As String = fieldValue.Split(",")
                ' The index is 1-based because it replaces "#" in OutputName. For example,
                ' "12,255,30" with OutputName "Fan_#" gives the keys Fan_1, Fan_2 and Fan_3,
                ' reading elements 0 to 2.
                For deviceIndex As Integer = 1 To tempFieldValues.Length
                    Dim row As DataRow = m_dsMainScreenTouchData.Tables(elementField.OutputTable).NewRow
                    row(ParameterRoomNumber) = RoomNumber
                    row(ParameterKeyName) = elementField.OutputName.Replace("#", deviceIndex)
                    Dim value As String = tempFieldValues(deviceIndex - 1)
                    ' A reading of 255 goes through the disconnection handling and gets no unit of
                    ' measurement. The row is skipped only when the value is empty after that
                    ' call.
                    If CDbl(value) = 255 Then
                        SetFieldDisconnectionDisplay(value, elementField.HandleDisconnection)
                        If value = "" Then
                            Continue For
                        End If
                    Else
                        row(UnitOfMeasurement) = elementField.UnitOfMeasurement
                    End If
                    row(ParameterValue) = value
                    Dim keyName As String = elementField.OutputName.Replace("#", deviceIndex)
                    Dim key As MainScreenParametersKeys
                    ' The display name is set only when the expanded key names a
                    ' MainScreenParametersKeys member; otherwise the column stays empty.
                    If Not String.IsNullOrEmpty(keyName) AndAlso
                        [Enum].TryParse(keyName, key) Then
                        row(ParameterDisplayName) = m_objMainScreenParametersManager.GetItemNameByKey(key, selectedLanguage)
                    End If
                    row(ParameterCategory) = elementField.ParameterCategory
                    Dim sensorIcon As eTemperatureSensorsIcon
                    ' The icon column is filled only when Icon names an eTemperatureSensorsIcon
                    ' member, and it stores that member as an integer.
                    If [Enum].TryParse(elementField.Icon, sensorIcon) Then
                        row(Icon) = CInt(sensorIcon)
                    End If
                    row(ParameterUnitType) = elementField.UnitType
                    m_dsMainScreenTouchData.Tables(elementField.OutputTable).Rows.Add(row)
                Next
        End Select
    End Sub
    Private Sub InitAlarms()
        Dim parsedValue As Short
        ' Only entries that parse as Short are kept, so "3,x,7" gives 3 and 7.
        Dim shortValues As List(Of Short) = (From number As String In m_activeAlarmGroups Where Short.TryParse(number, parsedValue) Select shortValue = parsedValue).ToList
        ' The previous alarms are replaced, not merged, on every read.
        m_objAlarms.Alarm.Clear()
        m_objAlarms.Alarm.AddRange(shortValues)
        ' The number of parsed group entries goes in the high byte. For
        ' example, 3 entries give 3 << 8 = 768, and 300 entries are cut to 44 by the mask.
        m_objAlarms.Alarm_Info = (shortValues.Count And &HFF) << 8
    End Sub
    Private Sub InitHouseMode()
        Try
            'Fill house mode value
            Dim resultList = From row As DataRow In m_dsMainScreenTouchData.Tables(GeneralTable)
                             Where row.Field(Of String)(ParameterKeyName) = "House_Mode"
                             Select row.Field(Of String)(ParameterValue)
            ' First throws when there is no House_Mode row. The catch logs it and leaves
            ' m_houseMode unchanged.
            Dim hm As String = resultList.First
            ' "0" maps to FULL_HOUSE, and any other value maps to EMPTY_HOUSE.
            m_houseMode = IIf(hm = "0", eHouseBroodingMode.FULL_HOUSE, eHouseBroodingMode.EMPTY_HOUSE)
        Catch ex As Exception
            WriteErrorToFile("cControl_Element", "InitHouseMode", 0, 0, String.Format("HouseMode does not exists: {0}", ex.Message))
        End Try
    End Sub
    Private Sub InitGrowthDay()
        Try
            'Fill growth day value
            Dim resultList = From row As DataRow In m_dsMainScreenTouchData.Tables(GeneralTable)
                             Where row.Field(Of String)(ParameterKeyName) = "Growth_Day"
                             Select row.Field(Of String)(ParameterValue)
            ' If no Growth_Day row exists, the error is logged and m_intGrowthDay keeps its
            ' previous value.
            m_intGrowthDay = resultList.First
        Catch ex As Exception
            WriteErrorToFile("cControl_Element", "InitGrowthDay", 0, 0, String.Format("Day does not exists: {0}", ex.Message))
        End Try
    End Sub

    Public Overrides Sub FillDashboard_OverviewInfoInRow(ByRef dataRow As DataRow, ByRef Alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As UnitsHolder)
        ' This override adds only the alarm messages to the list. The data row is left as it is.
        ConvertAlarmsIdsToMessages(Alarms)
    End Sub
    Private Sub ConvertAlarmsIdsToMessages(ByRef Alarms As List(Of clsAlarm))
        Try
            Dim strAlarmName As String
            ' The i-th alarm is paired with the i-th entry of m_activeAlarmNumbers. If an
            ' exception occurs, the catch logs it and the loop stops, but the alarms already added
            ' stay in the list.
            For i = 0 To m_objAlarms.AlarmCount - 1
                strAlarmName = m_objAlarms.AlarmString(i, m_activeAlarmNumbers(i))
                ' Alarms whose string comes back empty are left out.
                If strAlarmName <> String.Empty Then
                    Dim Alarm As New clsAlarm(m_intControllerNumber, -9999, Nothing, True, strAlarmName)
                    Alarms.Add(Alarm)
                End If
            Next
        Catch ex As Exception
            WriteErrorToFile("cControl_Element", "ConvertAlarmsIdsToMessages", 0, 0, ex.Message)
        End Try
    End Sub

    Public Overrides ReadOnly Property HouseBroodingMode As Byte
        Get
            ' Returns the mode that InitHouseMode stored, converted to a byte.
            Return CByte(m_houseMode)
        End Get
    End Property
End Class
