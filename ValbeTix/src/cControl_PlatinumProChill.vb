' Copies device states from the controller's main-screen and fast main-screen data objects into
' the shared main-screen parameter store, with each value tagged with this controller's number. It
' also manages the configuration signatures: it creates or updates the configurator and rebuilds
' the devices-groups manager from its stored IO map and program configuration. It then reads the
' hardware (system) configuration from the controller when the system signature has changed. The
' configurator must exist before LoadIODevicesDefinition or LoadControllerHardwareMap runs,
' because both read m_objConfigurator directly. SetControllerSignatures builds it first and only
' then calls LoadIODevicesDefinition. LoadControllerHardwareMap and ReadSystemConfig report their
' success through the shared m_boolLoadConfigProcessSucceded field rather than through return
' values.
Imports DalnoMex
Imports DalnoMex.modConsts

Partial Friend Class cControl_PlatinumPro
    Inherits BasePlatinumController

    ''' <summary>
    ''' Publishes the full relay snapshot from m_objMain_Screen. Group totals come from
    ''' TotalGroupActiveDevices(group name), and single devices come from DeviceValue(group name,
    ''' 1-based index). The updates run in a fixed order inside one Try, so an exception partway
    ''' through leaves the earlier keys updated and the later keys holding their previous values.
    ''' SelectedLanguage is not read here.
    ''' </summary>
    Protected Sub ShowRelaysParametersValuesInMainScreen(ByVal SelectedLanguage As Lang)
        Try
            ' Every update passes m_intControllerNumber, so the value is stored under this
            ' controller's entry for the key and not under another controller's entry.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Heat, m_objMain_Screen.TotalGroupActiveDevices("Heat"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_RadiantLow, m_objMain_Screen.TotalGroupActiveDevices("RadiantLow"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_RadiantHigh, m_objMain_Screen.TotalGroupActiveDevices("RadiantHigh"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelFan, m_objMain_Screen.TotalGroupActiveDevices("TunnelFan"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_ExhaustFan, m_objMain_Screen.TotalGroupActiveDevices("ExhaustFan"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_StirFan, m_objMain_Screen.TotalGroupActiveDevices("StirFan"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Cool, m_objMain_Screen.TotalGroupActiveDevices("Cool"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_CoolPad, m_objMain_Screen.TotalGroupActiveDevices("CoolPad"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Fogger, m_objMain_Screen.TotalGroupActiveDevices("Fogger"), m_intControllerNumber)
            ' Tunnel inlets are published one by one (indexes 1 to 6) rather than as a group
            ' total, even though the keys are named RelayMode_Total_*.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet1, m_objMain_Screen.DeviceValue("TunnelOpen", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet2, m_objMain_Screen.DeviceValue("TunnelOpen", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet3, m_objMain_Screen.DeviceValue("TunnelOpen", 3), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet4, m_objMain_Screen.DeviceValue("TunnelOpen", 4), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet5, m_objMain_Screen.DeviceValue("TunnelOpen", 5), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet6, m_objMain_Screen.DeviceValue("TunnelOpen", 6), m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_CurtainOpen1, m_objMain_Screen.DeviceValue("CurtainOpen", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_CurtainOpen2, m_objMain_Screen.DeviceValue("CurtainOpen", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_CurtainOpen3, m_objMain_Screen.DeviceValue("CurtainOpen", 3), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_CurtainOpen4, m_objMain_Screen.DeviceValue("CurtainOpen", 4), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Inlet1, m_objMain_Screen.DeviceValue("InletOpen", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Inlet2, m_objMain_Screen.DeviceValue("InletOpen", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Inlet3, m_objMain_Screen.DeviceValue("InletOpen", 3), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Inlet4, m_objMain_Screen.DeviceValue("InletOpen", 4), m_intControllerNumber)
            ' The attic inlet is a single device, so only index 1 is read.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_AtticInlet, m_objMain_Screen.DeviceValue("AtticOpen", 1), m_intControllerNumber)
            ' Zone inlets are written only for these four controller types. For any other type the
            ' zone keys are left untouched.
            Select Case m_enumControllerType
                Case ControllerType.Platinum_10_Europe, ControllerType.Platinum_16_Europe, ControllerType.PLATINUM_PRO, ControllerType.PlatinumPro_Limited
                    For i As Short = 1 To 12
                        ' The key is derived by offset from the first zone key. For i = 1 it is
                        ' RelayMode_Total_Zone1Inlet1, and for i = 12 it is that value plus 11.
                        ' This depends on the twelve zone-inlet keys being consecutive in
                        ' MainScreenParametersKeys, so reordering that enum would send values to
                        ' the wrong keys.
                        m_objMainScreenParametersManager.UpdateItemValueByKey(CType(CInt(MainScreenParametersKeys.RelayMode_Total_Zone1Inlet1) + (i - 1), MainScreenParametersKeys), m_objMain_Screen.DeviceValue("ZoneInletOpen", i), m_intControllerNumber)
                    Next
            End Select

            ' The ExtraSystem group total is published first, followed by devices 1 to 4.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_ExtraSystem, m_objMain_Screen.TotalGroupActiveDevices("ExtraSystem"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.ExtraSystem1, m_objMain_Screen.DeviceValue("ExtraSystem", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.ExtraSystem2, m_objMain_Screen.DeviceValue("ExtraSystem", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.ExtraSystem3, m_objMain_Screen.DeviceValue("ExtraSystem", 3), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.ExtraSystem4, m_objMain_Screen.DeviceValue("ExtraSystem", 4), m_intControllerNumber)

            ' Nest values are published only when the controller memory version is 18 or higher. A
            ' version-17 controller skips this block and the nest keys keep whatever they held
            ' before.
            If (m_intControllerMemoryVersion >= 18) Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_NestOpen, m_objMain_Screen.TotalGroupActiveDevices("NestOpen"), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Nest1, m_objMain_Screen.DeviceValue("NestOpen", 1), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Nest2, m_objMain_Screen.DeviceValue("NestOpen", 2), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Nest3, m_objMain_Screen.DeviceValue("NestOpen", 3), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Nest4, m_objMain_Screen.DeviceValue("NestOpen", 4), m_intControllerNumber)
            End If

            ' Lights follow the same total-then-devices pattern, here for devices 1 to 4. The ten
            ' dimmers below are published only per device, with no total.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Light, m_objMain_Screen.TotalGroupActiveDevices("Light"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light1, m_objMain_Screen.DeviceValue("Light", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light2, m_objMain_Screen.DeviceValue("Light", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light3, m_objMain_Screen.DeviceValue("Light", 3), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light4, m_objMain_Screen.DeviceValue("Light", 4), m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light_Dimmer_1, m_objMain_Screen.DeviceValue("LightDimmer", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light_Dimmer_2, m_objMain_Screen.DeviceValue("LightDimmer", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light_Dimmer_3, m_objMain_Screen.DeviceValue("LightDimmer", 3), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light_Dimmer_4, m_objMain_Screen.DeviceValue("LightDimmer", 4), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light_Dimmer_5, m_objMain_Screen.DeviceValue("LightDimmer", 5), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light_Dimmer_6, m_objMain_Screen.DeviceValue("LightDimmer", 6), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light_Dimmer_7, m_objMain_Screen.DeviceValue("LightDimmer", 7), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light_Dimmer_8, m_objMain_Screen.DeviceValue("LightDimmer", 8), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light_Dimmer_9, m_objMain_Screen.DeviceValue("LightDimmer", 9), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Light_Dimmer_10, m_objMain_Screen.DeviceValue("LightDimmer", 10), m_intControllerNumber)

            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Water, m_objMain_Screen.TotalGroupActiveDevices("Water"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Feed, m_objMain_Screen.TotalGroupActiveDevices("Feed"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Auger, m_objMain_Screen.TotalGroupActiveDevices("Auger"), m_intControllerNumber)

            ' The water main and the bypass are single devices, read at index 1. The water lines
            ' and on-demand water use group totals.
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_WaterMain, m_objMain_Screen.DeviceValue("WaterMain", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_WaterBypass, m_objMain_Screen.DeviceValue("WaterBypass", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_WaterLine, m_objMain_Screen.TotalGroupActiveDevices("WaterLine"), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_WaterOnDemand, m_objMain_Screen.TotalGroupActiveDevices("WaterOnDemand"), m_intControllerNumber)
            ' The S-Valve total uses the same memory-version threshold of 18 as the nest block.
            If m_intControllerMemoryVersion >= 18 Then m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_S_Valve, m_objMain_Screen.TotalGroupActiveDevices("S-Valve"), m_intControllerNumber)

            ' The eight variable heaters exist only from memory version 29. At version 28 or lower
            ' these keys are not written.
            If m_intControllerMemoryVersion >= 29 Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Variable_heat1, m_objMain_Screen.DeviceValue("VariableHeat", 1), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Variable_heat2, m_objMain_Screen.DeviceValue("VariableHeat", 2), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Variable_heat3, m_objMain_Screen.DeviceValue("VariableHeat", 3), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Variable_heat4, m_objMain_Screen.DeviceValue("VariableHeat", 4), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Variable_heat5, m_objMain_Screen.DeviceValue("VariableHeat", 5), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Variable_heat6, m_objMain_Screen.DeviceValue("VariableHeat", 6), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Variable_heat7, m_objMain_Screen.DeviceValue("VariableHeat", 7), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.Variable_heat8, m_objMain_Screen.DeviceValue("VariableHeat", 8), m_intControllerNumber)
            End If
        Catch ex As Exception
            ' The exception is logged with the controller number, and the remaining updates in
            ' this pass are skipped.
            Utilities.WriteErrorToFile("PlatinumPro", "ShowRelaysParametersValuesInMainScreen", m_intControllerNumber, 0, ex.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Publishes only the inlet, curtain, attic and zone positions, read from m_objFastMain_Screen.
    ''' It writes to the same keys as ShowRelaysParametersValuesInMainScreen, so whichever of the
    ''' two ran last determines the stored value.
    ''' </summary>
    Protected Sub ShowRelaysParametersValuesInFastMainScreen(ByVal SelectedLanguage As Lang)
        Try
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet1, m_objFastMain_Screen.DeviceValue("TunnelOpen", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet2, m_objFastMain_Screen.DeviceValue("TunnelOpen", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet3, m_objFastMain_Screen.DeviceValue("TunnelOpen", 3), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet4, m_objFastMain_Screen.DeviceValue("TunnelOpen", 4), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet5, m_objFastMain_Screen.DeviceValue("TunnelOpen", 5), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_TunnelInlet6, m_objFastMain_Screen.DeviceValue("TunnelOpen", 6), m_intControllerNumber)
            ' Curtain positions are skipped for the two Europe types. The full-screen method
            ' writes them for every type.
            If (m_enumControllerType <> ControllerType.Platinum_10_Europe) And (m_enumControllerType <> ControllerType.Platinum_16_Europe) Then
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_CurtainOpen1, m_objFastMain_Screen.DeviceValue("CurtainOpen", 1), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_CurtainOpen2, m_objFastMain_Screen.DeviceValue("CurtainOpen", 2), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_CurtainOpen3, m_objFastMain_Screen.DeviceValue("CurtainOpen", 3), m_intControllerNumber)
                m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_CurtainOpen4, m_objFastMain_Screen.DeviceValue("CurtainOpen", 4), m_intControllerNumber)
            End If
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Inlet1, m_objFastMain_Screen.DeviceValue("InletOpen", 1), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Inlet2, m_objFastMain_Screen.DeviceValue("InletOpen", 2), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Inlet3, m_objFastMain_Screen.DeviceValue("InletOpen", 3), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_Inlet4, m_objFastMain_Screen.DeviceValue("InletOpen", 4), m_intControllerNumber)
            m_objMainScreenParametersManager.UpdateItemValueByKey(MainScreenParametersKeys.RelayMode_Total_AtticInlet, m_objFastMain_Screen.DeviceValue("AtticOpen", 1), m_intControllerNumber)
            ' Zone inlets are written here only for the two Europe types. The full-screen method
            ' also writes them for PLATINUM_PRO and PlatinumPro_Limited, so for those types the
            ' zone keys change only on a full-screen pass. Key offsets work as in the full-screen
            ' loop: i = 5 maps to Zone1Inlet1 + 4.
            If (m_enumControllerType = ControllerType.Platinum_10_Europe) Or (m_enumControllerType = ControllerType.Platinum_16_Europe) Then
                For i As Short = 1 To 12
                    m_objMainScreenParametersManager.UpdateItemValueByKey(CType(CInt(MainScreenParametersKeys.RelayMode_Total_Zone1Inlet1) + (i - 1), MainScreenParametersKeys), m_objFastMain_Screen.DeviceValue("ZoneInletOpen", i), m_intControllerNumber)
                Next
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "ShowRelaysParametersValuesInFastMainScreen", m_intControllerNumber, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns 0 unless the main-screen dimmer value passes IsNumeric, so a missing or non-numeric
    ''' value produces 0 instead of a conversion attempt.
    ''' </summary>
    Protected Overrides Function LightDimmerValue(DimmerNumber As Integer) As Integer
        LightDimmerValue = 0
        If IsNumeric(m_objMain_Screen.DeviceValue("LightDimmer", DimmerNumber)) Then
            ' DeviceValue is called a second time here, and this second result is the one
            ' converted to Integer.
            LightDimmerValue = m_objMain_Screen.DeviceValue("LightDimmer", DimmerNumber)
        End If
    End Function
    ''' <summary>
    ''' There is no numeric check here, unlike LightDimmerValue, so whatever DeviceValue returns for
    ''' the heater index is converted to Integer directly.
    ''' </summary>
    Protected Overrides Function VariableHeaterValue(VariableHeatNumber As Integer) As Integer
        Return m_objMain_Screen.DeviceValue("VariableHeat", VariableHeatNumber)
    End Function

    ''' <summary>
    ''' Decided only by the controller's major version. For example, 5 or 6 returns True and 4
    ''' returns False.
    ''' </summary>
    Public Overrides Function StartConfigurationLoadProcess() As Boolean
        If m_intControllerVerMajor >= 5 Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Replaces any existing configurator by disposing it and building a new one from the four
    ''' signatures. The IO device definitions are then reloaded for the system signature. This order
    ''' is required because LoadIODevicesDefinition reads the new configurator's signature state and
    ''' stored configurations.
    ''' </summary>
    Public Overrides Sub SetControllerSignatures(ByVal systemSignature As String, ByVal programSignature As String, ByVal ioMapSignature As String, ByVal factoryDefaults As String)
        Utilities.DisposeObject(m_objConfigurator)
        m_objConfigurator = New ControllerConfiguration.clsControllerConfiguratorManager(SettingFolder, "", ControllerInfo, systemSignature, programSignature, ioMapSignature, factoryDefaults)
        LoadIODevicesDefinition(systemSignature)
    End Sub
    ''' <summary>
    ''' On the first call, while no configurator exists, this does a full SetControllerSignatures.
    ''' Later calls keep the configurator and only compare the new signatures with the ones it
    ''' holds.
    ''' </summary>
    Public Overrides Sub UpdateAllSignatures(ByVal systemSignature As String, ByVal programSignature As String, ByVal ioMapSignature As String, ByVal factoryDefaults As String)
        ' Cleared at the start of every call, so the change log below includes only what this
        ' call's comparison reports.
        m_strSignatureChangeInfo = ""
        If m_objConfigurator Is Nothing Then
            SetControllerSignatures(systemSignature, programSignature, ioMapSignature, factoryDefaults)
        Else
            ' The signatures are passed in the fixed order system, program, IO map, factory
            ' defaults. The trailing True is passed straight to CheckAndUpdateAllSignatures.
            m_objConfigurator.CheckAndUpdateAllSignatures(New List(Of String)({systemSignature, programSignature, ioMapSignature, factoryDefaults}), m_strSignatureChangeInfo, True)
            ' A factory-defaults change sets the global cold-start flag and raises
            ' RestartAllFansTimers with this controller's number and -1 as arguments.
            If m_objConfigurator.SignatureHasChanged(SignatureType.FactoryDefaults, "UpdateAllSignatures") Then
                clsControllerManager.IsColdStart = True
                Utilities.WriteLoggerFile("PlatinumPro", "UpdateAllSignatures", m_intControllerNumber, 0, "IsColdStart = True", 0, True, False, "", False, False, "", False)
                EventManagerObj.Raise_Event(clsEventsManager.Events.RestartAllFansTimers, New List(Of Object)({m_intControllerNumber, -1}), 0, Nothing, 0, "UpdateAllSignatures")
            End If
            ' The overload without arguments is checked separately from the factory-defaults
            ' check, and it only writes the change text to the log.
            If m_objConfigurator.SignatureHasChanged() Then
                Utilities.WriteLoggerFile("cController_Pro", "UpdateAllSignatures", m_intControllerNumber, 0, "Signature " & m_strSignatureChangeInfo & "Has Change", 0, True, False, "", False, True, "", False)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds the devices-groups manager from the ControllersDevicesGroups.db file in DBFolder
    ''' for the current controller type. The display language is fixed to English.
    ''' </summary>
    Protected Overrides Sub LoadIODevicesDefinition(Optional ByVal Signature As String = "")
        Utilities.DisposeObject(m_objDevicesGroupsManager)
        m_objDevicesGroupsManager = New DevicesGroupsManager.cDevicesGroupsManager(m_enumControllerType, "", ControllerInfo, DBFolder, "ControllersDevicesGroups.db", Signature)

        m_objDevicesGroupsManager.SelectedLanguageForDisplay = Lang.ENGLISH
        ' The stored IO map is applied only when the IO signature is unchanged. If it has changed,
        ' the new manager is left without a loaded IO map.
        If Not m_objConfigurator.SignatureHasChanged(SignatureType.IO, "LoadIODevicesDefinition") Then m_objDevicesGroupsManager.LoadIOMap(DirectCast(m_objConfigurator.GetConfiguration(ConfigurationType.IOMap), IOMap))
        ' The program configuration is refreshed only when the program signature is unchanged.
        ' Otherwise m_objProgramConfigData keeps its previous value.
        If Not m_objConfigurator.SignatureHasChanged(SignatureType.Program, "LoadIODevicesDefinition") Then m_objProgramConfigData = DirectCast(m_objConfigurator.GetConfiguration(ConfigurationType.Program), cProgramConfigData)
    End Sub
    ''' <summary>
    ''' The result starts as True. It becomes False if the table factory cannot be built, if the
    ''' system configuration read fails, or if any exception occurs. When the system signature is
    ''' unchanged, nothing is read from the controller and True is returned.
    ''' </summary>
    Public Overrides Function LoadControllerHardwareMap() As Boolean
        Dim objSystemSetup As PlatinumPro.ControllerSystemConfigurationCommand

        m_boolLoadConfigProcessSucceded = True
        Try
            Try
                ' The table factory is built for the controller type and its memory version. If
                ' this fails, the method returns False immediately, before the configurator is
                ' consulted.
                m_objTablesFactory = New PlatinumPro.PlatinumProTableFactory(m_enumControllerType, ControllerInfo.ControllerMemoryVersion)
            Catch ex As Exception
                Utilities.WriteErrorToFile("PlatinumPro", "LoadControllerHardwareMap", m_intControllerNumber, 0, "m_enumControllerType = " & m_enumControllerType.ToString & " Me.ControllerInfo.ControllerMemoryVersion = " & ControllerInfo.ControllerMemoryVersion.ToString & " Failed Loading Object - PlatinumProTableFactory Init Controller MUST Failed" & vbCrLf & ex.ToString)
                m_boolLoadConfigProcessSucceded = False
                Return m_boolLoadConfigProcessSucceded
            End Try

            ' The hardware setup is read from the controller only when the configurator reports a
            ' changed system signature.
            If m_objConfigurator.SignatureHasChanged(SignatureType.System, "LoadControllerHardwareMap") Then
                objSystemSetup = New PlatinumPro.ControllerSystemConfigurationCommand
                ReadSystemConfig(objSystemSetup)
                ' ReadSystemConfig reports its outcome through the shared
                ' m_boolLoadConfigProcessSucceded field. The stored system configuration is
                ' replaced only when that field is still True.
                If m_boolLoadConfigProcessSucceded Then
                    m_objConfigurator.UpdateConfiguration(ConfigurationType.System, objSystemSetup.GetConfiguration(PlatinumPro.ConfigurationData.ConfigurationType.SystemConfig))
                End If
            End If

        Catch ex As Exception
            m_boolLoadConfigProcessSucceded = False
            Utilities.WriteErrorToFile("PlatinumPro", "LoadControllerHardwareMap", m_intControllerNumber, 0, ex.ToString)
        End Try
        Return m_boolLoadConfigProcessSucceded
    End Function
    ''' <summary>
    ''' Fills the given command object from the controller. The table is initialised from
    ''' m_objTablesPreferencesInitiator, GetCommandSize must succeed, and then ReadData returns the
    ''' success flag. Data is copied into the command only after a successful read.
    ''' </summary>
    Private Sub ReadSystemConfig(ByRef SystemConfig As PlatinumPro.ControllerSystemConfigurationCommand)
        Try
            SystemConfig.InitializeTable(m_objTablesPreferencesInitiator)
            ' If GetCommandSize fails, no read is attempted and the shared flag is set to False.
            If GetCommandSize(SystemConfig) Then
                m_boolLoadConfigProcessSucceded = SystemConfig.ReadData(m_intControllerNumber)
                ' This log entry is written after every read attempt, whether ReadData succeeded
                ' or not.
                Utilities.WriteLoggerFile("PlatinumPro", "ReadSystemConfig", m_intControllerNumber, 0, "Read HARDWARE Setup From Controller", 0, True, False, "", False, True, "", False)
                If m_boolLoadConfigProcessSucceded Then
                    ' The copy runs in the FromController direction, so the values just read fill
                    ' the command's configuration. LoadControllerHardwareMap later extracts that
                    ' configuration through GetConfiguration.
                    SystemConfig.CopyData(DataDirection.FromController)
                End If
            Else
                m_boolLoadConfigProcessSucceded = False
            End If
        Catch ex As Exception
            ' Any exception is logged and also clears the shared flag, so the caller treats the
            ' read as failed.
            Utilities.WriteErrorToFile("PlatinumPro", "ReadSystemConfig", m_intControllerNumber, 0, ex.ToString)
            m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

End Class
