' The manager reads its folders from DalnoMex's shared settings, so the tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' A house with its own settings folder, and the shipped group definitions in its DB folder.
''' </summary>
Public Module TestHouse
    Public ReadOnly Root As String = Path.Combine(Path.GetTempPath(), "DevicesGroupsManagerTests_" & Guid.NewGuid().ToString("N"))
    Public Const DB_FILE As String = "ControllersDevicesGroups.db"
    Public Const TUNNEL_FAN As Short = 5
    Public Const TEMPERATURE As Short = 53
    Private m_boolReady As Boolean

    ''' <summary>Points DBFolder and SettingFolder at fresh folders and returns a house.</summary>
    Public Function NewHouse() As ControllerInfo
        If Not m_boolReady Then
            modConsts.LogsFolder = Path.Combine(Root, "Logs") & "/"
            Directory.CreateDirectory(modConsts.LogsFolder)
            Utilities.InitLogger("DevicesGroupsManagerTests", "1.0", 30)
            AddHandler AppDomain.CurrentDomain.DomainUnload, Sub()
                                                                 Try
                                                                     Directory.Delete(Root, True)
                                                                 Catch
                                                                 End Try
                                                             End Sub
            m_boolReady = True
        End If
        Dim strRun As String = Path.Combine(Root, Guid.NewGuid().ToString("N"))
        modConsts.DBFolder = Path.Combine(strRun, "DB") & "/"
        modConsts.SettingFolder = Path.Combine(strRun, "Setting") & "/"
        Directory.CreateDirectory(modConsts.DBFolder)
        File.Copy(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "DB", DB_FILE), modConsts.DBFolder & DB_FILE)
        Return New ControllerInfo With {.ControllerID = 4}
    End Function

    Public Function NewManager(House As ControllerInfo, Signature As String, Optional Kind As ControllerType = ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION) As cDevicesGroupsManager
        Return New cDevicesGroupsManager(Kind, "", House, modConsts.DBFolder, DB_FILE, Signature)
    End Function

    ''' <summary>
    ''' The controller's group map: tunnel fans (4 devices, relay groups) and temperature sensors (2).
    ''' </summary>
    Public Function GroupMap() As DevicesGroup
        Dim map As New DevicesGroup
        map.OutputDevicesGroupMap.Add(New DeviceGroupDefinition With {.GroupID = TUNNEL_FAN, .MaxDevicesForGroup = 4, .DeviceTypeForOutputIs = CType(InputDeviceTypeIs.ILT, OutputDeviceTypeIs)})
        map.InoutDevicesGroupMap.Add(New DeviceGroupDefinition With {.GroupID = TEMPERATURE, .MaxDevicesForGroup = 2, .DeviceTypeForInputIs = InputDeviceTypeIs.ILT})
        Return map
    End Function

    Public Function Names() As List(Of List(Of String))
        Return New List(Of List(Of String)) From {
            New List(Of String) From {"DeviceGroup_TunnelFan", "Tunnel Fan", "Ventilador de tunel"},
            New List(Of String) From {"TemperatureZone_Zone2", "Zone 2", "Zona 2"}}
    End Function

    ''' <summary>A relay of the IO map: device number is one-based, as the group screens count.</summary>
    Public Function Relay(GroupID As Short, DeviceNumber As Short, Channel As Short, Optional Card As RelayCardType = RelayCardType.NormalyOpen, Optional Slot As Short = 0) As DeviceConfigData
        Dim config As New DeviceConfigData With {.AbsChannel = Channel, .CardKind = CARD_KIND.OUTPUT_Relay, .CardType = Card, .CardSlotNumber = Slot}
        config.DeviceID.GroupID = CByte(GroupID)
        config.DeviceID.DeviceNumber = DeviceNumber - 1
        config.DeviceID.IOType = DeviceIOType.Relay
        Return config
    End Function

    ''' <summary>A manager with the group map merged and the given relays loaded from the IO map.</summary>
    Public Function LoadedManager(ParamArray Relays() As DeviceConfigData) As cDevicesGroupsManager
        Dim manager As cDevicesGroupsManager = NewManager(NewHouse(), "SIG1")
        manager.LoadDevicesGroupsDefinition(GroupMap(), Names())
        Dim map As New IOMap
        map.OutputDevicesMap.AddRange(Relays)
        manager.LoadIOMap(map)
        Return manager
    End Function
End Module
