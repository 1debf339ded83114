' Fills one dashboard data row for a controller and adds its current alarms to the caller's list.
' The overview screen table is initialised, sized, read from the controller and copied into the
' screen object's properties. Then each requested column that is still DBNull is matched to a
' DashboardHouseFields value and filled, mostly from those properties, some from program
' configuration or the growth day. Alarm and bird-inventory columns are handed to helper methods
' that write into the row themselves. Alarms are then read as a full ActiveAlarm table when the
' memory version is 13 or higher, or through a network alarm object otherwise.
Imports DalnoMex
Imports SolnoLio
Imports SelveMex
Partial Friend Class cControl_PlatinumPro
    Inherits BasePlatinumController


#Region "Dashboard"


    ''' <summary>
    ''' The method gives its results by changing dataRow and by adding to Alarms, so Alarms must
    ''' already exist. Each name in listColumns is expected to match a DashboardHouseFields member.
    ''' </summary>
    Public Overrides Sub FillOverviewInfoInRow(ByRef dataRow As DataRow, ByRef Alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As UnitsHolder)

        ' The order is initialise, size, read, then copy. If ReadData returns False, CopyData is
        ' skipped and the screen properties are not refreshed from this read.
        m_objOverview_Screen.InitializeTable(m_objTablesPreferencesInitiator)

        GetCommandSize(m_objOverview_Screen)

        If (m_objOverview_Screen.ReadData(m_intControllerNumber, 0)) Then
            m_objOverview_Screen.CopyData(DataDirection.FromTableToClass)
        End If

        For Each strColumn As String In listColumns
            Try


                ' Only empty cells are filled, so a value already in the row is kept. This also
                ' covers cells that a helper such as DashboardFillAlarmsSettings has already
                ' written.
                If (IsDBNull(dataRow(strColumn))) Then

                    Dim strValue As String = String.Empty
                    ' Enum.Parse is case-sensitive here and throws for a name that is not in the
                    ' enum. The Catch below then logs it and moves on to the next column. Case
                    ' Else only sees names that parse but have no case.
                    Dim dfEnum As Object = [Enum].Parse(GetType(DashboardHouseFields), strColumn)

                    Select Case dfEnum

                        Case DashboardHouseFields.CO2Actual
                            strValue = m_objOverview_Screen.CO2Level

                        Case DashboardHouseFields.CO2StartTarget
                            strValue = m_objOverview_Screen.CO2StartTarget

                        Case DashboardHouseFields.CO2HighAlarm
                            strValue = m_objOverview_Screen.CO2HighAlarm

                        Case DashboardHouseFields.HumidityActual
                            strValue = m_objOverview_Screen.HumidityAvg

                        Case DashboardHouseFields.HumidityTarget
                            strValue = m_objOverview_Screen.HumidityTarget

                        Case DashboardHouseFields.HumidityHighAlarm
                            strValue = m_objOverview_Screen.HumidityHighAlarm

                        Case DashboardHouseFields.TemperatureActual
                            strValue = m_objOverview_Screen.AvgTemperature

                        Case DashboardHouseFields.TemperatureTarget
                            strValue = m_objOverview_Screen.TargetTemperature

                        Case DashboardHouseFields.TemperatureLowAlarm
                            strValue = m_objOverview_Screen.LowAlarmTemperature

                        Case DashboardHouseFields.TemperatureHighAlarm
                            strValue = m_objOverview_Screen.HighAlarmTemperature

                        Case DashboardHouseFields.WaterUsage
                            strValue = m_objOverview_Screen.DailyWater


                        Case DashboardHouseFields.FeedUsage
                            strValue = m_objOverview_Screen.DailyFeed


                        Case DashboardHouseFields.BirdWeight
                            strValue = m_objOverview_Screen.BirdWeight


                        Case DashboardHouseFields.HeatingUsage
                            strValue = m_objOverview_Screen.DailyHeaters

                        Case DashboardHouseFields.VentilationLevel
                            strValue = m_objOverview_Screen.VentilationLevel


                        Case DashboardHouseFields.Tunnel
                            If (m_objProgramConfigData.TunnelVentilation = YES_NO.Yes) Then
                                ' A Boolean assigned to a String becomes "True" or "False". The
                                ' Tunnel column is therefore never empty and is always written.
                                strValue = True
                            Else
                                strValue = False
                            End If

                        Case DashboardHouseFields.SiloLeft1
                            strValue = m_objOverview_Screen.Silo_Current_1


                        Case DashboardHouseFields.SiloLeft2
                            strValue = m_objOverview_Screen.Silo_Current_2


                        Case DashboardHouseFields.SiloLeft3
                            ' On the 1103_LT model, silos 3 and 4 are left as an empty string. The
                            ' empty check below then leaves those cells DBNull.
                            If (m_enumControllerType <> enumControllerModels.PlatinumPro_1103_LT) Then

                                strValue = m_objOverview_Screen.Silo_Current_3
                            End If

                        Case DashboardHouseFields.SiloLeft4
                            If (m_enumControllerType <> enumControllerModels.PlatinumPro_1103_LT) Then

                                strValue = m_objOverview_Screen.Silo_Current_4
                            End If

                        Case DashboardHouseFields.SiloLeft1_Alarm
                            ' The silo alarm cases set no strValue. The helper writes into the row
                            ' directly, using DashboardUnits, and the empty check below then skips
                            ' the usual write.
                            DashboardFillAlarmsSettings(dataRow, DashboardUnits)

                        Case DashboardHouseFields.SiloLeft2_Alarm
                            DashboardFillAlarmsSettings(dataRow, DashboardUnits)

                        Case DashboardHouseFields.SiloLeft3_Alarm
                            DashboardFillAlarmsSettings(dataRow, DashboardUnits)

                        Case DashboardHouseFields.SiloLeft4_Alarm
                            DashboardFillAlarmsSettings(dataRow, DashboardUnits)


                        Case DashboardHouseFields.SiloRight1
                            strValue = m_objOverview_Screen.Silo_Max_1


                        Case DashboardHouseFields.SiloRight2
                            strValue = m_objOverview_Screen.Silo_Max_2


                        Case DashboardHouseFields.SiloRight3
                            If (m_enumControllerType <> enumControllerModels.PlatinumPro_1103_LT) Then
                                strValue = m_objOverview_Screen.Silo_Max_3
                            End If

                        Case DashboardHouseFields.SiloRight4
                            If (m_enumControllerType <> enumControllerModels.PlatinumPro_1103_LT) Then

                                strValue = m_objOverview_Screen.Silo_Max_4
                            End If


                        Case DashboardHouseFields.FCR
                            ' A rate of -1 is shown as "- - -". Any other value is divided by
                            ' 10000, so 17500 becomes 1.75.
                            If (m_objOverview_Screen.FeedConsumptionRate = -1) Then
                                strValue = "- - -"
                            Else
                                strValue = m_objOverview_Screen.FeedConsumptionRate / 10000
                            End If

                        Case DashboardHouseFields.StaticPressure
                            ' The failed-card flag, the configured zero pressure and the language
                            ' key for the failure text decide how StaticPressure formats the
                            ' reading.
                            strValue = m_objOverview_Screen.StaticPressure(m_enumPressureCardFailed = YES_NO.Yes, m_objProgramConfigData.ZeroPressure, "LangKey_Fail")

                        Case DashboardHouseFields.TargetPressure
                            strValue = m_objOverview_Screen.OverviewTargetPressure

                        Case DashboardHouseFields.PressureLowAlarm
                            ' Two settings pick one of four low alarms. VentMode Pressure picks
                            ' the STD set and any other mode picks PRE, then tunnel Yes picks
                            ' Tunnel and No picks MinVent. For example, a non-Pressure mode with
                            ' tunnel No reads PressurePREMinVentLowAlarm.
                            If (m_objProgramConfigData.VentMode = VentMode.Pressure) Then
                                If (m_objProgramConfigData.TunnelVentilation = YES_NO.Yes) Then
                                    strValue = m_objOverview_Screen.PressureSTDTunnelLowAlarm
                                Else
                                    strValue = m_objOverview_Screen.PressureSTDMinVentLowAlarm
                                End If
                            Else
                                If (m_objProgramConfigData.TunnelVentilation = YES_NO.Yes) Then
                                    strValue = m_objOverview_Screen.PressurePRETunnelLowAlarm
                                Else
                                    strValue = m_objOverview_Screen.PressurePREMinVentLowAlarm
                                End If
                            End If


                        Case DashboardHouseFields.PressureHighAlarm
                            ' The high alarm is chosen by the same two settings as the low alarm
                            ' above.
                            If (m_objProgramConfigData.VentMode = VentMode.Pressure) Then
                                If (m_objProgramConfigData.TunnelVentilation = YES_NO.Yes) Then
                                    strValue = m_objOverview_Screen.PressureSTDTunnelHighAlarm
                                Else
                                    strValue = m_objOverview_Screen.PressureSTDMinVentHighAlarm
                                End If
                            Else
                                If (m_objProgramConfigData.TunnelVentilation = YES_NO.Yes) Then
                                    strValue = m_objOverview_Screen.PressurePRETunnelHighAlarm
                                Else
                                    strValue = m_objOverview_Screen.PressurePREMinVentHighAlarm
                                End If
                            End If

                        Case DashboardHouseFields.InitialBirds

                            strValue = m_objOverview_Screen.InitialBirds

                        Case DashboardHouseFields.BirdInventory
                            ' Inventory is written into the row by the helper, not through
                            ' strValue.
                            DashboardFillBirdsInventory(dataRow, DashboardUnits)

                        Case DashboardHouseFields.BirdLivability
                            strValue = m_objOverview_Screen.BirdsLivability

                        ' BirdsPlaced has an empty case, so it stays DBNull without reaching the
                        ' Case Else log.
                        Case DashboardHouseFields.BirdsPlaced

                        Case DashboardHouseFields.GrowthDay
                            strValue = m_intGrowthDay

                        Case DashboardHouseFields.TotalSilo

                            strValue = m_objOverview_Screen.Silo_Current_Total

                        Case DashboardHouseFields.CFM

                            strValue = m_objOverview_Screen.CurrentLevelCFM

                        Case DashboardHouseFields.CFMPercentage

                            strValue = m_objOverview_Screen.CFMPercentage

                        Case DashboardHouseFields.CycleStatus

                            strValue = m_objOverview_Screen.CycleStatus
                        Case Else
                            ' The mapping gap is logged and the cell stays DBNull. The loop goes
                            ' on to the next column.
                            Utilities.WriteLoggerFile("cControler_PlatinumPro", "FillOverviewInfoInRow", m_intControllerNumber, 0, String.Format("[WEB] Controller is missing case for dashboard field '{0}'.", strColumn))
                    End Select

                    ' Empty results are not written, so the cell stays DBNull. A numeric zero
                    ' converts to "0" and is written.
                    If (String.IsNullOrEmpty(strValue) = False) Then

                        dataRow(strColumn) = strValue
                    End If

                End If

            Catch ex As Exception
                ' Failures are caught per column, so one bad field or parse error does not stop
                ' the remaining columns.
                Utilities.WriteErrorToFile("cControl_PlatinumPro", "FillOverviewInfoInRow", m_intControllerNumber, 0, "Could not update overview row: " + ex.ToString)
            End Try

        Next


        Dim dtAlarms As New datagridTable
        ' The controller memory version decides where alarms come from: version 13 and up reads a
        ' timestamped table, while older versions read alarm codes only.
        If (CtrlMemoryVersion >= 13) Then
            ' dtAlarms is filled by GetFullTableByClassType, and its rows are read only when the
            ' returned object casts to a non-Nothing ActiveAlarm.
            If (CType(GetFullTableByClassType(GetType(PlatinumPro.ActiveAlarm), dtAlarms, True, False), PlatinumPro.ActiveAlarm) IsNot Nothing) Then
                For Each drAlarm As DataRow In dtAlarms.TheDataTable.Rows
                    ' Each row supplies the day, a time string parsed with TimeSpan.Parse (for
                    ' example "14:30:00") and the message. This block is outside the per-column
                    ' Try, so an exception here leaves the method.
                    Dim objAlarm As New clsAlarm(m_intControllerNumber, drAlarm("ActiveAlarm_Day"), New TimeSpan?(TimeSpan.Parse(drAlarm("ActiveAlarm_Time"))), True, drAlarm("ActiveAlarm_Message"))
                    Alarms.Add(objAlarm)
                Next
            End If
        Else
            ' The older path gets only alarm codes, so each alarm is built with day -1 and a zero
            ' time of day.
            Dim NetAlarms As New cNetAlarm
            If (ReadAlarmFromController(NetAlarms)) Then
                ' Indexes run from 0 to AlarmCount - 1. A count of zero adds nothing.
                For SpecificAlarm As Integer = 0 To NetAlarms.AlarmCount - 1

                    ' The text shown for the alarm is looked up from its code through
                    ' GetAlarmMessage.
                    Dim AlarmMessage As Object = Utilities.GetAlarmMessage(NetAlarms.AlarmCode(SpecificAlarm), False)

                    Dim objAlarm As New clsAlarm(m_intControllerNumber, -1, New TimeSpan(0, 0, 0, 0), True, AlarmMessage)
                    Alarms.Add(objAlarm)
                Next
            End If
        End If



    End Sub

#End Region


End Class
