' Works out, for a PlatinumPro controller, which device groups and menus apply, and loads the
' password, history-view and overview data that the UI shows. Most decisions ask
' m_objDevicesGroupsManager whether at least one digital output is connected in a named device
' group, sometimes limited to one card kind. Several results are stored in shared fields rather
' than returned, for example the vent-and-curtain flag and message, the password slots, the
' history item list and the growth day, and other code reads them later. Table objects follow a
' fixed call order: construct, InitializeTable with m_objTablesPreferencesInitiator, ReadData with
' m_intControllerNumber, then use the values read.
Imports DalnoMex.Utilities
Imports DalnoMex
Imports System.Xml
Imports System.Xml.Linq
Imports DalnoMex.DeviceEnums
Imports PlatinumPro

Partial Friend Class cControl_PlatinumPro
    Inherits BasePlatinumController


    ''' <summary>
    ''' Returns Read_NoUpdateDefaultMsgValue as soon as one of the groups tied to the requested
    ''' relay group has a connected digital output. Otherwise, including for any relay group with no
    ''' Case here, control reaches the end and returns Read_NoUpdateRemoveMsg. OrElse stops at the
    ''' first connected group, so the later groups in a chain are not queried.
    ''' </summary>
    Protected Overrides Function CheckRelayGroupExisiting(ByVal Relay_Group As RelayGruop) As RelayGroupExistingStatus
        Select Case Relay_Group
            Case RelayGruop.FEEDER_MOTOR
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowClose", TypeOfIO.Output_Digital) OrElse
                    m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeederWindowOpen", TypeOfIO.Output_Digital) OrElse
                    m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineDown", TypeOfIO.Output_Digital) OrElse
                    m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("FeedLineUp", TypeOfIO.Output_Digital) OrElse
                    m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineDown", TypeOfIO.Output_Digital) OrElse
                    m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("DrinkLineUp", TypeOfIO.Output_Digital) Then
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If

            Case RelayGruop.NIGHT_LIGHT
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Light", TypeOfIO.Output_Digital) OrElse
                    m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("LightDimmer", TypeOfIO.Output_Digital) Then
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If

            Case RelayGruop.POWER_RELAY
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.Output_Digital) OrElse
                    m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.Output_Digital) Then
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If

            ' zMotor and zVariableSpeed test the same fan groups as POWER_RELAY, but count only
            ' devices on one card kind. Here that is the 4-in/4-out digital card, and for
            ' zVariableSpeed it is the universal analog output card.
            Case RelayGruop.zMotor
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.Output_Digital, CARD_KIND.DIGITAL_CARD_4_IN_4_OUT) OrElse
                    m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.Output_Digital, CARD_KIND.DIGITAL_CARD_4_IN_4_OUT) Then
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If

            Case RelayGruop.zVariableSpeed
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("TunnelFan", TypeOfIO.Output_Digital, CARD_KIND.UNIV_ANALOG_OUT) OrElse
                    m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("ExhaustFan", TypeOfIO.Output_Digital, CARD_KIND.UNIV_ANALOG_OUT) Then
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If

            Case RelayGruop.STIR_FAN
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("StirFan", TypeOfIO.Output_Digital) Then
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If

            ' Calls itself for STIR_FAN. If any stir fan exists, the variable-speed entry is kept
            ' at once. Only when no stir fan is connected does the VariableStirFan group decide
            ' between keeping and removing it.
            Case RelayGruop.VARIABLE_SPEED_StirFan
                If CheckRelayGroupExisiting(RelayGruop.STIR_FAN) = RelayGroupExistingStatus.Read_NoUpdateRemoveMsg Then
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("VariableStirFan", TypeOfIO.Output_Digital) Then
                        Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                    Else
                        Return RelayGroupExistingStatus.Read_NoUpdateRemoveMsg
                    End If
                Else
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If

            ' Uses the same pattern as the stir fan case, with POWER_RELAY (tunnel or exhaust
            ' fans) as the gate. The VariableSpeedFan group is checked only when neither fan group
            ' has a connected output.
            Case RelayGruop.VARIABLE_SPEED_Fan
                If CheckRelayGroupExisiting(RelayGruop.POWER_RELAY) = RelayGroupExistingStatus.Read_NoUpdateRemoveMsg Then
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("VariableSpeedFan", TypeOfIO.Output_Digital) Then
                        Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                    Else
                        Return RelayGroupExistingStatus.Read_NoUpdateRemoveMsg
                    End If
                Else
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If

            ' Humidity menus are kept when any of the Water, Feed or Auger groups has a connected
            ' output, checked in that order. The loop returns on the first match.
            Case RelayGruop.CONTROLLER_HUMIDITY_MENUS
                Dim arrGroupText As String() = New String() {"Water", "Feed", "Auger"}
                For index As Integer = 0 To 2
                    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(arrGroupText(index), TypeOfIO.Output_Digital) Then
                        Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                    End If
                Next

            Case RelayGruop.VARIABLE_SPEED_Motor
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("VariableSpeedFan", TypeOfIO.Output_Digital) Then
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If

            Case RelayGruop.WATER_ON_DEAMND
                ' Checks two group names, each on its own card kind: WaterOnDemand on the
                ' universal 8-in/8-out card and WOD on the 4-in/4-out card. Because the operator
                ' is Or rather than OrElse, both queries always run.
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.Output_Digital, CARD_KIND.UNIV_DIGITAL_8_IN_8_OUT) Or
                  m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Output_Digital, CARD_KIND.DIGITAL_CARD_4_IN_4_OUT) Then
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If

            Case RelayGruop.PLUKER_DISABLE
                If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("NestOpen", TypeOfIO.Output_Digital, CARD_KIND.UNIV_DIGITAL_8_IN_8_OUT) Then
                    Return RelayGroupExistingStatus.Read_NoUpdateDefaultMsgValue
                End If
        End Select
        ' Reached when the matching case found no connected group, or when the relay group has no
        ' case.
        Return RelayGroupExistingStatus.Read_NoUpdateRemoveMsg
    End Function


    ''' <summary>
    ''' Decides whether the vent-and-curtain level table may open, and picks the language key
    ''' explaining why when it may not. It first builds the candidate group names from the program
    ''' configuration and controller type. It then opens the table if any candidate group has a
    ''' connected output. The flag is cleared first, so a failed run never leaves it true from an
    ''' earlier call.
    ''' </summary>
    Protected Overrides Sub VentAndCurtainsLevelBL()
        m_boolVentAndCurtainTableCanOpen = False

        Dim m_listVentAndCurtainsDevices As New List(Of String)
        Dim boolTunnelInlerPresent As Boolean = False

        ' With minimum ventilation, two groups are added. With tunnel ventilation, one is added,
        ' and either curtain kind of natural ventilation adds one more. The list length is later
        ' used to choose the message.
        If m_objProgramConfigData.MinimumVentilation = YES_NO.YES Then m_listVentAndCurtainsDevices.AddRange(New String() {"InletOpen", "AtticOpen"})
        If m_objProgramConfigData.TunnelVentilation = YES_NO.YES Then m_listVentAndCurtainsDevices.AddRange(New String() {"TunnelOpen"})
        If m_objProgramConfigData.NaturalVentilation = NaturalVent.TUNNEL_CURTAIN OrElse m_objProgramConfigData.NaturalVentilation = NaturalVent.INLET_CURTAIN Then m_listVentAndCurtainsDevices.AddRange(New String() {"CurtainOpen"})

        If m_enumControllerType = DalnoMex.ControllerType.CHICKEN_LAYERS_CONTROLLER Or m_enumControllerType = DalnoMex.ControllerType.DIFFCON_2000 Then m_listVentAndCurtainsDevices.Add("ZoneInletOpen")

        ' No earlier line adds TunnelCurtainOpen, so this branch runs whenever the side vent
        ' selection is SV_WITH_TUNNEL_CURTAIN. boolTunnelInlerPresent records that the list
        ' includes it.
        If m_objProgramConfigData.SideVentSelection = SIDE_VENT.SV_WITH_TUNNEL_CURTAIN AndAlso Not m_listVentAndCurtainsDevices.Contains("TunnelCurtainOpen") Then
            boolTunnelInlerPresent = True
            m_listVentAndCurtainsDevices.Add("TunnelCurtainOpen")
        End If

        ' With no candidate groups the table stays closed. The message is written only for the two
        ' listed side-vent selections. Otherwise m_strVentAndCurtainsMsg keeps whatever value it
        ' already had.
        If m_listVentAndCurtainsDevices.Count = 0 Then

            ' no vent or curtains level definition 
            If m_objProgramConfigData.SideVentSelection = SIDE_VENT.disable Or m_objProgramConfigData.SideVentSelection = SIDE_VENT.SV_WITH_TUNNEL_CURTAIN Then
                m_strVentAndCurtainsMsg = "LangKey_VentModeNotDefine"
            End If
            Return
        End If

        ' Opens on the first candidate group with a connected digital output. The message is then
        ' left unchanged.
        For Each strItemToCheck As String In m_listVentAndCurtainsDevices
            If Me.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected(strItemToCheck, TypeOfIO.Output_Digital) Then
                m_boolVentAndCurtainTableCanOpen = True
                Return
            End If
        Next

        '' Updates 25-07-2022
        ''if we disabled the scan, then the _boolVentAndCurtainsTableCanOpen=false and 
        ''should not prevent to show the menu item in case of tunnel+curtain vent
        If m_boolVentAndCurtainTableCanOpen = False AndAlso m_listVentAndCurtainsDevices.Contains("TunnelCurtainOpen") Then
            m_boolVentAndCurtainTableCanOpen = True
            Return
        End If

        ' no vent or curtains level

        m_strVentAndCurtainsMsg = "LangKey_NoCurtainDeviceDefineLayers"


        If Not m_boolVentAndCurtainTableCanOpen Then
            ' no vent or curtains level

            Select Case m_listVentAndCurtainsDevices.Count

                Case 3 ' without TUNNEL CURTAIN
                    m_strVentAndCurtainsMsg = "LangKey_NoInletDefineMsg"

                Case 4 'with TUNNEL CURTAIN
                    If boolTunnelInlerPresent Then
                        m_strVentAndCurtainsMsg = "LangKey_NoTunnelInletDefine"
                    Else
                        m_strVentAndCurtainsMsg = "LangKey_NoCurtainsDefine"
                    End If

            End Select

        End If
    End Sub

    ''' <summary>
    ''' Reads the password table from the controller into control_pass. Slot 0 holds the master
    ''' password, slots 1 to 5 the user passwords and slot 6 the visitor password. Any read failure
    ''' or exception is logged and returns False, and then control_pass is not fully updated.
    ''' PasswordRequired is cleared before anything else, so it is False after every call.
    ''' </summary>
    Public Overrides Function CheckPassword(Optional ByVal fromSystemLock As Boolean = False) As Boolean
        PasswordRequired = False

        Dim res As Boolean
        Try
            ' A new Password table is created on every call, so each check reads fresh data and
            ' metadata loading is skipped.
            password = New PlatinumPro.Password
            password.LoadMetadata = False
            password.InitializeTable(m_objTablesPreferencesInitiator)

            res = password.ReadData(m_intControllerNumber)

            ' Return With Problem -> Start To Scan & Read Again !
            If Not res Then
                WriteLoggerFile("cControl_PlatinumPro", "CheckPassword", LOG_LEVEL_ERROR, 0, " FAILED to read PWD Data -> return status SEARCH_BARN_DONE_FAILED")
                Return False
            End If

            ' Values become readable only after they are copied in the device-to-UI direction.
            ' Reading MasterPassword before this step would not reflect what ReadData loaded.
            password.CopyData(DataDirection.DeviceToUILayer)

            Me.control_pass(0) = password.MasterPassword
            For index As Integer = 1 To 5
                Me.control_pass(index) = password.UserPassword(index)
            Next
            Me.control_pass(6) = password.VisitorPassword

        Catch ex As Exception
            WriteLoggerFile("cControl_PlatinumPro", "CheckPassword", LOG_LEVEL_ERROR, 0, " FAILED to read PWD Data -> return status SEARCH_BARN_DONE_FAILED")
            Return False

        End Try

        ' From the system lock, success means a master password is set (non-zero). Otherwise the
        ' result is the read status, which is True by this point.
        If fromSystemLock Then
            If Me.control_pass(0) <> 0 Then Return True Else Return False
        Else
            Return res
        End If

    End Function

    ''' <summary>
    ''' Returns the assembly name used to find this controller's table classes, the same PlatinumPro
    ''' namespace as the Password and TimeAndGrowthDay tables used here.
    ''' </summary>
    Public Overrides Function TablesAssemblyName() As String
        Return "PlatinumPro"
    End Function

    ''' <summary>
    ''' Builds the history-view column list once and hands it to m_objTablesPreferencesInitiator.
    ''' The list is created before loading, so a later call does nothing even if this one failed. If
    ''' the XML file cannot be loaded or parsed, the method returns with an empty list and
    ''' HistoryViewItems is not assigned.
    ''' </summary>
    Private Sub LoadHistoryViewItemsListFromFile()
        If m_listStrHistoryViewItems Is Nothing Then

            m_listStrHistoryViewItems = New List(Of String)

            Dim Doc As XElement = Nothing
            Dim query As IEnumerable(Of String) = Nothing
            Dim listMemoryVersions As IEnumerable(Of Integer) = Nothing
            Dim listIntMemVersions As List(Of Integer) = Nothing
            Dim memoryVer As Int16 = Me.m_intControllerMemoryVersion

            Try

                Doc = XElement.Load(DalnoMex.modConsts.DBFolder & "PlatinumProHistoryItems.xml")
                ' Collects every MemoryVersion number attribute as an integer. The list is sorted
                ' ascending so the fallback search below can rely on order.
                listMemoryVersions = From element In Doc.Elements("MemoryVersion") Select CInt(element.Attribute("number").Value)
                If listMemoryVersions IsNot Nothing Then
                    listIntMemVersions = listMemoryVersions.ToList()
                    listIntMemVersions.Sort()
                End If

            Catch ex As Exception
                Return
            End Try

            ' Find proper memory version
            If listIntMemVersions.Contains(ControllerInfo.ControllerMemoryVersion) Then
                memoryVer = CType(ControllerInfo.ControllerMemoryVersion, Int16)
            Else
                For index As Int16 = 0 To CType(listIntMemVersions.Count - 1, Int16)
                    If listIntMemVersions(index) < ControllerInfo.ControllerMemoryVersion Then memoryVer = CType(listIntMemVersions(index), Int16)
                Next
            End If

            Dim totalItemCount As Integer = -1
            Dim lastTotalItemIndex As Integer = 0

            Try
                ' Every pass runs the same query on memoryVer, because index is not used in the
                ' body. The first pass whose query has items reads the sensor count and leaves the
                ' loop.
                For index As Integer = listIntMemVersions(listIntMemVersions.Count - 1) To 1 Step -1
                    ' A Controller_Type element matches when the text of its name attribute
                    ' (name="...") contains strControllerType. The item names are the values of
                    ' that element's children.
                    Dim listItemElements As List(Of XElement) = (From element In Doc.Elements("MemoryVersion")
                                                                 Where element.Attribute("number").Value.ToString() = memoryVer.ToString()).Elements("Controller_Type") _
                                                                 .Where(Function(z) z.Attribute("name").ToString().Contains(ControllerInfo.strControllerType)).Elements().ToList()
                    query = listItemElements.Select(Function(element) element.Value).OfType(Of String)()

                    If query IsNot Nothing AndAlso query.Count > 0 Then
                        ' find total_temperature
                        Dim strTotalTempSnsoer As String = (From element In Doc.Elements("MemoryVersion")
                                                            Where element.Attribute("number").Value.ToString() = memoryVer.ToString()).Elements("Controller_Type") _
                                                            .Where(Function(z) z.Attribute("name").ToString().Contains(ControllerInfo.strControllerType)) _
                                                            .Attributes("total_temperature_sensors").ElementAtOrDefault(0).Value.Split(","c).ToList() _
                                                            .FirstOrDefault(Function(att) att.ToString().Contains(ControllerInfo.strControllerType))

                        ' When no entry matches, FirstOrDefault returns Nothing, and in VB Nothing
                        ' = "" is True. The loop then ends with totalItemCount still -1, so no
                        ' TEMP columns are inserted later.
                        If strTotalTempSnsoer = "" Then
                            Exit For
                        End If
                        totalItemCount = CInt(strTotalTempSnsoer.Substring(strTotalTempSnsoer.IndexOf("=") + 1))

                        Exit For
                    End If
                Next

                m_listStrHistoryViewItems = query.ToList()


            Catch ex As Exception

                ' The fixed default column list is used only when nothing was loaded before the
                ' exception. A list that was already assigned is kept.
                If m_listStrHistoryViewItems.Count = 0 Then m_listStrHistoryViewItems = New List(Of String)(New String() {"GROWTH_DAY", "HISTORY_TIME", "TARGET_TEMP",
                                                                                                                        "HOUSE_TEMP_MIN", "HOUSE_TEMP_AVG", "HOUSE_TEMP_MAX",
                                                                                                                        "ATTIC_MIN", "ATTIC_AVG", "ATTIC_MAX",
                                                                                                                        "OUTSIDE_MIN", "OUTSIDE_AVG", "OUTSIDE_MAX",
                                                                                                                        "HUMIDITY_IN_1_MIN", "HUMIDITY_IN_1_AVG", "HUMIDITY_IN_1_MAX",
                                                                                                                        "HUMIDITY_IN_2_MIN", "HUMIDITY_IN_2_AVG", "HUMIDITY_IN_2_MAX",
                                                                                                                        "HUMIDITY_OUT_MIN", "HUMIDITY_OUT_AVG", "HUMIDITY_OUT_MAX",
                                                                                                                        "CO2_MIN", "CO2_MAX", "CO2_AVG",
                                                                                                                        "WATER_CON", "FEED_CON", "LEVEL"})

                ' playing safe , so we have some list to show in History View
                If totalItemCount = -1 Then
                    If m_enumControllerType.ToString().Contains("PLATINUM_PLUS_PRO") Then
                        totalItemCount = 36
                    ElseIf m_enumControllerType.ToString().Contains("AC2000") Then
                        totalItemCount = 6
                    Else
                        totalItemCount = 18
                    End If
                End If
            End Try

            If m_listStrHistoryViewItems.Count > 0 Then
                ' Per-sensor columns go right after HOUSE_TEMP_MAX. When that item is missing,
                ' IndexOf gives -1, the start becomes 0, and nothing is inserted. Example:
                ' HOUSE_TEMP_MAX at index 5 makes 6 the first insert position. Each sensor n adds
                ' TEMP_n_MIN, TEMP_n_AVG and TEMP_n_MAX, at positions taken from increase on
                ' lastTotalItemIndex.
                lastTotalItemIndex = m_listStrHistoryViewItems.IndexOf("HOUSE_TEMP_MAX") + 1

                If lastTotalItemIndex <> 0 Then

                    For index As Integer = 1 To totalItemCount
                        m_listStrHistoryViewItems.Insert(increase(lastTotalItemIndex), String.Format("TEMP_{0}_MIN", index))
                        m_listStrHistoryViewItems.Insert(increase(lastTotalItemIndex), String.Format("TEMP_{0}_AVG", index))
                        m_listStrHistoryViewItems.Insert(increase(lastTotalItemIndex), String.Format("TEMP_{0}_MAX", index))
                    Next
                End If
            End If
            m_objTablesPreferencesInitiator.HistoryViewItems = m_listStrHistoryViewItems

        End If
    End Sub


    ''' <summary>
    ''' Fills the map from main-screen switch keys to device group names, which is used to find the
    ''' devices behind each main-screen control. Both LightSwitch and LightSwitch2 are mapped to
    ''' light groups, the second to LightDimmer.
    ''' </summary>
    Public Overrides Sub SetGroupNameToDevices()

        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.HeatSwitch) = "Heat"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.RadiantLowSwitch) = "RadiantLow"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.RadiantHighSwitch) = "RadiantHigh"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.TunnelFanSwitch) = "TunnelFan"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.ExhaustFanSwitch) = "ExhaustFan"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.StirFanSwitch) = "StirFan"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.CoolerSwitch) = "Cool"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.CoolPadPumpSwitch) = "CoolPad"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.FoggerSwitch) = "Fogger"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.WaterMotorSwitch) = "Water"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.FeedMotorSwitch) = "Feed"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.AugerSwitch) = "Auger"

        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.WaterMainSwitch) = "WaterMain"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.WaterByPassSwitch) = "WaterBypass"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.WaterLineSwitch) = "WaterLine"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.WaterONDemandSwitch) = "WaterOnDemand"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.S_ValveSwitch) = "S-Valve"

        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.AtticOpenSwitch) = "AtticOpen"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.LightSwitch) = "Light"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.ExtraSystem) = "ExtraSystem"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.NestSwitch) = "NestOpen"
        m_listMainScreenParameterToDeviceGroup.Item(MainScreenParametersKeys.LightSwitch2) = "LightDimmer"

        ' Numbered switches rely on consecutive MainScreenParametersKeys values. With curr_key
        ' starting at the first key, each device the group can hold maps the next enum value.
        ' Example: 3 TunnelOpen devices map TunnelOpenSwitch1 and the two keys after it. A count
        ' larger than the numbered keys would run into whatever keys follow in the enum.
        Dim curr_key As MainScreenParametersKeys = MainScreenParametersKeys.TunnelOpenSwitch1
        For index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("TunnelOpen", TypeOfIO.Output_Digital)
            m_listMainScreenParameterToDeviceGroup.Item(curr_key) = "TunnelOpen"
            curr_key += 1
        Next

        curr_key = MainScreenParametersKeys.CurtainOpenSwitch1
        For index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("CurtainOpen", TypeOfIO.Output_Digital)
            m_listMainScreenParameterToDeviceGroup.Item(curr_key) = "CurtainOpen"
            curr_key += 1
        Next

        ' Dimmer levels start at LightDimmerLevel2 rather than a first level key.
        curr_key = MainScreenParametersKeys.LightDimmerLevel2
        For index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("LightDimmer", TypeOfIO.Output_Digital)
            m_listMainScreenParameterToDeviceGroup.Item(curr_key) = "LightDimmer"
            curr_key += 1
        Next

        curr_key = MainScreenParametersKeys.InletOpenSwitch1
        For index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("InletOpen", TypeOfIO.Output_Digital)
            m_listMainScreenParameterToDeviceGroup.Item(curr_key) = "InletOpen"
            curr_key += 1
        Next


        curr_key = MainScreenParametersKeys.ZoneInletSwitch1
        For index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("ZoneInletOpen", TypeOfIO.Output_Digital)
            m_listMainScreenParameterToDeviceGroup.Item(curr_key) = "ZoneInletOpen"
            curr_key += 1
        Next

        curr_key = MainScreenParametersKeys.VariableHeatSwitch
        For index As Integer = 1 To m_objDevicesGroupsManager.MaxDevicesInGroup("VariableHeat", TypeOfIO.Output_Digital)
            m_listMainScreenParameterToDeviceGroup.Item(curr_key) = "VariableHeat"
            curr_key += 1
        Next

    End Sub

    ''' <summary>
    ''' Refreshes the growth day and controller clock shown in the overview. The TimeAndGrowthDay
    ''' table is created and initialized on first use and reused afterwards. When ReadData fails,
    ''' GrowthDay and m_controllerTime keep their previous values.
    ''' </summary>
    Protected Overrides Sub UpdateOverviewStatusData()

        If m_objTimeAndGrowthDay Is Nothing Then
            m_objTimeAndGrowthDay = New PlatinumPro.TimeAndGrowthDay
            m_objTimeAndGrowthDay.InitializeTable(m_objTablesPreferencesInitiator)
        End If

        If m_objTimeAndGrowthDay.ReadData(m_intControllerNumber) Then

            ' Check Entered Growth day
            Me.GrowthDay = CType(m_objTimeAndGrowthDay.GetGrowthDay, Int16)

            m_objTablesPreferencesInitiator.GrowthDay = Me.GrowthDay
            ' The controller time comes from a number that FromNumToTime turns into a string.
            ' DateTime.Parse then converts that string, so a string it cannot parse throws here.
            Me.m_controllerTime = DateTime.Parse(FromNumToTime(CType(m_objTimeAndGrowthDay.GetTime, Int16)))

        End If
    End Sub

    ''' <summary>
    ''' The dashboard row uses the same overview filling as the regular overview. All arguments are
    ''' passed through unchanged.
    ''' </summary>
    Public Overrides Sub FillDashboard_OverviewInfoInRow(ByRef dataRow As DataRow, ByRef Alarms As List(Of clsAlarm), listColumns As List(Of String), DashboardUnits As UnitsHolder)
        FillOverviewInfoInRow(dataRow, Alarms, listColumns, DashboardUnits)
    End Sub


End Class
