' Reads a controller's configuration tables from the device and hands the results to the
' configurator and the devices-groups manager: device group definitions, the IO map,
' install/program settings, fan capacity and signatures. Every table read follows the same steps:
' InitializeTable, a GetCommandSize check, ReadData with the controller number, CopyData, then
' GetConfiguration or ConfigData to pull out the typed result. The shared field
' m_boolLoadConfigProcessSucceded carries success between steps. The top-level loaders set it to
' True, the private readers overwrite it with the read result or False, and later steps run only
' while it is still True. Signatures are saved only after a successful read, so an unchanged
' signature lets a whole reload be skipped. m_intControllerMemoryVersion decides which tables
' exist and which fields apply.
Imports RNBLGlobal.Utilities
Imports DalnoMex
Imports RNBLGlobal
Imports Microsoft.VisualBasic.CompilerServices
Imports SolnoLio
Imports PlatinumPro
Imports EevDal
Imports ControllerConfiguration
Imports Irrigation.IrrigationGroups
Imports RNBLGlobal.Translates
Imports VB.Net_OOP_Logic
Imports ValbeTix.GroupTypes
Imports DeviceManager
Imports VelvonoGlobals

Partial Friend Class cControl_PlatinumPro
    Inherits BasePlatinumController

#Region "      BasePlatinumController - Virtual Methods Implementation     "

    ''' <summary>
    ''' Rebuilds the output and input group definitions only when the program signature changed or
    ''' the manager asks for a new definition; otherwise it returns True without touching the
    ''' controller.
    ''' </summary>
    Public Overrides Function LoadDevicesGroupDefinition() As Boolean
        Me.m_boolLoadConfigProcessSucceded = True
        ' VB's Or does not short-circuit, so SignatureHasChanged is called even when
        ' NewGroupDefinition is already True.
        If Me.m_objConfigurator.SignatureHasChanged(SignatureType.Program, "LoadDevicesGroupDefinition") Or
           Me.m_objDevicesGroupsManager.NewGroupDefinition = True Then
            ' Both reads fill this one fresh object, and nothing outside sees it until both have
            ' succeeded.
            Dim objDevicesGroupsDefinition As New DevicesGroup

            'First, read output groups
            Call LoadOutputDevicesGroupDefinition(objDevicesGroupsDefinition)

            ' When the output read fails, the input read is skipped and the flag stays False, so
            ' the method returns False.
            If Me.m_boolLoadConfigProcessSucceded = True Then
                'Success read output devices groups, lets read inout devices groups
                Call LoadInputDevicesGroupDefinition(objDevicesGroupsDefinition)
            End If

            If Me.m_boolLoadConfigProcessSucceded = True Then
                ' The new definition is kept and handed to the manager, and the signature saved,
                ' only when both reads succeeded. After a failure, the previous definition stays
                ' in place and the next load reads the groups again.
                Me.m_objConfigurator.SaveSignature(SignatureType.Program)
                Me.m_objDevicesGroupsDefinition = objDevicesGroupsDefinition
                'Load devices groups to DevicesGroupManager() object
                Me.m_objDevicesGroupsManager.LoadDevicesGroupsDefinition(objDevicesGroupsDefinition, Me.m_listObjDevicesMultiLanguageNames)
            End If
        End If

        ' This is the shared flag, so a caller sees the result of whichever read ran last.
        Return Me.m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' Does not reset the flag itself. Every path through the reader below assigns the flag, so the
    ''' return value reflects this read alone.
    ''' </summary>
    Public Overrides Function LoadOutputDevicesGroupDefinition(ByRef DevicesGroupsDefinition As DevicesGroup) As Boolean
        Dim objControllerGroupsDefinition As New ControllerOutputDevicesGroupsDefinition

        Call Me.ReadControllerOutputGroupDefinition(objControllerGroupsDefinition)

        If Me.m_boolLoadConfigProcessSucceded Then
            ' GetConfiguration returns a general object that is cast to the typed list. A Nothing
            ' result passes through as Nothing, and a result of another type throws
            ' InvalidCastException to the caller.
            DevicesGroupsDefinition.OutputDevicesGroupMap = CType(objControllerGroupsDefinition.GetConfiguration(ConfigurationData.ConfigurationType.DevicesGroup), List(Of DeviceGroupDefinition))
        End If

        Return Me.m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' The table must be initialised before GetCommandSize and ReadData use it. CopyData runs only
    ''' after a successful ReadData, so a failed read never copies partial data.
    ''' </summary>
    Private Sub ReadControllerOutputGroupDefinition(ByRef objGrouDef As ControllerOutputDevicesGroupsDefinition)
        Try
            objGrouDef.InitializeTable(m_objTablesPreferencesInitiator)

            ' A False size check marks the load as failed without attempting ReadData.
            If Me.GetCommandSize(objGrouDef) Then

                Utilities.WriteLoggerFile("PlatinumPro", "ReadControllerOutputGroupDefinition", m_intControllerNumber, 0, "Read Controller Devices Groups Definition")

                Me.m_boolLoadConfigProcessSucceded = objGrouDef.ReadData(m_intControllerNumber)
                If Me.m_boolLoadConfigProcessSucceded = True Then
                    objGrouDef.CopyData()
                End If
            Else
                Me.m_boolLoadConfigProcessSucceded = False
            End If
        Catch ex As Exception
            ' The output and input group readers log under the same label, so the table command
            ' passed here is what tells their errors apart in the file.
            Utilities.WriteErrorToFile("PlatinumPro", "ReadControllerobjGrouDef",
                                       Me.m_intControllerNumber, objGrouDef.TableCmd, ex.ToString)
            Me.m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    '# Begin Regular Pattern 25/11/2007

    Public Overrides Function LoadInputDevicesGroupDefinition(ByRef DevicesGroupsDefinition As DevicesGroup) As Boolean
        ' Mirrors the output path, but reads the input/inout group table and stores it in
        ' InoutDevicesGroupMap.
        Dim objControllerGroupsDefinition As New ControllerInputDevicesGroupsDefinition

        Call Me.ReadControllerInputGroupDefinition(objControllerGroupsDefinition)

        If Me.m_boolLoadConfigProcessSucceded Then
            ' Uses the InoutDevicesGroup configuration type, not DevicesGroup as in the output
            ' path.
            DevicesGroupsDefinition.InoutDevicesGroupMap = CType(objControllerGroupsDefinition.GetConfiguration(ConfigurationData.ConfigurationType.InoutDevicesGroup), List(Of DeviceGroupDefinition))
        End If

        Return Me.m_boolLoadConfigProcessSucceded

    End Function


    ''' <summary>
    ''' Same sequence as the output group reader, but without the logger line before ReadData.
    ''' </summary>
    Private Sub ReadControllerInputGroupDefinition(ByRef objGrouDef As ControllerInputDevicesGroupsDefinition)
        Try
            objGrouDef.InitializeTable(m_objTablesPreferencesInitiator)

            If Me.GetCommandSize(objGrouDef) Then

                Me.m_boolLoadConfigProcessSucceded = objGrouDef.ReadData(m_intControllerNumber)
                If Me.m_boolLoadConfigProcessSucceded = True Then
                    objGrouDef.CopyData()
                End If
            Else
                Me.m_boolLoadConfigProcessSucceded = False
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "ReadControllerobjGrouDef",
                                       Me.m_intControllerNumber, objGrouDef.TableCmd, ex.ToString)
            Me.m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    '# End Regular Pattern 25/11/2007

    Public Overrides Function LoadIOMap() As Boolean
        ' Resets the shared flag so that an earlier failure elsewhere does not block this load.
        Me.m_boolLoadConfigProcessSucceded = True
        'Performance optimization
        ' The configurator keeps one flag a signature; the IO map is read when either changed.
        If (Me.m_objConfigurator.SignatureHasChanged(SignatureType.IO, "LoadIOMap") Or Me.m_objConfigurator.SignatureHasChanged(SignatureType.Program, "LoadIOMap")) Then

            'Get last io map from configurator object
            Dim objIOMap As New IOMap

            ' LoadOutputDevicesMap repeats the same signature check. Since the check has just
            ' found a change, it always reads here.
            Call Me.LoadOutputDevicesMap(objIOMap)

            ' Controllers with memory version below 8 keep inout devices in a separate sensors
            ' table. From version 8 the output device table also carries them. For example,
            ' version 7 reads both tables, while version 8 reads only the output table, which
            ' fills InoutDevicesMap as well.
            If Me.m_intControllerMemoryVersion < 8 Then
                Call Me.LoadInputDevicesMap(objIOMap)
            End If

            If Me.m_boolLoadConfigProcessSucceded = True Then
                'Update configurator'
                Me.m_objConfigurator.UpdateConfiguration(ConfigurationType.IOMap, objIOMap)
            End If

            '# Begin 20/01/2011
            'Just copy the official configurator object data to this devices groups manager object
            Me.m_objDevicesGroupsManager.LoadIOMap(CType(Me.m_objConfigurator.GetConfiguration(ConfigurationType.IOMap), IOMap))
            '# End 20/01/2011

            ' The signatures are saved only after a successful read, so a failed one is read again.
            If Me.m_boolLoadConfigProcessSucceded = True Then
                Me.m_objConfigurator.SaveSignature(SignatureType.IO)
                Me.m_objConfigurator.SaveSignature(SignatureType.Program)
            End If
        End If

        ' When neither signature changed, nothing is read, and the method returns True because of
        ' the reset above.
        Return Me.m_boolLoadConfigProcessSucceded
    End Function


    ''' <summary>
    ''' Checks the signatures itself, so it can be called alone. It does not reset the flag, so with
    ''' unchanged signatures it returns whatever the flag already held.
    ''' </summary>
    Public Overrides Function LoadOutputDevicesMap(ByRef IOMap As IOMap) As Boolean
        If (Me.m_objConfigurator.SignatureHasChanged(SignatureType.IO, "LoadOutputDevicesMap") Or Me.m_objConfigurator.SignatureHasChanged(SignatureType.Program, "LoadOutputDevicesMap")) = True Then

            Dim objFreeControllerMap As New ControllerOutputDeviceMap
            ' The reader overwrites the flag on every path, and the map lists below are filled
            ' only from a successful read.
            Me.ReadControllerDeviceMapFromController(objFreeControllerMap)

            If Me.m_boolLoadConfigProcessSucceded Then
                IOMap.OutputDevicesMap = CType(objFreeControllerMap.GetConfiguration(ConfigurationData.ConfigurationType.OutputDeviceMap), List(Of DeviceConfigData))

                ' Matches the version split in LoadIOMap: from memory version 8 the inout list
                ' comes from this same table.
                If Me.m_intControllerMemoryVersion >= 8 Then
                    IOMap.InoutDevicesMap = CType(objFreeControllerMap.GetConfiguration(ConfigurationData.ConfigurationType.InoutDeviceMap), List(Of DeviceConfigData))
                End If
            End If
        End If

        Return Me.m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' LoadMetadata is turned off before InitializeTable, as in the other table readers that set
    ''' it.
    ''' </summary>
    Private Sub ReadControllerDeviceMapFromController(ByRef DeviceMap As ControllerOutputDeviceMap)
        Try
            DeviceMap.LoadMetadata = False
            DeviceMap.InitializeTable(m_objTablesPreferencesInitiator)

            If Me.GetCommandSize(DeviceMap) Then

                Utilities.WriteLoggerFile("PlatinumPro", "ReadControllerDeviceMapFromController", m_intControllerNumber, 0, "Read From Controller Its Devices Installation Map")

                ' The ReadData result becomes the shared flag, so a failed read stops IOMap from
                ' being filled by the caller.
                Me.m_boolLoadConfigProcessSucceded = DeviceMap.ReadData(Me.m_intControllerNumber)

                If Me.m_boolLoadConfigProcessSucceded = True Then
                    DeviceMap.CopyData()
                End If
            Else
                Me.m_boolLoadConfigProcessSucceded = False

            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "ReadControllerDeviceMap",
                                       Me.m_intControllerNumber, DeviceMap.TableCmd, ex.ToString)
            Me.m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    '# Begin 16/01/2012
    '# Begin Regular Pattern 16/01/2012()

    Public Overrides Function LoadInputDevicesMap(ByRef IOMap As IOMap) As Boolean

        ' Used only for memory versions below 8 when called from LoadIOMap. Like the output map
        ' loader, it does not reset the flag.
        If (Me.m_objConfigurator.SignatureHasChanged(SignatureType.IO, "LoadInputDevicesMap") Or Me.m_objConfigurator.SignatureHasChanged(SignatureType.Program, "LoadInputDevicesMap")) = True Then

            Dim objSensorMap As New ControllerInputDevicesMap
            Call ReadControllerSensorsMap(objSensorMap)

            If Me.m_boolLoadConfigProcessSucceded = True Then
                IOMap.InoutDevicesMap = CType(objSensorMap.GetConfiguration(ConfigurationData.ConfigurationType.InoutDeviceMap), List(Of DeviceConfigData))
            End If

        End If

        Return Me.m_boolLoadConfigProcessSucceded

    End Function

    ''' <summary>
    ''' On every path the flag is overwritten: False when the size check fails, the ReadData result
    ''' otherwise, and False on an exception.
    ''' </summary>
    Private Sub ReadControllerSensorsMap(ByRef SensorsMap As ControllerInputDevicesMap)

        Try
            If Not Me.GetCommandSize(SensorsMap) Then
                Me.m_boolLoadConfigProcessSucceded = False
            Else
                SensorsMap.LoadMetadata = False
                SensorsMap.InitializeTable(Me.m_objTablesPreferencesInitiator)
                Me.m_boolLoadConfigProcessSucceded = SensorsMap.ReadData(Me.m_intControllerNumber)

                If Me.m_boolLoadConfigProcessSucceded Then
                    SensorsMap.CopyData()
                End If
            End If

        Catch ex As Exception
            ' The same error label as the output map reader. The table command separates the two
            ' in the log.
            Utilities.WriteErrorToFile("PlatinumPro", "ReadControllerDeviceMap", Me.m_intControllerNumber, SensorsMap.TableCmd, ex.ToString, 0)
            Me.m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    ''' <summary>
    ''' Order matters: install data must load first, because the vent/curtain step and the
    ''' configurator update depend on m_objProgramConfigData. The later steps run only if the
    ''' install load left the flag True.
    ''' </summary>
    Public Overrides Sub ReceiveOnce()
        Me.m_boolLoadConfigProcessSucceded = True
        Try
            Utilities.WriteLoggerFile("PlatinumPro", "ReceiveOnce", Me.m_intControllerNumber, 0, "Load Controller Configuration Install Data",
                                      0, True, False, "", False, False, "", True)
            ' This can throw the exception that LoadControllrtInstallData rethrows. It is caught
            ' below, logged, and the flag is set to False.
            Me.LoadControllrtInstallData()

            If Me.m_boolLoadConfigProcessSucceded = True Then
                Utilities.WriteLoggerFile("PlatinumPro", "ReceiveOnce", Me.m_intControllerNumber,
                                      0, "Set Controller Vent And Curtains Configuration",
                                      0, True, False, "", False, False, "", True
                                         )
                ' Runs between the install read and the configurator update, so whatever it
                ' changes in m_objProgramConfigData is included in the stored ControllerInstall
                ' configuration.
                Me.VentAndCurtainsLevelBL()
                Utilities.WriteLoggerFile("PlatinumPro", "ReceiveOnce", Me.m_intControllerNumber, 0, "After Setting Controller Vent And Curtains Configuration - Update Configurator Obj",
                                          0, True, False, "", False, False, "", True)
                'Update configurator'
                Me.m_objConfigurator.UpdateConfiguration(ConfigurationType.ControllerInstall, Me.m_objProgramConfigData)
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "ReceiveOnce", Me.m_intControllerNumber, 0, ex.ToString)
            Me.m_boolLoadConfigProcessSucceded = False
        End Try
    End Sub

    '# Begin 02/07/2013
    Private Sub UpdateControllerCurrentUnits(ByVal currentData As cProgramConfigData)
        ' Keeps the seven unit fields and m_objUnits in step with the controller's setup data, and
        ' sets m_boolUnitsChanged to report whether anything differed.
        Utilities.WriteLoggerFile("PlatinumPro", "UpdateControllerCurrentUnits", Me.m_intControllerNumber, 0, "Setup table changed. Updating units.",
                                  0, True, False, "", False, False, "", True)

        ' When m_boolIsDefaultUnitsWasInitialized is True, currentData is ignored: m_objUnits is
        ' built from the current fields only if it does not exist yet, and m_boolUnitsChanged is
        ' left as it was.
        If m_boolIsDefaultUnitsWasInitialized = True Then
            Utilities.WriteLoggerFile("PlatinumPro", "UpdateControllerCurrentUnits", Me.m_intControllerNumber, 0,
                                      "Set default units for gateway.", 0, True, False, "", False, False, "", False)
            If Me.m_objUnits Is Nothing Then
                Me.m_objUnits = New cUnits
                With Me.m_objUnits
                    .TemperatureUnit = Me._TemperatureUnit
                    .WeightUnit = Me._WeightUnit
                    .PressureUnit = Me._PressureUnit
                    .CapacityUnit = Me._CapcityUnit
                    .LengthUnit = Me._LengthUnit
                    .SpeedUnit = Me._SpeedUnit
                    .VolumeUnit = Me._VolumeUnit
                End With
            End If

            Exit Sub
        End If

        ' Any single difference replaces all seven fields. For example, if only the temperature
        ' unit changed, the other six are copied over unchanged and the flag becomes True.
        If (Me._TemperatureUnit <> currentData.TemperatureUnit) OrElse
            (Me._WeightUnit <> currentData.WeightUnit) OrElse
            (Me._PressureUnit <> currentData.PressureUnit) OrElse
            (Me._CapcityUnit <> currentData.CapacityUnit) OrElse
            (Me._LengthUnit <> currentData.LengthUnit) OrElse
            (Me._SpeedUnit <> currentData.SpeedUnit) OrElse
            (Me._VolumeUnit <> currentData.VolumeUnit) Then
            'Units changed. Update current data.
            Me.m_boolUnitsChanged = True
            Me._TemperatureUnit = currentData.TemperatureUnit
            Me._WeightUnit = currentData.WeightUnit
            Me._PressureUnit = currentData.PressureUnit
            Me._CapcityUnit = currentData.CapacityUnit
            Me._LengthUnit = currentData.LengthUnit
            Me._SpeedUnit = currentData.SpeedUnit
            Me._VolumeUnit = currentData.VolumeUnit
            Dim unitsMessage As String = String.Format("Temp: {0}, Weight: {1}, Pressure: {2}, Capacity: {3}, Length: {4}, Speed:{5}, Volume: {6}", Me._TemperatureUnit, Me._WeightUnit, Me.PressureUnit, Me._CapcityUnit, Me._LengthUnit, Me._SpeedUnit, Me._VolumeUnit)
            Utilities.WriteLoggerFile("PlatinumPro", "UpdateControllerCurrentUnits", Me.m_intControllerNumber, 0, "New units: " + unitsMessage,
                                      0, True, False, "", False, False, "", False)

            ' A new cUnits replaces the old one rather than updating it, so any reference held
            ' elsewhere keeps the previous units.
            Me.m_objUnits = New cUnits
            With Me.m_objUnits
                .TemperatureUnit = Me._TemperatureUnit
                .WeightUnit = Me._WeightUnit
                .PressureUnit = Me._PressureUnit
                .CapacityUnit = Me._CapcityUnit
                .LengthUnit = Me._LengthUnit
                .SpeedUnit = Me._SpeedUnit
                .VolumeUnit = Me._VolumeUnit
            End With
        Else
            Utilities.WriteLoggerFile("PlatinumPro", "UpdateControllerCurrentUnits", Me.m_intControllerNumber, 0, "Units did not changed.",
                                      0, True, False, "", False, False, "", False)
            ' Reached only on a comparison in which all seven units match.
            Me.m_boolUnitsChanged = False
        End If
    End Sub
    '# End 02/07/2013

    Private Sub LoadControllrtInstallData()

        ' The install table is read again only when the hardware signature changed. Otherwise the
        ' unit update and feed flags below use m_objProgramConfigData from an earlier load.
        If Me.m_objConfigurator.SignatureHasChanged(SignatureType.Hardware, "LoadControllrtInstallData") Then

            Utilities.WriteLoggerFile("PlatinumPro", "LoadControllrtInstallData", Me.m_intControllerNumber, 0,
                                      "On Load Controller Process, a SignatureType.Program Changed Detected",
                                      0, True, False, "", False, False, "", True)
            Dim l_objProgramConfigData As Object
            ' The table class depends on memory version: 15 or lower uses ProgramConfig, 16 or
            ' higher uses ProgramInstallConfig. Declaring it as Object lets the same late-bound
            ' calls serve both.
            If Me.m_intControllerMemoryVersion < 16 Then
                l_objProgramConfigData = New ProgramConfig
            Else
                l_objProgramConfigData = New ProgramInstallConfig
            End If
            Me.ReadProgramConfigFromController(l_objProgramConfigData)
            If Me.m_boolLoadConfigProcessSucceded = True Then
                'Update local member 'control data in ControllerConfiguration.Config manager'
                Try
                    'Update signature data
                    Me.m_objConfigurator.SaveSignature(SignatureType.Hardware)

                    ' The hardware signature is saved just before this point. If anything from
                    ' here on throws, the next load sees an unchanged signature and does not read
                    ' the table again.
                    Me.m_objProgramConfigData = CType(l_objProgramConfigData.ConfigData, cProgramConfigData)
                    ' A None flag is always written to the global settings and saved. Any other
                    ' value is saved only when it differs from the stored one, and only then is
                    ' m_boolIsSwitchChanged set to True. This method never clears that flag.
                    If Me.m_objProgramConfigData.SwitchChangeFlag = cProgramConfigData.GlobalSwitchChangeFlag.None Then
                        config_set.global_set.SwitchChangeFlag(Me.m_intControllerNumber) = cProgramConfigData.GlobalSwitchChangeFlag.None

                        config_set.Save()

                    Else
                        If config_set.global_set.SwitchChangeFlag(Me.m_intControllerNumber) <> Me.m_objProgramConfigData.SwitchChangeFlag Then
                            config_set.global_set.SwitchChangeFlag(Me.m_intControllerNumber) = Me.m_objProgramConfigData.SwitchChangeFlag
                            config_set.Save()
                            m_boolIsSwitchChanged = True
                        End If
                    End If

                    '# Begin 03/09/2014
                    'See also "SendDevicesSetupConfigToController" sub
                    If Me.m_intControllerMemoryVersion < 24 Then
                        ' Below memory version 24 the global ScaleMode comes from ScaleMode; from
                        ' 24 it comes from ScaleModeBro. In both cases None is stored as 0 and
                        ' saved every time.
                        If Me.m_objProgramConfigData.ScaleMode = ScaleMode.None Then
                            config_set.global_set.ScaleMode = 0
                            config_set.Save()
                        Else
                            If config_set.global_set.ScaleMode <> Me.m_objProgramConfigData.ScaleMode Then
                                config_set.global_set.ScaleMode = Me.m_objProgramConfigData.ScaleMode
                                config_set.Save()
                            End If
                        End If
                    Else
                        If Me.m_objProgramConfigData.ScaleModeBro = ScaleModeBro.None Then
                            config_set.global_set.ScaleMode = 0
                            config_set.Save()
                        Else
                            If config_set.global_set.ScaleMode <> Me.m_objProgramConfigData.ScaleModeBro Then
                                config_set.global_set.ScaleMode = Me.m_objProgramConfigData.ScaleModeBro
                                config_set.Save()
                            End If
                        End If
                    End If


                    ' FeedByQuantity is synced to the global settings only from memory version 22.
                    ' A zero is always written and saved, and other values only when they differ.
                    If Me.m_intControllerMemoryVersion >= 22 Then
                        If m_objProgramConfigData.FeedByQuantity = 0 Then
                            config_set.global_set.FeedByQuantity = 0
                            config_set.Save()
                        Else
                            If config_set.global_set.FeedByQuantity <> Me.m_objProgramConfigData.FeedByQuantity Then
                                config_set.global_set.FeedByQuantity = Me.m_objProgramConfigData.FeedByQuantity
                                config_set.Save()
                            End If
                        End If
                    End If

                    'Global Temp reminder switch
                    If Me.m_objProgramConfigData.TempReminderFlag = cProgramConfigData.GlobalSwitchChangeFlag.None Then
                        ' Follows the same pattern as SwitchChangeFlag, except that a differing
                        ' value sets m_boolIsTempReminder instead.
                        config_set.global_set.TempReminderFlag(Me.m_intControllerNumber) = cProgramConfigData.GlobalSwitchChangeFlag.None

                        config_set.Save()
                    Else
                        If config_set.global_set.TempReminderFlag(Me.m_intControllerNumber) <> Me.m_objProgramConfigData.TempReminderFlag Then
                            config_set.global_set.TempReminderFlag(Me.m_intControllerNumber) = Me.m_objProgramConfigData.TempReminderFlag
                            config_set.Save()
                            m_boolIsTempReminder = True
                        End If
                    End If

                Catch ex As Exception
                    Utilities.WriteErrorToFile("PlatinumPro", "LoadControllrtInstallData",
                                               Me.m_intControllerNumber, 0, ex.ToString)
                    ' The original exception is written only to the error file. The caller
                    ' receives this generic message, which ReceiveOnce catches.
                    Throw New Exception("While Copy Config Data to controller class!")
                End Try
            End If
        End If
        ' Runs whether or not the table was read again, so the units are rechecked against the
        ' current m_objProgramConfigData on every call.
        UpdateControllerCurrentUnits(m_objProgramConfigData)

        ' Only the values 1 and 2 switch feed-by-quantity on; 0 and any other value leave it off.
        Me.m_boolIsFeedByQuantity = If(Me.m_objProgramConfigData.FeedByQuantity = 1 Or Me.m_objProgramConfigData.FeedByQuantity = 2, True, False)
        Me.m_boolIsRestictedFeed = Me.m_objProgramConfigData.AdvanceFeed
        Me.m_enumNaturalVentilation = Me.m_objProgramConfigData.NaturalVentilation

    End Sub

    ''' <summary>
    ''' The table is passed as Object and every member is late-bound, so either program table class
    ''' works. Unlike the other readers, this one makes no GetCommandSize check.
    ''' </summary>
    Private Function ReadProgramConfigFromController(ByRef ProgramConfigTable As Object) As Boolean

        Try
            ProgramConfigTable.LoadMetadata = False
            ProgramConfigTable.InitializeTable(Me.m_objTablesPreferencesInitiator)
            ' The log line below is written after ReadData, whether or not the read succeeded.
            Me.m_boolLoadConfigProcessSucceded = ProgramConfigTable.ReadData(Me.m_intControllerNumber)

            Utilities.WriteLoggerFile("PlatinumPro", "ReadProgramConfigFromController", Me.m_intControllerNumber, 0, "Read From Controller Its Program Configuration Data")

            If Me.m_boolLoadConfigProcessSucceded = True Then
                ProgramConfigTable.CopyData()

                Dim objDataGridTable As New datagridTable
                '# Begin 01/08/2010
                'To hold the value of 'HouseMode as true just for the Bud5 file above v1.07.4, we need
                'to hold until replace the bug source will be found.
                Dim objControlMode As ControlModeBroiler = CType(Me.GetTableByClassType(GetType(ControlModeBroiler), False), ControlModeBroiler)
                '# End 01/08/2010
                ProgramConfigTable.ConfigData.BroodinZone = objControlMode.HouseMode

            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "ReadProgramConfigFromController", Me.m_intControllerNumber, 0,
                                       ex.ToString)
            Me.m_boolLoadConfigProcessSucceded = False
        End Try
        ' Returns the same shared flag that LoadControllrtInstallData checks next.
        Return Me.m_boolLoadConfigProcessSucceded
    End Function

    ''' <summary>
    ''' Fan capacity is read only when at least one output device is connected. History view items
    ''' load in every case.
    ''' </summary>
    Public Overrides Sub ReadControllerExtraConfigurationData()
        'Load controller fans capacity - CubicFeet or Meter³ per minute.
        'This data needed for displaying the controller fans ventilation capacity.
        'This data will be displayed in the 'Event log' screen under the description column.
        If Me.m_objDevicesGroupsManager.TotalOutputDevicesConnected(False) > 0 Then
            Me.ReadFanCapacity()
        End If

        'Load history view items
        Me.LoadHistoryViewItemsListFromFile()
    End Sub

    ''' <summary>
    ''' Failures here are silent and leave the load flag untouched. A failed size check or read
    ''' simply keeps the previous FansCapacity.
    ''' </summary>
    Protected Overridable Sub ReadFanCapacity()
        Dim objFanAirCapcity As New FanAirCapacity
        objFanAirCapcity.LoadMetadata = False
        objFanAirCapcity.InitializeTable(m_objTablesPreferencesInitiator)

        If Me.GetCommandSize(objFanAirCapcity) = True Then
            If objFanAirCapcity.ReadData(Me.m_intControllerNumber) = True Then
                objFanAirCapcity.CopyData()
                Me.m_objProgramConfigData.FansCapacity = objFanAirCapcity.CapacityData
            End If
        End If

    End Sub

    ''' <summary>
    ''' Reads the Hardware, IO, Program and Alarms signatures in one table and passes them on in
    ''' that order. The result is reported only through the return value, never through the shared
    ''' load flag.
    ''' </summary>
    Public Overrides Function GetControllerSignature(Optional ByVal SignatureHasChange As Boolean = False) As Boolean

        Dim objSignature As New SolnoLio.cSignature
        Dim strInfoMessage As String

        '# Begin 24/12/2012
        strInfoMessage = "Read Main Signatures (HARDWARE, IO, PROGRAM) From Controller"
        If SignatureHasChange = True Then
            strInfoMessage &= " Due To New Signature Read In Main Screen"
        End If
        '# End 24/12/2012

        Try
            ' The signature table's own size is written into the shared preferences object before
            ' InitializeTable uses it, and it stays there for the next table initialised with that
            ' object.
            m_objTablesPreferencesInitiator.TableSize = objSignature.TableSize
            objSignature.InitializeTable(m_objTablesPreferencesInitiator)
            Utilities.WriteLoggerFile("PlatinumPro", "GetControllerSignature", Me.m_intControllerNumber, 0, strInfoMessage)
            If objSignature.ReadData(Me.m_intControllerNumber) Then
                objSignature.CopyData()

                '# Begin 08/05/2013
                'Bug Founded If more one muliple controllers add into RNBL "Invalid signature" event error is shown on 
                'server events log window.
                If SignatureHasChange = True Then
                    ' When a changed signature was already seen, all stored signatures are
                    ' updated. Otherwise they are only set on the controller.
                    Me.UpdateAllSignatures(objSignature.GetSignature(SignatureType.Hardware), objSignature.GetSignature(SignatureType.IO), objSignature.GetSignature(SignatureType.Program), objSignature.GetSignature(SignatureType.Alarms))
                Else
                    Me.SetControllerSignatures(objSignature.GetSignature(SignatureType.Hardware), objSignature.GetSignature(SignatureType.IO), objSignature.GetSignature(SignatureType.Program), objSignature.GetSignature(SignatureType.Alarms))
                End If
                '# End 08/05/2013

                Return True
            Else
                ' A failed read returns False with no log entry, unlike the exception path below.
                Return False
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("PlatinumPro", "GetControllerSignature", Me.m_intControllerNumber, 0, ex.ToString)
            Return False
        End Try

    End Function

#End Region


End Class
