' Fits the SystemParameters metadata table (MetadataTable) to the controller's configuration and
' builds a small secondary table of wind-speed display formats. PrepareMDT works on rows found by
' FieldName. It removes rows made irrelevant by the vent mode, memory version, table versions,
' heat mode, controller type, level control and installed sensors. It also rewrites option lists
' in LangKey, MobileLangKey and ListOfValues to match the devices actually connected. Option lists
' follow a "<ListOfValues>" marker in LangKey as colon-separated keys, while ListOfValues holds
' "key:value;" pairs. Both methods log any exception and return False instead of throwing.
Imports System.Text
Partial Public Class SystemParameters
    Inherits cPlatinumProTable



    'Assist with default program

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional _isWeb As Boolean = False) As Boolean
        ' These four fan-row locals are used only in the pressure-mode branch, which replaces two
        ' rows in place.
        Dim FanNewDataRow As DataRow
        Dim FanPressureDataRow As DataRow
        Dim FanNewIndex As Integer
        Dim FanPressureIndex As Integer
        Dim lstRowWaterOnDemand As DataRow
        Dim ListOfFanString As String
        ' Filled only when MemoryVersion >= 18, and read only under the same test, so older memory
        ' versions never touch the ammonia row.
        Dim strDescriptionAmmonia As Object

        Try
            ' Kept on the instance and passed to the natural program's own PrepareMDT at the end,
            ' so both tables are prepared for the same target.
            IsWeb = _isWeb
            ' Only the ventilation-levels and pressure modes get mode-specific work; any other
            ' vent mode goes straight to the water-on-demand step and the shared steps after it.
            If m_objProgramSetup.VentMode = DalnoMex.VentMode.VENTILATION_LEVELS_MODE Then

                'Varmeheat mode - On-Off/ Linear
                If MemoryVersion < 11 Then  'for Varmeheat mode - On-Off/ Linear/ Proportional
                    ' Before memory version 11 the newer Linear/Proportional and curtain rows do
                    ' not apply, so they go; the response-time row goes only in table version 1.
                    If Table_Version = 1 Then
                        RemoveRowMDTByFieldName("SysPar_VarHeat_ResponseTime")
                    End If
                    'FloorHeatCurtsType
                    RemoveRowMDTByFieldName("SysPar_Curts_FromTime")
                    RemoveRowMDTByFieldName("SysPar_Curts_ToTime")
                    RemoveRowMDTByFieldName("SysPar_Curts_Prox2_Edge")
                    RemoveRowMDTByFieldName("SysPar_Curts_Close_Below_Out_Temp")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Linear_LowOutputTemperatureDiff")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Linear_HighOutputTemperatureDiff")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Proportional_DiffAboveHeat")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Proportional_DiffBelowHeat")

                Else
                    ' From memory version 11 the older generic diff rows and the heat-mode row
                    ' give way to mode-specific rows, chosen below by m_enumHeatMode.
                    RemoveRowMDTByFieldName("SysPar_VarHeat_LowOutputTemperatureDiff")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_HighOutputTemperatureDiff")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_HeatMode")

                    ' On-Off and Linear keep the linear diffs and drop the proportional diffs and
                    ' response time; Proportional keeps those and drops the linear diffs.
                    If m_enumHeatMode = DalnoMex.VarHeatMode.ONOFF_MODE Or m_enumHeatMode = DalnoMex.VarHeatMode.LINEAR_MODE Then
                        'For On-Off code is not relevant 
                        RemoveRowMDTByFieldName("SysPar_VarHeat_ResponseTime")
                        RemoveRowMDTByFieldName("SysPar_VarHeat_Proportional_DiffAboveHeat")
                        RemoveRowMDTByFieldName("SysPar_VarHeat_Proportional_DiffBelowHeat")
                        ' Tropical and EnviPro also lose the floor-heat response time, but only in
                        ' the On-Off/Linear case.
                        If m_enumPlatinumType = DalnoMex.PlatinumType.Tropical Or m_enumPlatinumType = DalnoMex.PlatinumType.EnviPro Then
                            RemoveRowMDTByFieldName("SysPar_VarFloorHeat_ResponseTime")
                        End If
                    Else 'For Proportional
                        RemoveRowMDTByFieldName("SysPar_VarHeat_Linear_LowOutputTemperatureDiff")
                        RemoveRowMDTByFieldName("SysPar_VarHeat_Linear_HighOutputTemperatureDiff")
                    End If

                    ' For the listed controller types, third and fourth curtain day/level rows
                    ' exist only from memory version 26; any other type keeps them whatever its
                    ' version.
                    Select Case m_enumPlatinumType
                        Case DalnoMex.PlatinumType.Compact_Fans, _
                             DalnoMex.PlatinumType.Compact_Windows, _
                             DalnoMex.PlatinumType.Compact_Nested_Loop, _
                             DalnoMex.PlatinumType.Evolution_Fans, _
                             DalnoMex.PlatinumType.Evolution_Windows, _
                             DalnoMex.PlatinumType.Evolution_Nested_Loop, _
                             DalnoMex.PlatinumType.Tropical, _
                             DalnoMex.PlatinumType.Premium_Windows, _
                             DalnoMex.PlatinumType.Supreme_Nested_Loop
                            If m_intMemoryVersion < 26 Then
                                RemoveRowMDTByFieldName("SysPar_Curts_ThirdDay")
                                RemoveRowMDTByFieldName("SysPar_Curts_ThirdLevel")
                                RemoveRowMDTByFieldName("SysPar_Curts_ForthDay")
                                RemoveRowMDTByFieldName("SysPar_Curts_ForthLevel")
                            End If

                    End Select


                End If


                ' When RadLowSet is 0, all 23 per-stage diff rows (Rad_Diff_2 to Rad_Diff_24) are
                ' removed; Rad_Diff_1 is never touched here.
                If m_objSys_RadiantHeaters.RadLowSet = 0 Then  'Is Traditional 1-stage code not relevant 
                    RemoveRowMDTByFieldName("Rad_Diff_2")
                    RemoveRowMDTByFieldName("Rad_Diff_3")
                    RemoveRowMDTByFieldName("Rad_Diff_4")
                    RemoveRowMDTByFieldName("Rad_Diff_5")
                    RemoveRowMDTByFieldName("Rad_Diff_6")
                    RemoveRowMDTByFieldName("Rad_Diff_7")
                    RemoveRowMDTByFieldName("Rad_Diff_8")
                    RemoveRowMDTByFieldName("Rad_Diff_9")
                    RemoveRowMDTByFieldName("Rad_Diff_10")
                    RemoveRowMDTByFieldName("Rad_Diff_11")
                    RemoveRowMDTByFieldName("Rad_Diff_12")
                    RemoveRowMDTByFieldName("Rad_Diff_13")
                    RemoveRowMDTByFieldName("Rad_Diff_14")
                    RemoveRowMDTByFieldName("Rad_Diff_15")
                    RemoveRowMDTByFieldName("Rad_Diff_16")
                    RemoveRowMDTByFieldName("Rad_Diff_17")
                    RemoveRowMDTByFieldName("Rad_Diff_18")
                    RemoveRowMDTByFieldName("Rad_Diff_19")
                    RemoveRowMDTByFieldName("Rad_Diff_20")
                    RemoveRowMDTByFieldName("Rad_Diff_21")
                    RemoveRowMDTByFieldName("Rad_Diff_22")
                    RemoveRowMDTByFieldName("Rad_Diff_23")
                    RemoveRowMDTByFieldName("Rad_Diff_24")
                End If


                ' Table version 1 has no treatment rows; from version 2 the treatment option lists
                ' are rebuilt from the fans actually connected.
                If Table_Version < 2 Then
                    RemoveRowMDTByFieldName("SysPar_Hum_Treatment")
                    RemoveRowMDTByFieldName("SysPar_CO2_Treatment")

                Else
                    ' Select filters on FieldName and FirstOrDefault gives Nothing when no row
                    ' matches. The CO2 and humidity rows are read just below, so a missing row
                    ' ends in the catch block.
                    Dim dataRowCOP2 As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "SysPar_CO2_Treatment")).FirstOrDefault()
                    Dim dataRowHum As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "SysPar_Hum_Treatment")).FirstOrDefault()
                    Dim dataRowAmmonia As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "SysPar_AmmoniaTreatment_Treatment")).FirstOrDefault()

                    ' Two parallel builders: ListOfOptionsBuilder makes "key:value;" pairs for
                    ' ListOfValues, and ListOfLangKeysBuilder makes the colon-separated keys that
                    ' follow the "<ListOfValues>" marker in LangKey.
                    Dim ListOfOptionsBuilder As New StringBuilder()
                    Dim ListOfLangKeysBuilder As New StringBuilder()
                    ListOfLangKeysBuilder.AppendFormat("<ListOfValues>")
                    ' None (0) and Level (1) are always offered; fan groups take the next values 2
                    ' and 3.
                    ListOfOptionsBuilder.AppendFormat("{0}:{1};", "LangKey_NONE", 0)
                    ListOfOptionsBuilder.AppendFormat("{0}:{1};", "LangKey_Level", 1)
                    ListOfLangKeysBuilder.AppendFormat("{0}:{1}", "LangKey_NONE", "LangKey_Level")
                    'Primary Key -Devices
                    Dim numberOfExhFans As Int16 = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", DalnoMex.TypeOfIO.AO)
                    ' Counts analog-output devices in each fan group; only a count above zero adds
                    ' that group as an option.
                    Dim numberOfTunFans As Int16 = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", DalnoMex.TypeOfIO.AO)
                    Dim strDescriptionCOP2 As String = dataRowCOP2("LangKey").ToString()
                    ' Keeps only the description text before the "<ListOfValues>" marker, so the
                    ' rebuilt list can be appended. With no marker, IndexOf gives -1, Substring
                    ' throws, and the method returns False.
                    strDescriptionCOP2 = strDescriptionCOP2.Substring(0, CInt(dataRowCOP2("LangKey").IndexOf("<ListOfValues>")))
                    Dim strDescriptionHum As String = dataRowHum("LangKey").ToString()
                    strDescriptionHum = strDescriptionHum.Substring(0, CInt(dataRowHum("LangKey").IndexOf("<ListOfValues>")))

                    If MemoryVersion >= 18 Then
                        strDescriptionAmmonia = dataRowAmmonia("LangKey").ToString()
                        strDescriptionAmmonia = strDescriptionAmmonia.Substring(0, dataRowAmmonia("LangKey").IndexOf("<ListOfValues>"))
                    End If

                    ' Create primary key for Exhfan
                    If numberOfExhFans > 0 Then
                        ' Exhaust takes value 2 when present, and tunnel then takes 3. With both
                        ' groups the options end up "LangKey_NONE:0;LangKey_Level:1;Exh:2;Tun:3;"
                        ' and the keys
                        ' "<ListOfValues>LangKey_NONE:LangKey_Level:DeviceGroup_ExhaustFan:DeviceGroup_TunnelFan".
                        ListOfOptionsBuilder.AppendFormat("{0}:{1};", "Exh", 2)
                        ListOfLangKeysBuilder.AppendFormat("{0}:{1}", "", "DeviceGroup_ExhaustFan")

                        'Otherwise create for Tunnel
                        If numberOfTunFans > 0 Then
                            ' The empty first argument makes each appended key ":DeviceGroup_...",
                            ' so the separator comes before the new key.
                            ListOfOptionsBuilder.AppendFormat("{0}:{1};", "Tun", 3)
                            ListOfLangKeysBuilder.AppendFormat("{0}:{1}", "", "DeviceGroup_TunnelFan")
                        End If
                    ElseIf numberOfTunFans > 0 Then
                        ' With tunnel fans but no exhaust fans, tunnel takes value 2, so the
                        ' device-number lists below are shifted to match.
                        ListOfOptionsBuilder.AppendFormat("{0}:{1};", "Tun", 2)
                        ListOfLangKeysBuilder.AppendFormat("{0}:{1}", "", "DeviceGroup_TunnelFan")

                        'Remove device that is not existing in installation.
                        Dim dataRowCOP2DeviceNum As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "SysPar_CO2_TreatmentDeviceNum")).FirstOrDefault()
                        Dim listOfValuesString As String = CStr(dataRowCOP2DeviceNum.Item("ListOfValues"))
                        ' Drops everything up to and including the first ";", removing the first
                        ' entry. For example, a value "a:2;b:3" becomes "b:3", and the Replace
                        ' below turns it into "b:2".
                        Dim lastIndexOfStrList As Integer = listOfValuesString.IndexOf(";")
                        listOfValuesString = listOfValuesString.Substring((lastIndexOfStrList + 1), listOfValuesString.Length - lastIndexOfStrList - 1)
                        ' Replaces every "3" character in the remaining text, not just whole
                        ' values, so a maintainer adding entries should keep that in mind.
                        listOfValuesString = listOfValuesString.Replace("3", "2")
                        dataRowCOP2DeviceNum.Item("ListOfValues") = listOfValuesString

                        'Remove device that is not existing in installation.
                        Dim dataRowHumDeviceNum As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "SysPar_Hum_TreatmentDeviceNum")).FirstOrDefault()
                        Dim listOfValuesHumString As String = CStr(dataRowHumDeviceNum.Item("ListOfValues"))
                        Dim lastIndexOfStrListHum As Integer = listOfValuesHumString.IndexOf(";")
                        listOfValuesHumString = listOfValuesHumString.Substring((lastIndexOfStrListHum + 1), listOfValuesHumString.Length - lastIndexOfStrListHum - 1)
                        listOfValuesHumString = listOfValuesHumString.Replace("3", "2")
                        dataRowHumDeviceNum.Item("ListOfValues") = listOfValuesHumString

                        ' The ammonia rows exist only from memory version 18, so their device list
                        ' and options are touched only then.
                        If MemoryVersion >= 18 Then
                            'Remove device that is not existing in installation.
                            Dim dataRowAmmoniaDeviceNum As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "SysPar_AmmoniaTreatment_TreatmentDeviceNum")).FirstOrDefault()
                            Dim listOfValuesString2 As String = CStr(dataRowAmmoniaDeviceNum.Item("ListOfValues"))
                            Dim lastIndexOfStrList2 As Integer = listOfValuesString2.IndexOf(";")
                            listOfValuesString2 = listOfValuesString2.Substring((lastIndexOfStrList2 + 1), listOfValuesString2.Length - lastIndexOfStrList2 - 1)
                            listOfValuesString2 = listOfValuesString2.Replace("3", "2")
                            dataRowAmmoniaDeviceNum.Item("ListOfValues") = listOfValuesString2

                            strDescriptionAmmonia = dataRowAmmonia("LangKey").ToString()
                            strDescriptionAmmonia = strDescriptionAmmonia.Substring(0, dataRowAmmonia("LangKey").IndexOf("<ListOfValues>"))
                            ' These ammonia values still carry the trailing ";"; the MemoryVersion
                            ' >= 18 step below overwrites them after trimming, so the final rows
                            ' match CO2 and humidity.
                            dataRowAmmonia("ListOfValues") = ListOfOptionsBuilder.ToString()
                            dataRowAmmonia("LangKey") = strDescriptionAmmonia + ListOfLangKeysBuilder.ToString()
                            dataRowAmmonia("MobileLangKey") = strDescriptionAmmonia + ListOfLangKeysBuilder.ToString()
                        End If
                    End If

                    ' Removes the trailing ";" left by the last pair. The key builder needs no
                    ' trim because each key adds its separator before itself. With no fans the
                    ' result is "LangKey_NONE:0;LangKey_Level:1".
                    ListOfOptionsBuilder = ListOfOptionsBuilder.Remove(ListOfOptionsBuilder.Length - 1, 1)
                    ' CO2 and humidity get the same options and keys, each kept with its own
                    ' description text.
                    dataRowCOP2("ListOfValues") = ListOfOptionsBuilder.ToString()
                    dataRowCOP2("LangKey") = strDescriptionCOP2 & ListOfLangKeysBuilder.ToString()
                    dataRowCOP2("MobileLangKey") = strDescriptionCOP2 & ListOfLangKeysBuilder.ToString()
                    dataRowHum("ListOfValues") = ListOfOptionsBuilder.ToString()
                    dataRowHum("LangKey") = strDescriptionHum & ListOfLangKeysBuilder.ToString()
                    dataRowHum("MobileLangKey") = strDescriptionHum & ListOfLangKeysBuilder.ToString()

                    If MemoryVersion >= 18 Then
                        dataRowAmmonia("ListOfValues") = ListOfOptionsBuilder.ToString()
                        dataRowAmmonia("LangKey") = strDescriptionAmmonia + ListOfLangKeysBuilder.ToString()
                        dataRowAmmonia("MobileLangKey") = strDescriptionAmmonia + ListOfLangKeysBuilder.ToString()
                    End If


                End If

                ' Neither min/max control: both the by-weight rows and the soft-min rows go.
                ' Set-point base keeps the by-weight rows but drops soft-min. By-weight drops the
                ' by-weight set-point rows but keeps soft-min.
                If m_objProgramSetup.LevelControl <> DalnoMex.LevelControl.MINMAX_SET_POINT_BASE AndAlso m_objProgramSetup.LevelControl <> DalnoMex.LevelControl.MINMAX_BY_WEIGHT Then

                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointWarm")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointCold")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointAirChange")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointCycleTime")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointOnTime")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointOffTime")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightAirChangeByHumidity")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightAirPerWeight")
                    ' The Med set-point row exists only from memory version 24, so it is removed
                    ' only there.
                    If MemoryVersion >= 24 Then
                        Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointMed")
                    End If
                    Me.RemoveRowMDTByFieldName("Sys_SoftMin_DiffBelowHeat")
                    Me.RemoveRowMDTByFieldName("Sys_SoftMin_TempChoice")

                ElseIf m_objProgramSetup.LevelControl = DalnoMex.LevelControl.MINMAX_SET_POINT_BASE Then 'if then there is no soft min
                    ' Set-point base keeps every by-weight row and drops only the soft-min pair.
                    Me.RemoveRowMDTByFieldName("Sys_SoftMin_DiffBelowHeat")
                    Me.RemoveRowMDTByFieldName("Sys_SoftMin_TempChoice")

                ElseIf m_objProgramSetup.LevelControl = DalnoMex.LevelControl.MINMAX_BY_WEIGHT Then
                    ' By-weight keeps the soft-min rows and removes the same by-weight set of nine
                    ' rows (eight before memory version 24) as the first branch.
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointWarm")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointCold")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointAirChange")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointCycleTime")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointOnTime")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointOffTime")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightAirChangeByHumidity")
                    Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightAirPerWeight")
                    If MemoryVersion >= 24 Then
                        Me.RemoveRowMDTByFieldName("SysPar_MinMaxLevelByWeightSetPointMed")
                    End If
                End If
                ' Wind-chill and RH-effect rows belong to ventilation-levels table version 2 and
                ' up.
                If m_objSys_VentilationLevels.Table_Version < 2 Then
                    RemoveRowMDTByFieldName("SysPar_VentLvls_EnableWindChill")
                    RemoveRowMDTByFieldName("SysPar_VentLvls_WindChillLimit")
                    RemoveRowMDTByFieldName("SysPar_VentLvls_RHEffect")
                End If

                ' Light-band rows go only when memory version 27+ meets a missing lux sensor;
                ' below version 27 they are left as they are.
                If MemoryVersion >= 27 And Not SensorLuxExist Then
                    RemoveRowMDTByFieldName("SysPar_Light_LightBandLux")
                    RemoveRowMDTByFieldName("SysPar_Light_IncreaseIntervalTime")
                    RemoveRowMDTByFieldName("SysPar_Light_DecreaseIntervalTime")
                End If

                ' Each cool-pad table version keeps a different number of operation-level rows:
                ' version 1 drops levels 2 to 6, version 2 drops 5 and 6, and version 3 drops
                ' none.
                Select Case m_objSys_CoolPad.Table_Version
                    Case 1
                        RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper2")
                        RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper3")
                        RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper4")
                        RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper5")
                        RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper6")
                    Case 2
                        RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper5")
                        RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper6")

                    Case 4
                        ' In version 4, CoolRamping 0 drops the ramping rows; any other value
                        ' drops the non-ramping temperature and humidity bands.
                        Select Case m_objProgramSetup.CoolRamping
                            Case 0
                                RemoveRowMDTByFieldName("SysPar_CoolPadRamping_FromTime")
                                RemoveRowMDTByFieldName("SysPar_CoolPadRamping_TillTime")
                                RemoveRowMDTByFieldName("SysPar_CoolPadRamping_TempRange")
                                RemoveRowMDTByFieldName("SysPar_CoolPadRamping_HumidityStop")
                                RemoveRowMDTByFieldName("SysPar_CoolPadRamping_HumBand")
                            Case Else
                                RemoveRowMDTByFieldName("SysPar_CoolPad_TempBand")
                                RemoveRowMDTByFieldName("SysPar_CoolPad_HumBand")
                        End Select
                End Select

            ElseIf m_objProgramSetup.VentMode = DalnoMex.VentMode.PRESSURE_MODE Then
                ' Both fan rows are replaced by edited copies placed at the same positions, not
                ' edited in place.
                FanNewDataRow = MetadataTable.Select(String.Format("{0}='{1}'", "FieldName", "SysPar_Att_StopFanNew")).FirstOrDefault() 'Must
                FanPressureDataRow = MetadataTable.Select(String.Format("{0}='{1}'", "FieldName", "SysPar_SP_SecondPressureFan")).FirstOrDefault() 'Must
                ' Positions are taken once, before any insert or remove; the order of the steps
                ' below keeps both valid.
                FanNewIndex = MetadataTable.Rows.IndexOf(FanNewDataRow)
                FanPressureIndex = MetadataTable.Rows.IndexOf(FanPressureDataRow)
                Dim oldFanNewDataRow As DataRow = MetadataTable.NewRow()
                Dim oldFanPressureDataRow As DataRow = MetadataTable.NewRow()

                ' The cloned ItemArray gives each new row every column of the original; only
                ' LangKey is changed before the swap.
                oldFanNewDataRow.ItemArray = CType(MetadataTable.Rows(FanNewIndex).ItemArray.Clone(), Object())
                oldFanPressureDataRow.ItemArray = CType(MetadataTable.Rows(FanPressureIndex).ItemArray.Clone(), Object())
                Dim str As String = CStr(oldFanNewDataRow("LangKey"))
                ' With more than one entry in m_listFans a fan list is built; otherwise only None
                ' is offered.
                If m_listFans.Count > 1 Then
                    ListOfFanString = "<ListOfValues>LangKey_NONE" & ":"
                    For Each fanNumber As Integer In m_listFans

                        ' The none entry is skipped so it is not listed twice, since LangKey_NONE
                        ' already starts the list.
                        If fanNumber = m_objDevicesGroupsManager.NONE_DEVICE_ID Then
                            Continue For
                        End If
                        ' The shown number is the device number within its group, not the id
                        ' stored in m_listFans.
                        Dim fanId As Integer = m_objDevicesGroupsManager.DeviceNumber(fanNumber)

                        ' Only tunnel and exhaust fans are listed; fans of any other group are
                        ' skipped silently.
                        Select Case m_objDevicesGroupsManager.GroupKeyName(CUInt(fanNumber))
                            Case "TunnelFan"
                                ' For a tunnel fan with device number 1, this appends
                                ' "LangKey_ParametersOnly_2||$DeviceGroup_TunnelFan||1:".
                                ListOfFanString += (String.Format("LangKey_ParametersOnly_2{0}$DeviceGroup_TunnelFan{1}{2}", "||", "||", fanId) + ":")
                            Case "ExhaustFan"
                                ListOfFanString += (String.Format("LangKey_ParametersOnly_2{0}$DeviceGroup_ExhaustFan{1}{2}", "||", "||", fanId) + ":")
                        End Select
                    Next
                    ' Cuts the last ":". With two fans the result is
                    ' "<ListOfValues>LangKey_NONE:...TunnelFan||1:...ExhaustFan||2". If every
                    ' entry was skipped, it becomes "<ListOfValues>LangKey_NONE".
                    ListOfFanString = ListOfFanString.Substring(0, ListOfFanString.LastIndexOf(":"))
                    ' Each row is built from its own LangKey, so each keeps its own
                    ' description text.
                    oldFanNewDataRow("LangKey") = str.Replace("<ListOfValues>", ListOfFanString)
                    ' Replace puts the new list right after the description, and any text that
                    ' followed the marker stays after the new list.
                    oldFanPressureDataRow("LangKey") = CStr(oldFanPressureDataRow("LangKey")).Replace("<ListOfValues>", ListOfFanString)
                Else
                    str.Replace("<ListOfValues>", "<ListOfValues>LangKey_NONE")
                    ' One fan or fewer offers only the None key in both rows.
                    oldFanNewDataRow("LangKey") = str.Replace("<ListOfValues>", "<ListOfValues>LangKey_NONE")
                    oldFanPressureDataRow("LangKey") = CStr(oldFanPressureDataRow("LangKey")).Replace("<ListOfValues>", "<ListOfValues>LangKey_NONE")
                End If
                'Insert new rows 
                MetadataTable.Rows.InsertAt(oldFanNewDataRow, FanNewIndex + 1)
                ' The copy was inserted just after the original, so removing the original leaves
                ' the copy at FanNewIndex. Rows after it end where they were, which keeps
                ' FanPressureIndex correct for the second swap.
                MetadataTable.Rows.RemoveAt(FanNewIndex)
                MetadataTable.Rows.InsertAt(oldFanPressureDataRow, FanPressureIndex + 1)
                MetadataTable.Rows.RemoveAt(FanPressureIndex)
            End If

            ' Water-on-demand options are rebuilt in every vent mode except on these four
            ' controller types.
            If m_enumPlatinumType <> DalnoMex.PlatinumType.Compact_Nested_Loop AndAlso m_enumPlatinumType <> DalnoMex.PlatinumType.Dynamic_Tunnel AndAlso m_enumPlatinumType <> DalnoMex.PlatinumType.Tropical AndAlso m_enumPlatinumType <> DalnoMex.PlatinumType.EnviPro Then
                ' The row must exist on the other types; a missing row or marker ends in the catch
                ' block.
                lstRowWaterOnDemand = MetadataTable.Select(String.Format("{0}='{1}'", "FieldName", "SysPar_WaterOnDemand_DeviceId")).FirstOrDefault()
                Dim description As String = lstRowWaterOnDemand("LangKey").ToString()
                description = description.Substring(0, CInt(lstRowWaterOnDemand("LangKey").IndexOf("<ListOfValues>")))

                Dim ListOfOptionsBuilder As New StringBuilder()
                ' Only LangKey and MobileLangKey are rebuilt; the row's ListOfValues column is
                ' left as it is.
                ListOfOptionsBuilder.AppendFormat("{0}{1}", "<ListOfValues>", "LangKey_NONE")
                ' Starts at index 1, so m_listWOD(0) never becomes an option. With three entries
                ' whose devices are numbered 1 and 2, the list is
                ' "<ListOfValues>LangKey_NONE:PP_WaterOnDemand_1:PP_WaterOnDemand_2".
                For i As Integer = 1 To m_listWOD.Count - 1
                    Dim optionListOfOptionsBuilder As String = "PP_WaterOnDemand_"
                    optionListOfOptionsBuilder = optionListOfOptionsBuilder + m_objDevicesGroupsManager.DeviceNumber(m_listWOD(i)).ToString()
                    ListOfOptionsBuilder.AppendFormat("{0}{1}", ":", optionListOfOptionsBuilder)
                Next

                ' Description first, then the marker and keys, the same layout the treatment rows
                ' use.
                lstRowWaterOnDemand.Item("LangKey") = description & ListOfOptionsBuilder.ToString()
                lstRowWaterOnDemand.Item("MobileLangKey") = description & ListOfOptionsBuilder.ToString()
            End If
            ' Runs after this table's own edits and passes the same language and IsWeb flag.
            m_objSys_NaturalProgram.PrepareMDT(SelectedLanguage, IsWeb)
            ' Runs in every vent mode, so pressure mode gets the same cool-pad trimming as
            ' ventilation-levels mode.
            Select Case m_objSys_CoolPad.Table_Version
                Case 1
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper2")
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper3")
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper4")
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper5")
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper6")
                Case 2
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper5")
                    RemoveRowMDTByFieldName("SysPar_CoolPad_MinLvlEnableOper6")

                Case 4
                    Select Case m_objProgramSetup.CoolRamping
                        Case 0
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_FromTime")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_TillTime")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_TempRange")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_HumidityStop")
                            RemoveRowMDTByFieldName("SysPar_CoolPadRamping_HumBand")
                        Case Else
                            ' Unlike the ventilation-levels branch, version 4 with ramping on
                            ' removes only HumBand here, so SysPar_CoolPad_TempBand stays in other
                            ' vent modes.
                            RemoveRowMDTByFieldName("SysPar_CoolPad_HumBand")
                    End Select
            End Select
            ' True only when every step finished without an exception.
            Return True

        Catch ex As Exception
            ' Only the message is logged. Rows removed or rewritten before the failure stay
            ' changed, so the table may be only partly prepared when False is returned.
            DalnoMex.Utilities.WriteErrorToFile("SystemParameters", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds the secondary table of number formats for the five wind-speed fields, based on the
    ''' speed unit.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            ' Cleared first so repeated calls do not stack duplicate rows.
            CleanSecondaryMDTTable()
            ' Meters per second use .NET format "N0" (no decimals, e.g. 3.46 shows as 3), and any
            ' other unit uses "N1" (e.g. 3.5).
            If speed_unit = DalnoMex.SpeedUnits.MetersPerSecond Then
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_NaturalEnt_DisableStirFanWSpeed", "N0", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_LowWindSpeed", "N0", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_HighWindSpeed", "N0", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_LowWindSpeedRain", "N0", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_HighWindSpeedRain", "N0", False)
            Else
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_NaturalEnt_DisableStirFanWSpeed", "N1", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_LowWindSpeed", "N1", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_HighWindSpeed", "N1", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_LowWindSpeedRain", "N1", False)
                AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, String.Empty, "SysPar_WindRain_HighWindSpeedRain", "N1", False)
            End If
            ' Unlike PrepareMDT, the catch block below logs the full exception text with the
            ' controller id and table command id.
            Return True
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("Sys_NaturalProgram", "PrepareSecondaryMDT", CByte(m_intControllerID), m_intTableCommandID, ex.ToString())
            Return False
        End Try
    End Function

End Class
