' Loads the controller's input and output device-group definitions from an XML settings file into
' two cDevicesGroupsList collections, attaches devices from an IOMap, and answers questions about
' groups, devices, temperature zones and connected counts. Nearly every public method first points
' m_objWorkingList at one of the two lists through a SetWorkingList overload (by IO type, card
' kind, group name or device ID) and then reads it, so the selected list and the shared
' m_objDeviceIDParser carry over from one call to the next. The group lists exist only after the
' constructor's load succeeds, and LoadDevicesGroupsDefinition refines them against the
' controller's group map and edits the XML that SaveDeviceDefinition writes back. LoadIOMap
' connects the devices and caches the output totals that the display counters read, and zone
' display names need one of the multi-language setters first. Public calls number devices from
' one, while device IDs store them from zero.
Imports DalnoMex
Imports System.IO
Imports System.Xml


''' <summary>
''' Any method that reads m_objWorkingList without selecting a list itself sees whatever list the
''' previous call selected.
''' </summary>
Public Class cDevicesGroupsManager
    Implements IDisposable
    ''' <summary>
    ''' Index into the three two-slot total arrays: slot FOR_DISPLAY counts only groups with
    ''' DisplayOutsideLayoutScreen set, and slot FOR_TOTAL counts every output group.
    ''' </summary>
    Private Const FOR_DISPLAY As Short = 0
    Private Const FOR_TOTAL As Short = 1
    '
    Private m_objGroup As cDeviceGroup '
    ''' <summary>
    ''' Passed to IsPLatinumFamily when a fresh definition is loaded, to choose which family element
    ''' of the file is kept.
    ''' </summary>
    Private m_enumControllerType As ControllerType
    ''' <summary>
    ''' First names the file the constructor reads from, then is repointed to the per-signature
    ''' file, which SaveDeviceDefinition writes and DeleteOldFiles keeps.
    ''' </summary>
    Private m_strConfigFile As FileInfo '
    ''' <summary>
    ''' Per farm and house folder under the settings folder; the constructor creates it when the
    ''' definition is new, and DeleteOldFiles scans it.
    ''' </summary>
    Private m_strConfigPath As DirectoryInfo '
    Private m_objDevice As cDevice '
    Private m_enumRequestIOType As TypeOfIO
    ''' <summary>
    ''' Shared ID codec: assigning DeviceID exposes GroupID, a zero-based DeviceNumber and IOType,
    ''' and assigning the parts rebuilds DeviceID. Many methods set it and then read its parts, so
    ''' after any call it holds the last ID handled.
    ''' </summary>
    Private m_objDeviceIDParser As DeviceID '
    Private m_objIOMap As IOMap '
    ''' <summary>
    ''' Two slots indexed by TypeOfIO.INPUT and TypeOfIO.OUTPUT. They are filled at the end of the
    ''' constructor, so both stay Nothing if anything earlier in it throws.
    ''' </summary>
    Private m_arrayObjDeviceGroupLists(1) As cDevicesGroupsList '
    ''' <summary>
    ''' True when no per-signature file existed at construction. It decides which XML shape the
    ''' loader reads, whether AddElementToGroup writes anything, and whether SaveDeviceDefinition
    ''' saves.
    ''' </summary>
    Private m_boolNewGroupDefinition As Boolean
    Private m_objOutputGroupList As cDevicesGroupsList  '
    Private m_objInputGroupList As cDevicesGroupsList '
    ''' <summary>
    ''' The list chosen by the most recent SetWorkingList call. It holds the same objects as the
    ''' array slots, so changes made through it show in both.
    ''' </summary>
    Private m_objWorkingList As cDevicesGroupsList '
    ''' <summary>
    ''' Language used by the display-name lookups that take no language argument; English is also
    ''' their fallback when the name in this language is empty.
    ''' </summary>
    Private m_enumSelectedLanguageForDisplay As Lang = Lang.English
    ''' <summary>
    ''' Zone ID to zone key name, read from the TemperatureZone element. It stays Nothing when the
    ''' file has no such element, and the zone methods then fail inside their Try blocks and return
    ''' empty values.
    ''' </summary>
    Private m_listTemperatureZoneKeyName As Dictionary(Of Byte, String) '
    ''' <summary>
    ''' Filled by the multi-language setters. Each value is the name list whose first entry is
    ''' "TemperatureZone_" followed by the zone's key name.
    ''' </summary>
    Private m_listTemperatureZoneMultiLanguageNames As New Dictionary(Of Byte, List(Of String)) '
    ''' <summary>
    ''' Cached by LoadIOMap and summed by TotalOutputDevicesConnectedForDisplay; all slots read zero
    ''' until LoadIOMap has run.
    ''' </summary>
    Private m_listIntTotalConnectedRelays(1) As Short '
    Private m_listIntTotalConnectedAnalogOut(1) As Short
    Private m_listIntTotalConnectedVirtual(1) As Short '
    ''' <summary>
    ''' Root of the loaded XML, narrowed to the controller family element when the definition is
    ''' new. LoadDevicesGroupsDefinition edits it in place and SaveDeviceDefinition writes it out,
    ''' so a saved file has that family element as its root.
    ''' </summary>
    Private AllTypesElement As XElement '
    '
    Public Sub New(ByVal ControlType As ControllerType,
                   ByVal FarmName As String,
                   ByVal HouseInfo As ControllerInfo,
                   ByVal ConfigPath As String,
                   ByVal ConfigFileName As String,
                   ByVal Signature As String) '

        '
        Try
            '
            m_enumControllerType = ControlType
            '
            m_boolNewGroupDefinition = True
            '
            '
            If FarmName = "" Then
                ' With an empty farm name the folder becomes SettingFolder & "Farm_Touch\House_" &
                ' ControllerID & "\", so for controller 3 it ends in "Farm_Touch\House_3\".
                FarmName = "Touch"
            End If
            '
            ' Default Config Path in the setting folder
            '
            m_strConfigPath = New IO.DirectoryInfo(Modconsts.SettingFolder & "Farm_" & FarmName & "\House_" & HouseInfo.ControllerID & "\")
            '
            If IO.File.Exists(Modconsts.SettingFolder & "Farm_" & FarmName & "\House_" & HouseInfo.ControllerID & "\" & ConfigFileName.Replace("Groups.db", "Groups_" & Signature & ".db")) Then
                ' A per-signature file already exists, so it is read. It is in saved form, with
                ' the family element as root and MaxDevicesForGroup plus a device-type element in
                ' each group, which is the shape the not-new branches of the loader expect.
                m_boolNewGroupDefinition = False
                ' For example, ConfigFileName "XGroups.db" with Signature "S1" gives
                ' "XGroups_S1.db". If the name does not contain "Groups.db", Replace changes
                ' nothing and the plain name is used.
                m_strConfigFile = New IO.FileInfo(m_strConfigPath.FullName & ConfigFileName.Replace("Groups.db", "Groups_" & Signature & ".db"))
            Else
                ' With no per-signature file, the definition is read from DBFolder, and the house
                ' folder is created so that a later save has a directory to write into.
                m_strConfigFile = New IO.FileInfo(DBFolder & ConfigFileName)
                If IO.Directory.Exists(m_strConfigPath.FullName) = False Then
                    m_strConfigPath = New IO.DirectoryInfo(Modconsts.SettingFolder & "Farm_" & FarmName & "\House_" & HouseInfo.ControllerID & "\")
                    IO.Directory.CreateDirectory(m_strConfigPath.FullName)
                End If
            End If
            '
            LoadControllerDevicesGroupListFromFile()
            '
            ' Now change file name to be more specific with Signature to available setings from other windows sessions
            '
            m_strConfigFile = New IO.FileInfo(m_strConfigPath.FullName & ConfigFileName.Replace("Groups.db", "Groups_" & Signature & ".db"))
            '
            ' Delete old unformmatted files
            '
            DeleteOldFiles(m_strConfigPath)
            '
            m_arrayObjDeviceGroupLists(TypeOfIO.INPUT) = m_objInputGroupList
            ' Assigned only after loading and cleanup. The loader sets the two list fields only on
            ' success, so a failed load leaves these slots Nothing.
            m_arrayObjDeviceGroupLists(TypeOfIO.OUTPUT) = m_objOutputGroupList
            '
        Catch ex As Exception
            '
        End Try '
    End Sub

    ''' <summary>
    ''' Deletes every file in the folder whose full path, ignoring case, contains the text before
    ''' the first underscore of the prefix. The file currently named by m_strConfigFile is kept. The
    ''' constructor calls this after repointing m_strConfigFile to the per-signature file, so that
    ''' file survives while the unsuffixed copy and files for other signatures are removed.
    ''' </summary>
    Private Sub DeleteOldFiles(ByVal m_objConfigFolder As DirectoryInfo)
        '
        Try
            '
            Dim strComperrFileName As String = "ControllersDevicesGroups_"
            Dim DeviceTypeDir() As String = IO.Directory.GetFiles(m_objConfigFolder.FullName)
            ' "ControllersDevicesGroups_" cut at its underscore gives "ControllersDevicesGroups".
            Dim compareTo As String = strComperrFileName.Substring(0, strComperrFileName.IndexOf("_"))
            For Each OneFileName As String In DeviceTypeDir
                If OneFileName.ToUpper().Contains(compareTo.ToUpper()) Then
                    ' The keep test is an exact, case-sensitive comparison of full paths, unlike
                    ' the case-insensitive match above it.
                    If OneFileName <> m_strConfigFile.FullName Then
                        ' A file that cannot be deleted throws into the Catch, which ends the
                        ' loop, so files listed after it are left in place.
                        IO.File.Delete(OneFileName)
                    End If
                End If
            Next '
        Catch ex As Exception
            '
        End Try '
    End Sub
    Public WriteOnly Property SelectedLanguageForDisplay As Lang
        Set(value As Lang)
            m_enumSelectedLanguageForDisplay = value
        End Set
    End Property

    Public ReadOnly Property IOMap() As IOMap
        Get
            Return m_objIOMap
        End Get
    End Property

    ''' <summary>
    ''' Device ID that GroupNameForDisplay and GroupIDByDeviceID answer with "" or 0 without looking
    ''' at the lists.
    ''' </summary>
    Public ReadOnly Property NONE_DEVICE_ID As Integer
        Get
            Return 16776960
        End Get
    End Property
    '
    Public ReadOnly Property NewGroupDefinition As Boolean
        Get
            Return m_boolNewGroupDefinition
        End Get
    End Property
    '
    Private Function LoadControllerDevicesGroupListFromFile(Optional ByVal Signature As String = "") As Boolean
        '
        ' Load devices data from xml file
        '
        Dim listGroupDefinition As List(Of cDeviceGroup)
        '
        Try
            '
            If IO.File.Exists(m_strConfigFile.FullName) = False Then
                ' Returns True once both lists are built. It returns False when the file is
                ' missing or unreadable, or when a group element lacks a field or holds a value
                ' that cannot be converted. If the input part fails, the output list has already
                ' been assigned and the input list has not.
                Return False
            End If
            '
            Try
                AllTypesElement = XElement.Load(m_strConfigFile.FullName) '
                '
                If IsPLatinumFamily(m_enumControllerType) Then
                    ' A fresh definition file holds one element per controller family, and only
                    ' this controller's element is kept. Files in saved form already have that
                    ' element as their root, so they are not narrowed.
                    If m_boolNewGroupDefinition Then
                        AllTypesElement = AllTypesElement.Element("PLATINUM_PRO")
                    End If
                Else
                    If m_boolNewGroupDefinition Then
                        AllTypesElement = AllTypesElement.Element("AC_2000")
                    End If
                End If
            Catch ex As Exception
                '
                Return False
            End Try
            '
            ' Get all ZONE names
            '
            Try
                '
                Dim tempElement = AllTypesElement.Element("TemperatureZone")
                '
                If Not IsNothing(tempElement) Then
                    ' Each child supplies ZoneID, converted to Byte, and ZoneName. A duplicate
                    ' ZoneID, or an ID above 255, throws here and is caught, which leaves the zone
                    ' map unset while group loading continues.
                    m_listTemperatureZoneKeyName = (From x In tempElement.Elements()
                                                Select ZoneID = CByte(x.Element("ZoneID").Value),
                                                ZoneKeyName = (x.Element("ZoneName").Value)).ToDictionary(Function(x) x.ZoneID, Function(x) x.ZoneKeyName)
                    '
                End If
            Catch ex As Exception
                '
            End Try
            '
            ' Get all OUTPUT DEVICES groups (Groups ID and name)
            '
            Try
                ' The fresh format carries only the name, display flag and ID;
                ' LoadDevicesGroupsDefinition fills in the maximum and device type afterwards. The
                ' saved format already carries both.
                If m_boolNewGroupDefinition Then
                    listGroupDefinition = (From el In AllTypesElement.Elements("OutputDevicesGroups").Elements()
                                        Select New cDeviceGroup With {
                                             .KeyName = el.Element("GroupName").Value,
                                             .DisplayOutsideLayoutScreen = CBool(el.Element("DisplayOutsideLayoutScreen").Value),
                                             .GroupID = CByte(el.Element("GroupID").Value)}).ToList()
                Else
                    ' Enum.Parse throws on a type name that OutputDeviceTypeIs lacks, and that
                    ' fails the whole load.
                    listGroupDefinition = (From el In AllTypesElement.Elements("OutputDevicesGroups").Elements()
                                        Select New cDeviceGroup With {
                                            .KeyName = el.Element("GroupName").Value,
                                            .DisplayOutsideLayoutScreen = CBool(el.Element("DisplayOutsideLayoutScreen").Value),
                                            .GroupMaxDevices = CShort(el.Element("MaxDevicesForGroup").Value),
                                            .OutputDeviceTypeIs = [Enum].Parse(GetType(OutputDeviceTypeIs), el.Element("OutputDeviceTypeIs").Value),
                                            .GroupID = CByte(el.Element("GroupID").Value)}).ToList()
                End If
                '
                m_objOutputGroupList = New cDevicesGroupsList(listGroupDefinition)
                ' Get all INPUT DEVICES groups (Groups ID and name)
                '
                If m_boolNewGroupDefinition Then
                    listGroupDefinition = (From el In AllTypesElement.Elements("InputDevicesGroups").Elements()
                                        Select New cDeviceGroup With {
                                            .KeyName = el.Element("GroupName").Value,
                                            .DisplayOutsideLayoutScreen = CBool(el.Element("DisplayOutsideLayoutScreen").Value),
                                            .GroupID = CByte(el.Element("GroupID").Value)}).ToList()
                Else
                    ' Same saved-format read for inputs, with the type parsed as
                    ' InputDeviceTypeIs.
                    listGroupDefinition = (From el In AllTypesElement.Elements("InputDevicesGroups").Elements()
                                        Select New cDeviceGroup With {
                                            .KeyName = el.Element("GroupName").Value,
                                            .DisplayOutsideLayoutScreen = CBool(el.Element("DisplayOutsideLayoutScreen").Value),
                                            .GroupMaxDevices = CShort(el.Element("MaxDevicesForGroup").Value),
                                            .InputDeviceTypeIs = [Enum].Parse(GetType(InputDeviceTypeIs), el.Element("InputDeviceTypeIs").Value),
                                            .GroupID = CByte(el.Element("GroupID").Value)}).ToList()
                End If
                '
                m_objInputGroupList = New cDevicesGroupsList(listGroupDefinition)
            Catch ex As Exception
                '
                Return False
            End Try
            '
            Return True
        Catch ex As Exception
            '
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Requires m_objDevice and the working list to be set beforehand. It writes the flag through
    ''' the device's own group and ID, then disposes m_objDevice.
    ''' </summary>
    Private Sub UpdateDeviceActiveStatus(ByVal ActiveOrNot As Boolean)
        '
        m_objWorkingList.Item(m_objDevice.GroupID).DeviceActive(CShort(m_objDevice.ID)) = ActiveOrNot '
        '
        Utilities.DisposeObject(m_objDevice)
    End Sub

    ''' <summary>
    ''' The core selector; every other overload finishes by writing m_objWorkingList.
    ''' </summary>
    Private Sub SetWorkingList(ByVal IOType As TypeOfIO)
        m_objWorkingList = m_arrayObjDeviceGroupLists(IOType)
    End Sub

    ''' <summary>
    ''' NONE names no list: the group is then looked for by its name, among the outputs first.
    ''' </summary>
    Private Sub SetWorkingList(ByVal GroupName As String, ByVal IOType As TypeOfIO)
        ' When the outputs lack the name, the input list is chosen even if it lacks the name too,
        ' so callers still test ContainsGroup afterwards.
        If IOType = TypeOfIO.NONE Then
            IOType = If(m_arrayObjDeviceGroupLists(TypeOfIO.Output) IsNot Nothing AndAlso m_arrayObjDeviceGroupLists(TypeOfIO.Output).ContainsGroup(GroupName), TypeOfIO.Output, TypeOfIO.Input)
        End If
        SetWorkingList(IOType)
    End Sub

    ''' <summary>
    ''' INPUT_CRH, OUTPUT_Relay and Therapy cards select the output list, and every other card kind
    ''' selects the inputs, as decided by GetTypeOfIOFromCardKind.
    ''' </summary>
    Private Sub SetWorkingList(ByVal CardKind As CARD_KIND)
        Dim TypeOfIOForWork As TypeOfIO
        TypeOfIOForWork = GetTypeOfIOFromCardKind(CardKind)
        m_objWorkingList = m_arrayObjDeviceGroupLists(TypeOfIOForWork)
    End Sub

    ''' <summary>
    ''' Also loads m_objDeviceIDParser with the ID, and callers then read GroupID and DeviceNumber
    ''' from it. The list itself comes from the IO type that cDevice.ParseDeviceID extracts from the
    ''' ID.
    ''' </summary>
    Private Sub SetWorkingList(ByVal DeviceID As UInt32)
        '
        m_objDeviceIDParser.DeviceID = DeviceID
        m_objWorkingList = m_arrayObjDeviceGroupLists(cDevice.ParseDeviceID(DeviceID, DeviceIDParts.GroupTypeOfIO))
    End Sub
    ''' <summary>
    ''' Maps a card kind to the device-type values its groups may carry, stored as bytes. Callers
    ''' cast these to InputDeviceTypeIs or OutputDeviceTypeIs depending on the list, so for outputs
    ''' the same numbers are read as output types. A kind not listed here gives an empty list, and
    ''' the name queries then return nothing.
    ''' </summary>
    Private Function DeviceTypeIs(ByVal CardKind As CARD_KIND) As List(Of Byte)

        Dim DeviceLst As New List(Of Byte)

        If CardKind = CARD_KIND.Current_Local_Temp Then
            DeviceLst.AddRange(New Byte() {InputDeviceTypeIs.ILT})
        End If
        '
        If CardKind = CARD_KIND.Current_Trans_Temp Then
            DeviceLst.AddRange(New Byte() {InputDeviceTypeIs.ILC})
        End If
        '
        If CardKind = CARD_KIND.INPUT_CRH Then
            DeviceLst.AddRange(New Byte() {InputDeviceTypeIs.PIT, InputDeviceTypeIs.GCA, InputDeviceTypeIs.GCH, InputDeviceTypeIs.MAM})
        End If
        '
        If CardKind = CARD_KIND.OUTPUT_Relay Then
            ' Relay cards give three types, so output lookups for OUTPUT_Relay match groups whose
            ' output type has any of these three numeric values.
            DeviceLst.AddRange(New Byte() {InputDeviceTypeIs.ILT, InputDeviceTypeIs.GCA, InputDeviceTypeIs.MAM})
        End If
        '
        If CardKind = CARD_KIND.INPUT_Pressure Then
            DeviceLst.AddRange(New Byte() {InputDeviceTypeIs.PIT})
        End If
        '
        '
        If CardKind = CARD_KIND.Therapy Then
            DeviceLst.AddRange(New Byte() {InputDeviceTypeIs.MAM, InputDeviceTypeIs.GCH})
        End If


        Return DeviceLst

    End Function
    ''' <summary>
    ''' Does something only for a new definition. It finds the XML group element whose GroupID text
    ''' matches and appends MaxDevicesForGroup plus InputDeviceTypeIs or OutputDeviceTypeIs, which
    ''' gives the shape the saved-format loader reads. If no element matches, the (0) index throws
    ''' and the caller's per-group Try absorbs it. Calling it twice for one group appends the
    ''' children twice.
    ''' </summary>
    Private Sub AddElementToGroup(ByVal GroupsElements As XElement, ByVal device As DeviceGroupDefinition, ByVal TypeOfIO As TypeOfIO)

        If m_boolNewGroupDefinition Then
            Dim el As XElement = (From element In GroupsElements.Elements Where element.<GroupID>.Value = device.GroupID Select element)(0)

            el.Add(<MaxDevicesForGroup><%= device.MaxDevicesForGroup %></MaxDevicesForGroup>)
            If TypeOfIO = TypeOfIO.INPUT Then
                el.Add(<InputDeviceTypeIs><%= device.DeviceTypeForInputIs %></InputDeviceTypeIs>)
            Else
                el.Add(<OutputDeviceTypeIs><%= device.DeviceTypeForOutputIs %></OutputDeviceTypeIs>)
            End If

        End If


    End Sub
    '
    Private Function GetTypeOfIOFromCardKind(ByVal CardKind As CARD_KIND) As TypeOfIO
        ' The same split that SetWorkingList(CARD_KIND) uses;
        ' NumberOfDevicesConnectedInCardByGroup repeats it inline.
        If CardKind = CARD_KIND.INPUT_CRH Or CardKind = CARD_KIND.OUTPUT_Relay Or CardKind = CARD_KIND.Therapy Then
            Return TypeOfIO.OUTPUT
        Else
            Return TypeOfIO.INPUT
        End If
    End Function
    '
    Private Function GetTypeOfIOFromDeviceIOType(ByVal DeviceIOType As DeviceIOType) As TypeOfIO
        ' VIRTUAL devices are kept in the output list together with OUTPUT devices.
        If DeviceIOType = DeviceIOType.OUTPUT Or DeviceIOType = DeviceIOType.VIRTUAL Then
            Return TypeOfIO.OUTPUT
        Else
            Return TypeOfIO.INPUT
        End If
    End Function
    ''' <summary>
    ''' Reconciles the loaded groups with the controller's group map, outputs first and then inputs.
    ''' Groups whose ID the map lacks are dropped from both the list and the XML. Each map entry
    ''' with a nonzero ID sets its group's multi-language names, maximum and device type and, for a
    ''' new definition, extends the group's XML element. Each entry has its own Try, so an entry
    ''' whose ID the list lacks is skipped and the method still returns True.
    ''' </summary>
    Public Function LoadDevicesGroupsDefinition(ByVal DevicesGroupMap As DalnoMex.DevicesGroup, ByVal GroupsMultiLangaugeNames As List(Of List(Of String))) As Boolean
        '
        ' For each group ID check if it exsists in the map. If not it means
        ' that group was removed from group definiton!
        '
        Try
            '
            SetWorkingList(TypeOfIO.OUTPUT)
            '
            For Each device In m_objWorkingList
                '
                Dim h = (From g In DevicesGroupMap.OutputDevicesGroupMap Where g.GroupID = device.GroupID).FirstOrDefault
                '
                If h.GroupID = 0 Then
                    '
                    ' Remove current group from collection 
                    '
                    m_objWorkingList.Remove(device.GroupID)
                    '
                    ' Remove group from xml configuration file.
                    '
                    Dim el As XElement = (From element In AllTypesElement.Element("OutputDevicesGroups").Elements Where element.<GroupID>.Value = device.GroupID Select element)(0)
                    ' Removing the element keeps a later SaveDeviceDefinition from writing the
                    ' dropped group back out. The (0) index throws if the XML has no element with
                    ' that ID.
                    el.Remove()
                    '
                End If
                '
            Next


            ' Entries with GroupID 0 are ignored.
            For Each el As DeviceGroupDefinition In DevicesGroupMap.OutputDevicesGroupMap
                '
                If el.GroupID > 0 Then
                    '
                    Try

                        ' Name lists are matched on their first entry, "DeviceGroup_" followed by
                        ' the group's key name. For example, key "Heater" picks the list that
                        ' starts with "DeviceGroup_Heater".
                        Dim GroupNames = (From name In GroupsMultiLangaugeNames Where name.Item(0) = "DeviceGroup_" & m_objWorkingList(el.GroupID).KeyName).FirstOrDefault
                        '

                        If GroupNames Is Nothing Then
                            ' With no translation, the key name serves as both entries, for
                            ' example {"Heater", "Heater"}.
                            GroupNames = New List(Of String) From {m_objWorkingList(el.GroupID).KeyName, m_objWorkingList(el.GroupID).KeyName}
                        End If
                        m_objWorkingList(el.GroupID).SetMuliLangNames(GroupNames)

                        '
                        '
                        ' Updtae group definition 
                        '
                        m_objWorkingList(el.GroupID).GroupMaxDevices = el.MaxDevicesForGroup
                        ' Overwrites the type the loader read, so in the saved format the map's
                        ' values replace the file's.
                        m_objWorkingList(el.GroupID).OutputDeviceTypeIs = el.DeviceTypeForOutputIs
                        '
                        ' Add new DeviceGroup element to xml file
                        '
                        AddElementToGroup(AllTypesElement.Element("OutputDevicesGroups"), el, TypeOfIO.OUTPUT)
                        '
                    Catch ex As Exception
                        '
                    End Try
                End If

                '
            Next
            '


            SetWorkingList(TypeOfIO.INPUT)
            For Each device In m_objWorkingList
                Dim h = (From g In DevicesGroupMap.InoutDevicesGroupMap Where g.GroupID = device.GroupID).FirstOrDefault
                ' Input groups absent from the map are dropped from the list and the XML, as the
                ' outputs were.
                If h.GroupID = 0 Then

                    ' Remove current group from collection 
                    m_objWorkingList.Remove(device.GroupID)

                    ' Remove group from xml configuration file.
                    Dim el As XElement = (From element In AllTypesElement.Element("InputDevicesGroups").Elements Where element.<GroupID>.Value = device.GroupID Select element)(0)
                    el.Remove()

                End If
            Next


            '
            '
            ' Get new devices addedd to configuration file
            '
            For Each el As DeviceGroupDefinition In DevicesGroupMap.InoutDevicesGroupMap

                ' The same per-entry update runs for the input map, writing InputDeviceTypeIs
                ' instead.
                If el.GroupID > 0 Then

                    '
                    Try

                        Dim GroupNames = (From name In GroupsMultiLangaugeNames Where name.Item(0) = "DeviceGroup_" & m_objWorkingList(el.GroupID).KeyName).FirstOrDefault

                        If GroupNames Is Nothing Then
                            GroupNames = New List(Of String) From {m_objWorkingList(el.GroupID).KeyName, m_objWorkingList(el.GroupID).KeyName}
                        End If
                        m_objWorkingList(el.GroupID).SetMuliLangNames(GroupNames)

                        ' Updtae group definition 
                        '
                        m_objWorkingList(el.GroupID).GroupMaxDevices = el.MaxDevicesForGroup
                        m_objWorkingList(el.GroupID).InputDeviceTypeIs = el.DeviceTypeForInputIs
                        '
                        ' Add new DeviceGroup element to xml file
                        '
                        AddElementToGroup(AllTypesElement.Element("InputDevicesGroups"), el, TypeOfIO.INPUT)
                        '
                    Catch ex As Exception
                        '
                    End Try
                End If
            Next
            '
            Return True

        Catch ex As Exception
            ' Only failures outside the per-entry Try blocks reach here, for example when the XML
            ' has no element for a group being dropped.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Writes AllTypesElement, already narrowed and edited, to the per-signature path. Only a new
    ''' definition is written, so an existing per-signature file is never overwritten, and the call
    ''' returns False in that case.
    ''' </summary>
    Public Function SaveDeviceDefinition() As Boolean
        '
        ' Save config values to device flile
        '
        If m_boolNewGroupDefinition Then
            Try
                ' When the definition is new, the constructor has already created the house
                ' folder, so the target directory exists.
                AllTypesElement.Save(m_strConfigFile.FullName)
                Return True
            Catch ex As Exception
                Return False
            End Try
        Else
            Return False
        End If '
    End Function

    ''' <summary>
    ''' Empties every group in both lists, keeps the map, then attaches the output devices and the
    ''' input devices, caching the output totals between the two passes. Each device has its own
    ''' Try, so a failure skips only that device. The method returns False only when something
    ''' outside those blocks fails, for example a list that was never loaded.
    ''' </summary>
    Public Function LoadIOMap(ByVal IOMap As IOMap) As Boolean
        Dim key As String
        Dim DeviceLoop As DeviceConfigData
        Dim devNumb As Short = 0
        '
        Try
            '
            ' Reset all output Devices groups to zero devices in group
            '
            m_objInputGroupList.ClearGroupsData()
            ' The clearing runs before any device is attached, so calling this again rebuilds the
            ' connections from the new map instead of adding to the old ones.
            m_objOutputGroupList.ClearGroupsData()
            '
            SetWorkingList(TypeOfIO.OUTPUT)
            '
            m_objIOMap = IOMap  '
            '   
            ' Connect output devices to groups based on map
            '
            ' The Try sits inside the loop, so one failing device is skipped and later devices
            ' are still connected.
            For Each DeviceLoop In m_objIOMap.OutputDevicesMap
                Try
                    ' Besides reading the name, this call picks the list from the IO type inside
                    ' the ID and loads the parser, and ConnectDevice below uses that list. An ID
                    ' whose group the list lacks throws here, which skips that device.
                    key = Me.GroupKeyName(DeviceLoop.DeviceID.DeviceID)
                    devNumb = DeviceLoop.DeviceID.DeviceNumber + 1
                    ConnectDevice(DeviceLoop.DeviceID.DeviceID, DeviceLoop)
                Catch ex As Exception
                    '
                End Try
            Next
            '
            ' Create Global Output collection count for display
            '
            m_listIntTotalConnectedRelays(FOR_DISPLAY) = TotalRelaysConnectedForDisplay()
            ' The ForDisplay counters are called without SetList, so they read the list the loop
            ' left selected. The plain totals select the output list themselves.
            m_listIntTotalConnectedRelays(FOR_TOTAL) = TotalRelaysConnected()
            m_listIntTotalConnectedAnalogOut(FOR_DISPLAY) = TotalAnalogOutConnectedForDisplay()
            m_listIntTotalConnectedAnalogOut(FOR_TOTAL) = TotalAnalogOutConnected()
            m_listIntTotalConnectedVirtual(FOR_DISPLAY) = TotalVirtualConnectedForDisplay()
            m_listIntTotalConnectedVirtual(FOR_TOTAL) = TotalVirtualConnected()
            '
            SetWorkingList(TypeOfIO.INPUT)
            '
            For Each DeviceLoop In m_objIOMap.InoutDevicesMap
                ' Same per-device attach for inputs; no totals are cached for this pass.
                Try
                    key = Me.GroupKeyName(DeviceLoop.DeviceID.DeviceID)
                    devNumb = DeviceLoop.DeviceID.DeviceNumber + 1

                    ConnectDevice(DeviceLoop.DeviceID.DeviceID, DeviceLoop)
                Catch ex As Exception
                    '
                End Try
            Next
            '
            Return True
        Catch ex As Exception
            '
            Return False
        End Try
    End Function
    '
    '
    '
    Public Sub ConnectDevice(DeviceGroupName As String, DeviceNumber As Short, ConfigData As DeviceConfigData)
        '
        SetWorkingList(ConfigData.InputOrOutput)
        ' ConfigData.InputOrOutput picks the list; DeviceNumber is passed through one-based.
        m_objWorkingList.Item(DeviceGroupName).ConnectDevice(DeviceNumber, ConfigData)
    End Sub
    '
    '
    '
    Public Sub ConnectDevice(DeviceGroupID As Byte, DeviceNumber As Short, ConfigData As DeviceConfigData)
        '
        SetWorkingList(ConfigData.InputOrOutput)
        ' CShort widens the byte ID so that the Short overload of Item is called.
        m_objWorkingList.Item(CShort(DeviceGroupID)).ConnectDevice(DeviceNumber, ConfigData)
    End Sub
    '
    '
    '
    Public Sub ConnectDevice(DeviceID As UInt32, ByVal ConfigData As DeviceConfigData)
        '
        m_objDeviceIDParser.DeviceID = DeviceID
        ' Uses the current working list without selecting one, so the caller must first select the
        ' list that matches the ID, as LoadIOMap does through GroupKeyName. The parser's
        ' zero-based number becomes one-based, so number 0 in the ID is device 1.
        m_objWorkingList.Item(m_objDeviceIDParser.GroupID).ConnectDevice(m_objDeviceIDParser.DeviceNumber + 1, ConfigData)
        ' Records in that slot the IO type carried in the ID.
        m_objWorkingList.Item(m_objDeviceIDParser.GroupID).GroupIOType(m_objDeviceIDParser.DeviceNumber + 1) = m_objDeviceIDParser.IOType
    End Sub
    '
    '
    '
    Public Sub DisconnectDevice(DeviceGroupName As String, DeviceNumber As Short, TypeOfIO As TypeOfIO)
        '
        Me.SetWorkingList(TypeOfIO)
        ' The list is chosen by the TypeOfIO argument alone, not by the group name.
        m_objWorkingList.Item(DeviceGroupName).DisconnectDevice(DeviceNumber)
    End Sub
    '
    '
    '
    Public Sub DisconnectDevice(DeviceGroupID As Byte, DeviceNumber As Short, TypeOfIO As TypeOfIO)
        '
        Me.SetWorkingList(TypeOfIO)
        m_objWorkingList.Item(CShort(DeviceGroupID)).DisconnectDevice(DeviceNumber)
    End Sub
    '
    '
    '
    Public Sub DisconnectDevice(DeviceID As UInt32, ByVal CardAttrib As CardAttribute)
        '
        Me.SetWorkingList(CardAttrib.InputOrOutput)
        ' The list is selected from the card attribute before the ID is parsed.
        m_objDeviceIDParser.DeviceID = DeviceID
        ' Delegates with the one-based number. The delegate selects the same list again before
        ' disconnecting.
        Me.DisconnectDevice(m_objDeviceIDParser.GroupID, CShort(m_objDeviceIDParser.DeviceNumber + 1), CardAttrib.InputOrOutput)
    End Sub
    '
    '
    '
    Public Function IsDeviceConnected(DeviceGroupName As String, DeviceNumber As Short, ByVal TypeOfIO As TypeOfIO) As Boolean
        '
        SetWorkingList(TypeOfIO)
        ' An unknown group name gives False instead of throwing.
        If m_objWorkingList.ContainsGroup(DeviceGroupName) = False Then
            Return False
        End If
        Return m_objWorkingList.Item(DeviceGroupName).IsDeviceConnect(DeviceNumber)
    End Function
    '
    '
    '
    Public Function IsDeviceConnected(DeviceGroupName As String, ByVal TypeOfIO As TypeOfIO) As Boolean
        '
        '
        SetWorkingList(TypeOfIO)
        If m_objWorkingList.ContainsGroup(DeviceGroupName) = False Then
            Return False
        Else
            ' Connected means the group has at least one entry in ConnectedDevices, whatever the
            ' device number.
            Return (m_objWorkingList.Item(DeviceGroupName).ConnectedDevices.Count > 0)
        End If
    End Function
    '
    '
    '
    Public Function GetFastMainScreenDeviceConnected(DeviceGroupName As String, ByVal TypeOfIO As TypeOfIO) As Integer
        '
        '
        SetWorkingList(TypeOfIO)
        ' Unlike the IsDeviceConnected overloads, this makes no ContainsGroup check before reading
        ' the group.
        Return m_objWorkingList.Item(DeviceGroupName).ConnectedDevices.Count
    End Function
    '
    '
    '
    Public Function IsDeviceConnected(DeviceGroupID As Short, DeviceNumber As Short, TypeOfIO As TypeOfIO) As Boolean
        '
        SetWorkingList(TypeOfIO)
        ' The ID overload of ContainsGroup is used, so an unknown ID also gives False.
        If m_objWorkingList.ContainsGroup(DeviceGroupID) = False Then
            Return False
        End If
        Return m_objWorkingList.Item(DeviceGroupID).IsDeviceConnect(DeviceNumber)
    End Function

    Public Function IsDeviceConnected(ByVal DeviceID As UInt32) As Boolean
        '
        SetWorkingList(DeviceID)
        ' The parser's zero-based number is shifted to the one-based form the group expects.
        Return m_objWorkingList.Item(m_objDeviceIDParser.GroupID).IsDeviceConnect(m_objDeviceIDParser.DeviceNumber + 1)
    End Function
    '
    '
    '
    Public Function ToDeviceID(DeviceGroupID As Short, DeviceNumber As Short, DeviceIOType As DeviceIOType) As Long
        '
        m_objDeviceIDParser.DeviceNumber = DeviceNumber - 1
        ' Numbers are one-based here and zero-based inside the ID, so device 1 is stored as 0. The
        ' IO type is reduced to its list type first, so VIRTUAL is encoded as output.
        m_objDeviceIDParser.GroupID = DeviceGroupID
        m_objDeviceIDParser.IOType = GetTypeOfIOFromDeviceIOType(DeviceIOType)
        ' The composed ID is read back from the parser after all three parts have been set.
        Return m_objDeviceIDParser.DeviceID
    End Function
    '
    '
    '
    Public Function ToDeviceID(DeviceGroupName As String, DeviceNumber As Short, DeviceIOType As DeviceIOType) As Long
        '
        m_objDeviceIDParser.DeviceNumber = DeviceNumber - 1
        '
        m_objDeviceIDParser.IOType = DeviceIOType
        ' Here the IO type goes into the ID as given, and the group ID is looked up by name in the
        ' list for that type. GetGroupID leaves that list selected.
        m_objDeviceIDParser.GroupID = GetGroupID(DeviceGroupName, GetTypeOfIOFromDeviceIOType(DeviceIOType))
        Return m_objDeviceIDParser.DeviceID
    End Function

    ''' <summary>
    ''' By name and one-based number alone: the ID of that device in the first list that holds the
    ''' group, inputs before outputs, with the IO type the device map gave it; 0 when neither does.
    ''' </summary>
    Public Function ToDeviceID(DeviceGroupName As String, DeviceNumber As Short) As Long
        For Each IOType As TypeOfIO In {TypeOfIO.Input, TypeOfIO.Output}
            If m_arrayObjDeviceGroupLists(IOType) IsNot Nothing AndAlso m_arrayObjDeviceGroupLists(IOType).ContainsGroup(DeviceGroupName) Then
                ' DeviceNumber 0 makes CUShort(-1) throw OverflowException, and nothing here
                ' catches it.
                Return m_arrayObjDeviceGroupLists(IOType).Item(DeviceGroupName).DeviceID(CUShort(DeviceNumber - 1))
            End If
        Next
        Return 0
    End Function

    ''' <summary>
    ''' Pairs each zone key name with the name list whose first entry is "TemperatureZone_" followed
    ''' by that key name. For example, zone 2 with key "Z2" gets the list that starts with
    ''' "TemperatureZone_Z2". Zones with no matching list get no entry, and ZoneDisplayName then
    ''' returns "" for them.
    ''' </summary>
    Public Sub SetDevicesMultiLanguageNames(ByVal DevicesMultiLanguageNames As List(Of List(Of String)))
        Try
            '
            Dim languageList As List(Of String)
            For ndx As Integer = 0 To m_listTemperatureZoneKeyName.Count - 1
                '
                Dim index As Integer = ndx
                ' Keys and Values are read at the same position, so each list is stored under its
                ' own zone ID.
                languageList = (From name In DevicesMultiLanguageNames Where name.Item(0) = "TemperatureZone_" & m_listTemperatureZoneKeyName.Values(index)).FirstOrDefault
                '
                If Not languageList Is Nothing Then
                    ' Dictionary.Add throws for a zone that is already present, for example on a
                    ' second call. The Catch then ends the loop, leaving the later zones
                    ' unchanged.
                    Me.m_listTemperatureZoneMultiLanguageNames.Add(Me.m_listTemperatureZoneKeyName.Keys(index), languageList)
                End If
            Next
            '
        Catch ex As Exception
            '
        End Try
    End Sub
    ''' <summary>
    ''' Returns False for an unknown group or any exception, and True after the flag is written.
    ''' </summary>
    Public Function UpdateDeviceActiveStatus(ByVal DeviceGroupID As Short, ByVal DeviceNumber As Short, ByVal ActiveOrNot As Boolean, ByVal TypeOfIO As TypeOfIO) As Boolean
        Try
            SetWorkingList(TypeOfIO)
            If Not m_objWorkingList.ContainsGroup(DeviceGroupID) Then
                Return (False)
            End If

            m_objWorkingList.Item(DeviceGroupID).DeviceActive(DeviceNumber) = ActiveOrNot '

            Return (True)
        Catch ex As Exception
            Return (False)
        End Try
    End Function
    ''' <summary>
    ''' The name form of the overload above, with the same False results.
    ''' </summary>
    Public Function UpdateDeviceActiveStatus(ByVal DeviceGroupName As String, ByVal DeviceNumber As Short, ByVal ActiveOrNot As Boolean, ByVal TypeOfIO As TypeOfIO) As Boolean
        Try
            SetWorkingList(TypeOfIO)
            If Not m_objWorkingList.ContainsGroup(DeviceGroupName) Then
                Return (False)
            End If

            m_objWorkingList.Item(DeviceGroupName).DeviceActive(DeviceNumber) = ActiveOrNot '
            Return (True)
        Catch ex As Exception
            Return (False)
        End Try
    End Function
    Public Function IsDeviceActive(DeviceGroupName As String, DeviceNumber As Short, ByVal TypeOfIO As TypeOfIO) As Boolean
        '
        SetWorkingList(TypeOfIO) '
        If m_objWorkingList.ContainsGroup(DeviceGroupName) = False Then
            Return False
        Else
            ' Reads the stored flag of that device number; an unknown group answers False.
            Return m_objWorkingList.Item(DeviceGroupName).DeviceActive(DeviceNumber)
        End If
    End Function
    '
    '
    '
    Public Function IsDeviceActive(DeviceGroupID As Short, DeviceNumber As Short, TypeOfIO As TypeOfIO) As Boolean
        '
        SetWorkingList(TypeOfIO)
        If m_objWorkingList.ContainsGroup(DeviceGroupID) = False Then
            Return False
        Else
            Return m_objWorkingList.Item(DeviceGroupID).DeviceActive(DeviceNumber)
        End If
    End Function
    '
    '
    '
    Public Function RelayNumberByDeviceID(ByVal DeviceID As UInt32) As Short
        Dim rv As Int16
        '
        SetWorkingList(DeviceID)
        ' The group comes from the parser, and the device is then looked up by its full ID.
        rv = m_objWorkingList.Item(m_objDeviceIDParser.GroupID).Device(DeviceID).DeviceChannel '
        Return rv
    End Function

    ''' <summary>
    ''' The group is decoded from the ID alone; selecting the list is a side effect of the call.
    ''' </summary>
    Public Function GroupID(ByVal DeviceID As UInt32) As Short

        '
        SetWorkingList(DeviceID)
        Return m_objDeviceIDParser.GroupID
    End Function
    '
    '
    Public Function ExtBoxNumberByDeviceID(ByVal GroupID As Byte, ByVal DeviceID As UInt32) As Short
        Dim rv As Int16
        '
        SetWorkingList(DeviceID)
        ' The box number is read from the device's config data, with the group decoded from the
        ' ID.
        rv = m_objWorkingList.Item(m_objDeviceIDParser.GroupID).Device(DeviceID).ConfigData.BoxNumber
        Return rv
    End Function
    '
    '
    '
    Public Function RelayCardTypeByDeviceID(ByVal DeviceID As UInt32) As RelayCardType
        '
        SetWorkingList(DeviceID)
        ' Both this and the next method throw if the group or the device is not found, since
        ' neither has a Try.
        RelayCardTypeByDeviceID = m_objWorkingList.Item(m_objDeviceIDParser.GroupID).Device(DeviceID).ConfigData.CardType '
    End Function
    '
    '
    '
    Public Function RelayCardSlotNumberDeviceID(ByVal DeviceID As UInt32) As RelayCardType
        '
        SetWorkingList(DeviceID)
        RelayCardSlotNumberDeviceID = m_objWorkingList.Item(m_objDeviceIDParser.GroupID).Device(DeviceID).ConfigData.CardSlotNumber '
    End Function

    ''' <summary>
    ''' Searches the list for the IO type group by group, and returns the ID of the first device of
    ''' the card kind on the given channel. It returns 0 when none matches or anything fails,
    ''' because Nothing converts to 0 as an Integer.
    ''' </summary>
    Public Function GetDeviceIDByChannel(ByVal TypeOfIO As TypeOfIO, ByVal CardKind As CARD_KIND, ByVal ChannelNumber As Short) As Integer

        SetWorkingList(TypeOfIO)

        Dim dev As cDevice
        Dim devices As New List(Of List(Of cDevice))
        '
        Try
            '
            Dim d = (From g As cDeviceGroup In m_objWorkingList Where
                                g.DevicesByCardType(CardKind).Count > 0 Select g.DevicesByCardType(CardKind)).ToList

            devices = CType(d, List(Of List(Of cDevice)))

            For i = 0 To devices.Count - 1
                Dim e = devices.Item(i)
                ' Within one group, the first device whose DeviceChannel equals ChannelNumber
                ' wins.
                dev = (From g In e Where g.DeviceChannel = ChannelNumber).FirstOrDefault
                '
                If Not dev Is Nothing Then
                    Return dev.ID
                End If
            Next

        Catch ex As Exception

        End Try

        Return Nothing

    End Function

    '
    '
    '
    Public Function GroupKeyName(ByVal DeviceID As UInt32) As String
        '
        SetWorkingList(DeviceID)
        ' Item(Lang.Key) is the group's key name, which is the form used by the lookups that take
        ' a name.
        GroupKeyName = m_objWorkingList.Item(m_objDeviceIDParser.GroupID).Item(Lang.Key) '
    End Function
    '
    '
    '
    Public Function GroupNameForDisplay(ByVal DeviceID As UInt32) As String
        ' Returns "" for the sentinel ID. Otherwise it returns the name in the selected language,
        ' or the English name when that is empty. Unlike the overload that takes a language, it
        ' makes no ContainsGroup check.
        Dim strReturnName As String
        '
        If DeviceID = NONE_DEVICE_ID Then
            GroupNameForDisplay = ""
            Exit Function
        End If
        '
        '
        SetWorkingList(DeviceID)
        strReturnName = m_objWorkingList.Item(m_objDeviceIDParser.GroupID).Item(m_enumSelectedLanguageForDisplay)
        '
        ' Check to see that name is not a blank
        '
        If strReturnName = "" Then
            strReturnName = m_objWorkingList.Item(m_objDeviceIDParser.GroupID).Item(Lang.English)
        End If
        '
        GroupNameForDisplay = strReturnName '
    End Function
    Public Function GetLanguageForDisplay() As Lang
        '
        GetLanguageForDisplay = m_enumSelectedLanguageForDisplay
        '
    End Function
    Public Function GroupIDByDeviceID(ByVal DeviceID As UInt32) As Integer

        ' The sentinel returns False, which converts to 0 as the Integer result.
        If DeviceID = NONE_DEVICE_ID Then
            Return False
        End If


        SetWorkingList(DeviceID)
        GroupIDByDeviceID = m_objDeviceIDParser.GroupID
        '
    End Function
    '
    '
    '
    Public Function GroupNameForDisplay(ByVal DeviceID As UInt32, ByVal SelectedLanguage As Lang) As String
        ' The sentinel gives "", and a group missing from the selected list also gives "" instead
        ' of throwing.
        Dim strReturnName As String
        '
        If DeviceID = NONE_DEVICE_ID Then
            GroupNameForDisplay = ""
            Exit Function
        End If
        '
        SetWorkingList(DeviceID)
        '
        If m_objWorkingList.ContainsGroup(m_objDeviceIDParser.GroupID) = False Then
            Return ""
        End If

        strReturnName = m_objWorkingList.Item(m_objDeviceIDParser.GroupID).Item(SelectedLanguage) '
        '
        ' Check to see that name is not a blank
        '
        If strReturnName = "" Then
            strReturnName = m_objWorkingList.Item(m_objDeviceIDParser.GroupID).Item(Lang.English)
        End If
        '
        Return strReturnName '
    End Function
    ''' <summary>
    ''' TypeOfIO.NONE lets the name decide which list is searched; the English fallback then applies
    ''' as in the ID overloads.
    ''' </summary>
    Public Function GroupNameForDisplay(ByVal GroupKeyName As String, ByVal TypeOfIO As TypeOfIO) As String
        Dim strReturnName As String '
        '
        SetWorkingList(GroupKeyName, TypeOfIO)
        '
        If m_objWorkingList.ContainsGroup(GroupKeyName) = False Then
            Return ""
        End If

        strReturnName = m_objWorkingList.Item(GroupKeyName).Item(m_enumSelectedLanguageForDisplay) '
        '
        ' Check to see that name is not a blank
        '
        If strReturnName = "" Then
            strReturnName = m_objWorkingList.Item(GroupKeyName).Item(Lang.English)
        End If
        '
        Return strReturnName '
    End Function

    ''' <summary>
    ''' The list comes from the card kind through GetTypeOfIOFromCardKind.
    ''' </summary>
    Public Function GroupNameForDisplay(ByVal GroupKeyName As String, ByVal CardKind As CARD_KIND) As String
        Dim strReturnName As String '
        '
        SetWorkingList(CardKind)
        '
        If m_objWorkingList.ContainsGroup(GroupKeyName) = False Then
            Return ""
        End If

        strReturnName = m_objWorkingList.Item(GroupKeyName).Item(m_enumSelectedLanguageForDisplay) '
        '


        If strReturnName = "" Then
            strReturnName = m_objWorkingList.Item(GroupKeyName).Item(Lang.English)
        End If
        '
        Return strReturnName '
    End Function
    ''' <summary>
    ''' Decodes only, without touching the lists: a parser number of 4 is returned as device 5.
    ''' </summary>
    Public Function DeviceNumber(ByVal DeviceID As Int32) As Short
        '
        m_objDeviceIDParser.DeviceID = DeviceID
        Return (m_objDeviceIDParser.DeviceNumber + 1) '
    End Function
    ''' <summary>
    ''' Also only decodes, returning the IO type stored in the ID.
    ''' </summary>
    Public Function GroupIOType(ByVal DeviceID As Int32) As DeviceIOType
        '
        m_objDeviceIDParser.DeviceID = DeviceID
        Return (m_objDeviceIDParser.IOType) '
    End Function
    ''' <summary>
    ''' Leaves the list for TypeOfIO selected; an unknown name reaches Item without a check.
    ''' </summary>
    Public Function GetGroupID(GroupName As String, ByVal TypeOfIO As TypeOfIO) As Short
        '
        SetWorkingList(TypeOfIO)
        Return m_objWorkingList.Item(GroupName).GroupID
    End Function
    ''' <summary>
    ''' Counts only the group's devices on the given card kind.
    ''' </summary>
    Public Function AtLeastOneDeviceInGroupIsConnected(ByVal DeviceGroupName As String, TypeOfIO As TypeOfIO, ByVal CardKind As CARD_KIND) As Boolean
        '
        Try
            '
            SetWorkingList(DeviceGroupName, TypeOfIO)
            If m_objWorkingList.ContainsGroup(DeviceGroupName) = False Then
                Return False
            End If
            Return m_objWorkingList.Item(DeviceGroupName).TotalConnectedDevices(CardKind) > 0
            '
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Counts connected devices of every card kind; the name may select the list through
    ''' TypeOfIO.NONE.
    ''' </summary>
    Public Function AtLeastOneDeviceInGroupIsConnected(ByVal DeviceGroupName As String, TypeOfIO As TypeOfIO) As Boolean
        Try
            '
            SetWorkingList(DeviceGroupName, TypeOfIO)
            If m_objWorkingList.ContainsGroup(DeviceGroupName) = False Then
                Return False
            End If
            Return m_objWorkingList.Item(DeviceGroupName).TotalConnectedDevices > 0
            '
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' ID form; unlike the name forms, it has no NONE fallback.
    ''' </summary>
    Public Function AtLeastOneDeviceInGroupIsConnected(ByVal DeviceGroupID As Short, TypeOfIO As TypeOfIO) As Boolean
        Try
            '
            SetWorkingList(TypeOfIO)
            If m_objWorkingList.ContainsGroup(DeviceGroupID) = False Then
                Return False
            End If
            Return m_objWorkingList.Item(DeviceGroupID).TotalConnectedDevices > 0
            '
        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Gives 0 for a group found in neither list, which is the same value it gives for a group
    ''' whose maximum is 0.
    ''' </summary>
    Public Function MaxDevicesInGroup(ByVal GroupName As String, TypeOfIO As TypeOfIO) As Short
        '
        SetWorkingList(GroupName, TypeOfIO)
        If m_objWorkingList.ContainsGroup(GroupName) = False Then
            Return 0
        Else
            Return m_objWorkingList.Item(GroupName).GroupMaxDevices
        End If
    End Function
    ''' <summary>
    ''' By name alone: the group's maximum in the first list that holds it, inputs before outputs;
    ''' 0 when neither does.
    ''' </summary>
    Public Function MaxDevicesInGroup(ByVal GroupName As String) As Short
        For Each IOType As TypeOfIO In {TypeOfIO.Input, TypeOfIO.Output}
            If m_arrayObjDeviceGroupLists(IOType) IsNot Nothing AndAlso m_arrayObjDeviceGroupLists(IOType).ContainsGroup(GroupName) Then
                Return MaxDevicesInGroup(GroupName, IOType)
            End If
        Next
        Return 0
    End Function
    ''' <summary>
    ''' The Platinum tables pass the list as a plain number (0 inputs, 1 outputs).
    ''' </summary>
    Public Function MaxDevicesInGroup(ByVal GroupName As String, ByVal IOType As Integer) As Short
        Return MaxDevicesInGroup(GroupName, CType(IOType, TypeOfIO))
    End Function
    ''' <summary>
    ''' Same integer form of the list type as the MaxDevicesInGroup overload above.
    ''' </summary>
    Public Function AtLeastOneDeviceInGroupIsConnected(ByVal DeviceGroupName As String, ByVal IOType As Integer) As Boolean
        Return AtLeastOneDeviceInGroupIsConnected(DeviceGroupName, CType(IOType, TypeOfIO))
    End Function
    ''' <summary>
    ''' By name alone: whether the first list that holds the group, inputs before outputs, has a
    ''' connected device in it.
    ''' </summary>
    Public Function AtLeastOneDeviceInGroupIsConnected(ByVal DeviceGroupName As String) As Boolean
        For Each IOType As TypeOfIO In {TypeOfIO.Input, TypeOfIO.Output}
            If m_arrayObjDeviceGroupLists(IOType) IsNot Nothing AndAlso m_arrayObjDeviceGroupLists(IOType).ContainsGroup(DeviceGroupName) Then
                Return AtLeastOneDeviceInGroupIsConnected(DeviceGroupName, IOType)
            End If
        Next
        Return False
    End Function
    ''' <summary>
    ''' The ID form returns 0 for an unknown group, like the name form.
    ''' </summary>
    Public Function MaxDevicesInGroup(DeviceGroupID As Short, TypeOfIO As TypeOfIO) As Short
        SetWorkingList(TypeOfIO)
        If m_objWorkingList.ContainsGroup(DeviceGroupID) = False Then
            Return 0
        Else
            Return m_objWorkingList.Item(DeviceGroupID).GroupMaxDevices
        End If
    End Function
    ''' <summary>
    ''' Returns the group object held in the list, so changes made to it change the manager's state.
    ''' Returns Nothing for an unknown name.
    ''' </summary>
    Public Function GetGroup(ByVal GroupName As String, TypeOfIO As TypeOfIO) As cDeviceGroup
        '
        SetWorkingList(TypeOfIO)

        If m_objWorkingList.ContainsGroup(GroupName) = False Then
            Return Nothing
        Else
            Return m_objWorkingList.Item(GroupName)
        End If
    End Function

    Public Function GetGroup(ByVal GroupID As Short, TypeOfIO As TypeOfIO) As cDeviceGroup
        '
        SetWorkingList(TypeOfIO)

        If m_objWorkingList.ContainsGroup(GroupID) = False Then
            Return Nothing
        Else
            Return m_objWorkingList.Item(GroupID)
        End If
    End Function
    ''' <summary>
    ''' Any failure, including an unknown name, gives 0.
    ''' </summary>
    Public Function NumberOfDevicesConnectedInGroup(ByVal GroupName As String, TypeOfIO As TypeOfIO) As Short
        Try
            SetWorkingList(GroupName, TypeOfIO)
            Return (m_objWorkingList.Item(GroupName).TotalConnectedDevices)

        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Reads whatever list was selected last, so the caller must select one first through another
    ''' call. The untyped parameters are passed on as Object.
    ''' </summary>
    Public Function ConnectedDeviceNumber(GroupName) As Short
        Try
            Return (m_objWorkingList.ConnectedDeviceNumber(GroupName))

        Catch ex As Exception
            Return 0
        End Try
    End Function
    Public Function ConnectedDeviceNumber(GroupName, OrderNumber) As Short
        Try
            Return (m_objWorkingList.ConnectedDeviceNumber(GroupName, OrderNumber))

        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Adds up the counts of the named groups, matching each name against the group's English name
    ''' instead of its key. A name with no group makes the member access on Nothing throw, and the
    ''' Catch then keeps the partial sum and skips the remaining names. For example, names A,
    ''' unknown, B with counts 2 and 3 give 2.
    ''' </summary>
    Public Function NumberOfDevicesConnectedInGroups(ByVal TypeOfIO As TypeOfIO, ByVal CardKind As CARD_KIND, ByVal ParamArray GroupsNames() As String) As Short
        Dim Counter As Integer = 0
        '
        Try
            SetWorkingList(TypeOfIO) '
            For Each GrpName As String In GroupsNames
                Counter += (From G As cDeviceGroup In m_objWorkingList Where G(Lang.English) = GrpName Select G).FirstOrDefault.TotalConnectedDevices(CardKind)
            Next
        Catch ex As Exception
            '
        End Try
        '
        Return Counter '
    End Function

    Public Function NumberOfDevicesConnectedInGroup(ByVal GroupID As Short, TypeOfIO As TypeOfIO) As Short
        Try
            SetWorkingList(TypeOfIO)
            Return (m_objWorkingList.Item(GroupID).TotalConnectedDevices)

        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Starts from the size of the input device map and subtracts the entries on the given card
    ''' kind, so 10 entries with 3 of that kind give 7. Only the input map is counted, and any
    ''' failure gives 0.
    ''' </summary>
    Public Function GetNumberOfDevicesWithoutCard(ByVal CardKind As CARD_KIND) As Short
        '
        Dim DeviceCounter As Short
        '
        Try
            DeviceCounter = m_objIOMap.InoutDevicesMap.Count
            For i = 0 To m_objIOMap.InoutDevicesMap.Count - 1
                If m_objIOMap.InoutDevicesMap.Item(i).CardKind = CardKind Then
                    DeviceCounter -= 1
                End If
            Next
            '
        Catch ex As Exception
            Return 0
        End Try
        '
        Return DeviceCounter
    End Function
    ''' <summary>
    ''' DeviceByIndex is one-based, hence i + 1. Each pair is the group's name in the display
    ''' language and its ID, and any failure gives Nothing instead of a partial list.
    ''' </summary>
    Public Function GetGroupIDsGroupNames(ByVal TypeOfIO As TypeOfIO) As List(Of KeyValuePair(Of String, Byte))
        Dim outputLst As New List(Of KeyValuePair(Of String, Byte))
        '
        Try
            '
            SetWorkingList(TypeOfIO)
            '
            For i = 0 To m_objWorkingList.DevicesGroupIDs.Count - 1
                '
                Dim g = m_objWorkingList.DeviceByIndex(i + 1)
                outputLst.Add(New KeyValuePair(Of String, Byte)(g.MuliLangNames(m_enumSelectedLanguageForDisplay), g.GroupID))
                '
            Next
            '
        Catch ex As Exception
            outputLst = Nothing
        End Try

        Return outputLst


    End Function
    Public Function GetGroupIDsGroupNamesForRelay() As List(Of KeyValuePair(Of String, Byte))
        Dim outputLst As New List(Of KeyValuePair(Of String, Byte))
        '
        Try
            '
            SetWorkingList(TypeOfIO.OUTPUT)
            '
            For i = 0 To m_objWorkingList.DevicesGroupIDs.Count - 1
                '
                Dim g = m_objWorkingList.DeviceByIndex(i + 1)
                ' Only output groups whose type is ODT, OHT or ODC are listed.
                If g.OutputDeviceTypeIs = OutputDeviceTypeIs.ODT Or g.OutputDeviceTypeIs = OutputDeviceTypeIs.OHT Or g.OutputDeviceTypeIs = OutputDeviceTypeIs.ODC Then
                    outputLst.Add(New KeyValuePair(Of String, Byte)(g.MuliLangNames(m_enumSelectedLanguageForDisplay), g.GroupID))
                End If

                '
            Next
            '
        Catch ex As Exception
            outputLst = Nothing

        End Try

        Return outputLst


    End Function
    ''' <summary>
    ''' Adds up, over the output list, each group's count of devices on OUTPUT_Relay cards. The
    ''' Integer sum is narrowed to Short, so a total above 32767 throws and the method returns 0. It
    ''' also leaves the output list selected.
    ''' </summary>
    Private Function TotalRelaysConnected() As Short
        Try
            '
            SetWorkingList(TypeOfIO.OUTPUT)
            Dim sum As Short = (From g As cDeviceGroup In m_objWorkingList Where g.TotalConnectedDevices(CARD_KIND.OUTPUT_Relay) > 0 Select CInt(g.TotalConnectedDevices(CARD_KIND.OUTPUT_Relay))).Sum '
            '
            Return (sum)
        Catch ex As Exception
            Return (0)
        End Try

    End Function
    ''' <summary>
    ''' Analog outputs are counted as devices on INPUT_CRH cards in the output list.
    ''' </summary>
    Private Function TotalAnalogOutConnected() As Short
        Try
            '
            SetWorkingList(TypeOfIO.OUTPUT)
            Dim sum As Short = (From g As cDeviceGroup In m_objWorkingList Where g.TotalConnectedDevices(CARD_KIND.INPUT_CRH) > 0 Select CInt(g.TotalConnectedDevices(CARD_KIND.INPUT_CRH))).Sum '
            '
            Return (sum)
        Catch ex As Exception
            Return (0)
        End Try

    End Function
    ''' <summary>
    ''' Virtual outputs are counted as devices on Therapy cards in the output list.
    ''' </summary>
    Private Function TotalVirtualConnected() As Short
        Try
            '
            SetWorkingList(TypeOfIO.OUTPUT)
            Dim sum As Short = (From g As cDeviceGroup In m_objWorkingList Where g.TotalConnectedDevices(CARD_KIND.Therapy) > 0 Select CInt(g.TotalConnectedDevices(CARD_KIND.Therapy))).Sum '
            '
            Return (sum)
        Catch ex As Exception
            Return (0)
        End Try

    End Function
    ''' <summary>
    ''' Relays plus analog outputs, or relays alone when RelaysOnly is set; virtual devices are not
    ''' included. The value is computed from the current state instead of the cache, and an
    ''' overflowing sum gives 0.
    ''' </summary>
    Public Function TotalOutputDevicesConnected(Optional ByVal RelaysOnly As Boolean = False) As Short
        Try
            Dim OutputDevicesConnected As Short '
            ' First find first output devices connected to device
            SetWorkingList(TypeOfIO.OUTPUT)
            '
            OutputDevicesConnected = TotalRelaysConnected()
            If Not RelaysOnly Then
                OutputDevicesConnected += TotalAnalogOutConnected()
            End If
            '
            Return (OutputDevicesConnected) '
        Catch ex As Exception
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Same sum as TotalRelaysConnected, limited to groups with DisplayOutsideLayoutScreen set.
    ''' With SetList False it reads the current working list.
    ''' </summary>
    Private Function TotalRelaysConnectedForDisplay(Optional ByVal SetList As Boolean = False) As Short
        Try
            If SetList Then
                SetWorkingList(TypeOfIO.OUTPUT)
            End If
            '
            Dim sum As Short = (From g As cDeviceGroup In m_objWorkingList Where g.TotalConnectedDevices(CARD_KIND.OUTPUT_Relay) > 0 And g.DisplayOutsideLayoutScreen Select CInt(g.TotalConnectedDevices(CARD_KIND.OUTPUT_Relay))).Sum
            Return (sum)
        Catch ex As Exception
            Return (0)
        End Try

    End Function
    ''' <summary>
    ''' Display-limited counterpart of TotalAnalogOutConnected, with the same SetList rule.
    ''' </summary>
    Private Function TotalAnalogOutConnectedForDisplay(Optional ByVal SetList As Boolean = False) As Short
        Try
            If SetList Then
                SetWorkingList(TypeOfIO.OUTPUT)
            End If
            '
            Dim sum As Short = (From g As cDeviceGroup In m_objWorkingList Where g.TotalConnectedDevices(CARD_KIND.INPUT_CRH) > 0 And g.DisplayOutsideLayoutScreen Select CInt(g.TotalConnectedDevices(CARD_KIND.INPUT_CRH))).Sum
            Return (sum)
        Catch ex As Exception
            Return (0)
        End Try

    End Function
    ''' <summary>
    ''' Display-limited counterpart of TotalVirtualConnected, with the same SetList rule.
    ''' </summary>
    Private Function TotalVirtualConnectedForDisplay(Optional ByVal SetList As Boolean = False) As Short
        Try
            If SetList Then
                SetWorkingList(TypeOfIO.OUTPUT)
            End If
            '
            Dim sum As Short = (From g As cDeviceGroup In m_objWorkingList Where g.TotalConnectedDevices(CARD_KIND.Therapy) > 0 And g.DisplayOutsideLayoutScreen Select CInt(g.TotalConnectedDevices(CARD_KIND.Therapy))).Sum
            Return (sum)

        Catch ex As Exception
            Return (0)
        End Try
    End Function
    Public Function TotalOutputDevicesConnectedForDisplay() As Short
        '
        Try
            Dim OutputDevicesConnected As Short
            ' Sum of the three display counts cached by the last LoadIOMap, or 0 before any load;
            ' an overflowing Short sum is caught and gives 0.
            OutputDevicesConnected = m_listIntTotalConnectedAnalogOut(FOR_DISPLAY) + m_listIntTotalConnectedRelays(FOR_DISPLAY) + m_listIntTotalConnectedVirtual(FOR_DISPLAY)
            Return (OutputDevicesConnected) '
        Catch ex As Exception
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' By default only connected device IDs are returned, and every ID in the group when
    ''' ConnectedDeviceOnly is False. Any failure, such as an unknown name, gives Nothing.
    ''' </summary>
    Public Function GroupDevicesIDs(ByVal GroupName As String, ByVal TypeOfIO As TypeOfIO, Optional ByVal ConnectedDeviceOnly As Boolean = True) As List(Of Integer)
        Try
            '
            SetWorkingList(GroupName, TypeOfIO)
            If ConnectedDeviceOnly Then
                Return (m_objWorkingList.Item(GroupName).ConnectedDevicesIDs)
            Else
                Return (m_objWorkingList.Item(GroupName).GroupDevicesIDs)
            End If
            '
        Catch ex As Exception
            Return Nothing
        End Try
    End Function
    '
    '
    '
    Public Function GroupDevicesIDs(ByVal GroupID As Short, ByVal TypeOfIO As TypeOfIO, Optional ByVal ConnectedDeviceOnly As Boolean = True) As List(Of Integer)
        ' ID form, with the list chosen by TypeOfIO alone.
        Try
            '
            SetWorkingList(TypeOfIO)
            If ConnectedDeviceOnly Then
                Return (m_objWorkingList.Item(GroupID).ConnectedDevicesIDs)
            Else
                Return (m_objWorkingList.Item(GroupID).GroupDevicesIDs)
            End If
            '
        Catch ex As Exception
            '
        End Try
        Return Nothing
    End Function
    '
    '
    '
    Public Function GroupDevicesIDs(ByVal GroupName As String, ByVal CardKind As CARD_KIND, Optional ByVal ConnectedDeviceOnly As Boolean = True) As List(Of Integer)
        ' The list comes from the card kind, and connected IDs are further limited to that card
        ' kind.
        Try
            '
            SetWorkingList(GetTypeOfIOFromCardKind(CardKind))
            If ConnectedDeviceOnly Then
                Return (m_objWorkingList.Item(GroupName).ConnectedDevicesIDs(CardKind))
            Else
                ' All of the group's device IDs, whatever their card kind.
                Return (m_objWorkingList.Item(GroupName).GroupDevicesIDs)
            End If
            '
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Returns the one-based numbers of the group's connected devices on that card kind, or an
    ''' empty list on any failure.
    ''' </summary>
    Public Function GroupDevicesNumbers(ByVal GroupName As String, ByVal CardKind As CARD_KIND, Optional ByVal ConnectedDeviceOnly As Boolean = True) As List(Of Short)
        Dim Lst As New List(Of Short)
        Try
            '
            SetWorkingList(GetTypeOfIOFromCardKind(CardKind))
            Lst = m_objWorkingList.Item(GroupName).ConnectedDevicesNumbers(CardKind)
            '
            Return Lst
        Catch ex As Exception
            Return Lst
        End Try
    End Function
    '
    '
    '
    Public Function GroupDevicesNumbers(ByVal GroupID As Short, ByVal TypeOfIO As TypeOfIO, Optional ByVal ConnectedDeviceOnly As Boolean = True) As List(Of Integer)
        Dim Lst As New List(Of Integer)
        Try
            Return Lst
        Catch ex As Exception
            Return Lst
        End Try
    End Function
    ''' <summary>
    ''' Collects the output devices on relay cards, keeps those whose card type is Emergency_Card,
    ''' and returns them keyed by slot number. Two such devices on the same slot make ToDictionary
    ''' throw, and the method then returns Nothing, as it does on any other failure. It returns an
    ''' empty dictionary when there are none.
    ''' </summary>
    Public Function EmergencyCardDevices() As Dictionary(Of Short, EmergencyDevicesData)
        '
        SetWorkingList(TypeOfIO.OUTPUT)
        Dim DevList As List(Of cDevice)
        Dim RelayEmergencyDevices As New List(Of EmergencyDevicesData)
        '
        Try

            'Check so there are number of devices for each card type

            Dim d = (From g As cDeviceGroup In m_objWorkingList Where
                            g.DevicesByCardType(CARD_KIND.OUTPUT_Relay).Count > 0 Select
                        g.DevicesByCardType(CARD_KIND.OUTPUT_Relay)).ToList

            ' Flattens the per-group device lists into one list before filtering.
            DevList = d.SelectMany(Function(x) x).ToList()

            DevList = (From dev In DevList Where dev.ConfigData.CardType = RelayCardType.Emergency_Card).ToList

            ' Each entry keeps the absolute channel, device number, group key name and slot
            ' number.
            RelayEmergencyDevices.AddRange(From dev In DevList Select
                                               New EmergencyDevicesData With {
                                            .Channel = dev.ConfigData.AbsChannel,
                                            .DeviceNumber = dev.DeviceNumber,
                                            .GroupKeyName = dev.DeviceGroupKeyName,
                                            .SlotNumber = dev.ConfigData.CardSlotNumber})


            '
            Return RelayEmergencyDevices.ToDictionary(Function(x) x.SlotNumber, Function(y) y)

        Catch ex As Exception
            '
        End Try

        Return Nothing

    End Function

    ''' <summary>
    ''' No existence check is made, so an unknown ID reaches Item directly.
    ''' </summary>
    Public Function GroupFirstDeviceID(ByVal GroupID As Short, ByVal TypeOfIO As TypeOfIO) As Integer
        SetWorkingList(TypeOfIO)
        Return m_objWorkingList.Item(GroupID).FirstDeviceID
    End Function
    '
    '
    '
    Public Function GroupFirstDeviceID(ByVal GroupName As String, ByVal TypeOfIO As TypeOfIO) As Integer
        SetWorkingList(TypeOfIO)
        Return m_objWorkingList.Item(GroupName).FirstDeviceID
    End Function
    '
    '
    '
    Public Function GroupDeviceIDByDeviceNumber(ByVal GroupID As Short, ByVal DeviceNumber As Short, ByVal TypeOfIO As TypeOfIO) As UInt32
        ' The group's ID is converted to UInt32 with CUInt.
        SetWorkingList(TypeOfIO)
        Return CUInt(m_objWorkingList.Item(GroupID).DeviceID(DeviceNumber))
    End Function
    '
    '
    '
    Public Function GroupDeviceIDByDeviceNumber(ByVal GroupName As String, ByVal DeviceNumber As Short, ByVal TypeOfIO As TypeOfIO) As UInt32
        SetWorkingList(TypeOfIO)
        Return CUInt(m_objWorkingList.Item(GroupName).DeviceID(DeviceNumber))
    End Function
    '
    '
    '
    Public Function GroupLastDeviceID(ByVal GroupID As Short, ByVal TypeOfIO As TypeOfIO) As Integer
        SetWorkingList(TypeOfIO)
        Return m_objWorkingList.Item(GroupID).LastDeviceID
    End Function
    '
    '
    '
    Public Function GroupLastDeviceID(ByVal GroupName As String, ByVal TypeOfIO As TypeOfIO) As Integer
        ' Among the first and last device lookups, only this overload lets the name choose the
        ' list when TypeOfIO is NONE.
        SetWorkingList(GroupName, TypeOfIO)
        Return m_objWorkingList.Item(GroupName).LastDeviceID
    End Function
    '
    '
    '
    Public Function NumberOfDevicesConnectedInCard(ByVal card As CARD_KIND) As Short
        '
        Try
            Dim io As TypeOfIO = TypeOfIO.INPUT
            If card = CARD_KIND.INPUT_CRH Or card = CARD_KIND.OUTPUT_Relay Then io = TypeOfIO.OUTPUT
            SetWorkingList(io)
        Catch ex As Exception
            Return 0
        End Try
        Return 0
    End Function
    ''' <summary>
    ''' Counts the group's devices on the card kind, choosing the list by the same split as
    ''' GetTypeOfIOFromCardKind. An unknown name gives 0.
    ''' </summary>
    Public Function NumberOfDevicesConnectedInCardByGroup(ByVal GroupName As String, ByVal card As CARD_KIND) As Short
        Try
            Dim io As TypeOfIO = TypeOfIO.INPUT
            If card = CARD_KIND.INPUT_CRH Or card = CARD_KIND.OUTPUT_Relay Or card = CARD_KIND.Therapy Then io = TypeOfIO.OUTPUT
            SetWorkingList(io)
            Return Me.m_objWorkingList(GroupName).DevicesByCardType(card).Count
        Catch ex As Exception
            Return 0
        End Try
    End Function
    '
    '
    '
    Public Function GetDeviceCardType(DeviceGroupName As String, DeviceNumber As Short, ByVal typeofIO As TypeOfIO) As CARD_KIND
        ' The card kind is read from the group for the given one-based number.
        SetWorkingList(typeofIO)
        Return m_objWorkingList.Item(DeviceGroupName).DeviceCardType(DeviceNumber)
    End Function
    '
    '
    '
    Public Function GetDeviceCardType(DeviceGroupID As Byte, DeviceNumber As Short, ByVal typeofIO As TypeOfIO) As CARD_KIND
        SetWorkingList(typeofIO)
        Return m_objWorkingList.Item(CShort(DeviceGroupID)).DeviceCardType(DeviceNumber)
    End Function
    '
    '
    '
    Public Function GetDeviceCardType(DeviceID As UInt32) As CARD_KIND
        Dim rv As CARD_KIND
        SetWorkingList(DeviceID)
        ' The parser's zero-based number is shifted to one-based before the group is asked.
        rv = m_objWorkingList.Item(m_objDeviceIDParser.GroupID).DeviceCardType(m_objDeviceIDParser.DeviceNumber + 1)
        Return rv
    End Function
    ''' <summary>
    ''' The result is grouped by device type in DeviceTypeIs order, and each run is sorted by group
    ''' ID, with names in the given language. For OUTPUT_Relay on outputs, the groups of the first
    ''' relay type come first, then the second, then the third. A failure returns what had been
    ''' gathered so far.
    ''' </summary>
    Public Function GetGroupsNamesByCardKind(ByVal TypeOfIO As TypeOfIO, ByVal lang As Lang, ByVal CardKind As CARD_KIND, Optional DisplayOnly As Boolean = False) As List(Of String)
        Dim Lst As New List(Of String)
        Dim IOTypes As List(Of Byte) = DeviceTypeIs(CardKind)
        Try
            SetWorkingList(TypeOfIO)
            If TypeOfIO = TypeOfIO.INPUT Then
                For Each t In IOTypes
                    Dim itype = CType(t, InputDeviceTypeIs)
                    Lst.AddRange((From g As cDeviceGroup In m_objWorkingList Where g.InputDeviceTypeIs = itype Order By g.GroupID Select g(lang)).ToList)
                Next
            End If

            If TypeOfIO = TypeOfIO.OUTPUT Then

                For Each t In IOTypes

                    Dim otype = CType(t, OutputDeviceTypeIs)
                    If DisplayOnly Then
                        ' DisplayOnly narrows only the output branch, to groups with
                        ' DisplayOutsideLayoutScreen set.
                        Lst.AddRange((From g As cDeviceGroup In m_objWorkingList Where g.OutputDeviceTypeIs = otype And g.DisplayOutsideLayoutScreen Order By g.GroupID Select g(lang)).ToList)
                    Else
                        Lst.AddRange((From g As cDeviceGroup In m_objWorkingList Where g.OutputDeviceTypeIs = otype Order By g.GroupID Select g(lang)).ToList)
                    End If

                Next
            End If

        Catch ex As Exception
            '
        End Try

        Return Lst

    End Function
    '
    '
    '
    Public Function GetGroupsIDsNamesByCardKind(ByVal TypeOfIO As TypeOfIO, ByVal CardKind As CARD_KIND, Optional DisplayOnly As Boolean = False) As List(Of KeyValuePair(Of Integer, String))
        ' Same selection and order as GetGroupsNamesByCardKind, but it returns group ID and key
        ' name pairs.
        Dim Lst As New List(Of KeyValuePair(Of Integer, String))
        Dim IOTypes As List(Of Byte) = DeviceTypeIs(CardKind)
        Try
            SetWorkingList(TypeOfIO)
            If TypeOfIO = TypeOfIO.INPUT Then
                For Each t In IOTypes
                    Dim itype = CType(t, InputDeviceTypeIs)
                    Lst.AddRange((From g As cDeviceGroup In m_objWorkingList Where g.InputDeviceTypeIs = itype Order By g.GroupID Select New KeyValuePair(Of Integer, String)(g.GroupID, g.KeyName)).ToList)
                Next
            End If

            If TypeOfIO = TypeOfIO.OUTPUT Then

                For Each t In IOTypes

                    Dim otype = CType(t, OutputDeviceTypeIs)
                    If DisplayOnly Then
                        Lst.AddRange((From g As cDeviceGroup In m_objWorkingList Where g.OutputDeviceTypeIs = otype And g.DisplayOutsideLayoutScreen Order By g.GroupID Select New KeyValuePair(Of Integer, String)(g.GroupID, g.KeyName)).ToList)
                    Else
                        Lst.AddRange((From g As cDeviceGroup In m_objWorkingList Where g.OutputDeviceTypeIs = otype Order By g.GroupID Select New KeyValuePair(Of Integer, String)(g.GroupID, g.KeyName)).ToList)
                    End If

                Next
            End If

        Catch ex As Exception
            '
        End Try

        Return Lst

    End Function
    ''' <summary>
    ''' Returns the name, in the given language, of the first group in device-type order whose
    ''' IsChannelAssign accepts the channel. It returns "" when none does or anything fails.
    ''' </summary>
    Public Function GetGroupsNamesByChannelNumber(ByVal TypeOfIO As TypeOfIO, ByVal lang As Lang, ByVal CardKind As CARD_KIND, ByVal ChannelNumber As Short) As String

        Dim IOTypes As List(Of Byte) = DeviceTypeIs(CardKind)
        Try

            SetWorkingList(TypeOfIO)

            Dim GrObj As cDeviceGroup

            If TypeOfIO = TypeOfIO.INPUT Then
                For Each t In IOTypes
                    Dim itype = CType(t, InputDeviceTypeIs)
                    ' Within one device type, groups are tested in list order, not by ID.
                    GrObj = (From g As cDeviceGroup In m_objWorkingList Where g.InputDeviceTypeIs = itype And g.IsChannelAssign(ChannelNumber, lang)).FirstOrDefault
                    If Not GrObj Is Nothing Then
                        Return GrObj(lang)
                    End If
                Next
            End If

            If TypeOfIO = TypeOfIO.OUTPUT Then

                For Each t In IOTypes

                    Dim otype = CType(t, OutputDeviceTypeIs)
                    GrObj = (From g As cDeviceGroup In m_objWorkingList Where g.OutputDeviceTypeIs = otype And g.IsChannelAssign(ChannelNumber, lang)).FirstOrDefault
                    If Not GrObj Is Nothing Then
                        Return GrObj(lang)
                    End If


                Next
            End If

        Catch ex As Exception
            '
        End Try

        Return ""

    End Function

    '
    '
    '
    Public Function GetGroupsDataForDisplayByCardKind(ByVal TypeOfIO As TypeOfIO, ByVal CardKind As CARD_KIND) As Dictionary(Of String, GroupDataForDisplay)
        ' Gathers the groups of every device type for the card kind, sorts them by ID and keys
        ' them by key name. Any TypeOfIO other than INPUT uses the output types. A duplicate key
        ' name makes ToDictionary throw and the method return Nothing.
        Dim Lst As New List(Of GroupDataForDisplay)
        Dim IOTypes As List(Of Byte) = DeviceTypeIs(CardKind)
        '
        SetWorkingList(TypeOfIO)
        Try
            If TypeOfIO = TypeOfIO.INPUT Then
                For Each t In IOTypes
                    Dim itype = CType(t, InputDeviceTypeIs)
                    '
                    Lst.AddRange((From g As cDeviceGroup In m_objWorkingList Where g.InputDeviceTypeIs = itype Select New GroupDataForDisplay With {.GroupKeyName = g.KeyName, .GroupMaxDevices = g.GroupMaxDevices, .GroupID = g.GroupID, .GroupAvialableNumbersForConnect = g.FreeDevicesNumbers}).ToList)
                Next
            Else
                ' FreeDevicesNumbers supplies the numbers still open for connection in each group.
                For Each t In IOTypes
                    '
                    Dim otype = CType(t, OutputDeviceTypeIs)
                    '
                    Lst.AddRange((From g As cDeviceGroup In m_objWorkingList Where g.OutputDeviceTypeIs = otype Select New GroupDataForDisplay With {.GroupKeyName = g.KeyName, .GroupMaxDevices = g.GroupMaxDevices, .GroupID = g.GroupID, .GroupAvialableNumbersForConnect = g.FreeDevicesNumbers}).ToList)
                Next
            End If
            '
            Lst = (From M As GroupDataForDisplay In Lst Order By M.GroupID).ToList
            '
            Return Lst.ToDictionary(Function(x) x.GroupKeyName, Function(y) y)
        Catch ex As Exception
            '
        End Try

        Return Nothing

    End Function
    '
    '
    '
    Public Function GetAllGroupsMaxDevices() As List(Of Short)
        ' Outputs come first, then inputs. The four GetAll methods walk the lists in the same
        ' order, so position i refers to the same group in each while the lists do not change. If
        ' the input list is missing, the Catch keeps the output part.
        Dim All As New List(Of Short)
        '
        Try
            All = (From g As cDeviceGroup In m_objOutputGroupList Select g.GroupMaxDevices).OfType(Of Short)().ToList()
            All.AddRange((From g As cDeviceGroup In m_objInputGroupList Select g.GroupMaxDevices).OfType(Of Short)().ToList())
        Catch ex As Exception
            '
        End Try
        '
        Return All
        '
    End Function
    '
    '
    '
    Public Function GetAllGroupID() As List(Of Byte)
        Dim All As New List(Of Byte)
        '
        Try
            ' Same output-then-input order as GetAllGroupsMaxDevices, holding group IDs.
            All = (From g As cDeviceGroup In m_objOutputGroupList Select g.GroupID).OfType(Of Byte)().ToList()
            All.AddRange((From g As cDeviceGroup In m_objInputGroupList Select g.GroupID).OfType(Of Byte)().ToList())
        Catch ex As Exception
            '
        End Try
        '
        Return All
        '
    End Function
    '
    '
    '
    Public Function GetAllGroupsKeyNames() As List(Of String)
        Dim All As New List(Of String)
        '
        Try
            ' Same order, holding key names.
            All = (From g As cDeviceGroup In m_objOutputGroupList Select g.KeyName).OfType(Of String)().ToList()
            All.AddRange((From g As cDeviceGroup In m_objInputGroupList Select g.KeyName).OfType(Of String)().ToList())
        Catch ex As Exception
            '
        End Try
        '
        Return All
        '
    End Function
    '
    '
    '
    Public Function GetAllGroupTypeOfIO() As List(Of TypeOfIO)
        '
        Dim All As New List(Of TypeOfIO)
        '
        Try
            ' Same order, holding each group's own TypeOfIO.
            All = (From g As cDeviceGroup In m_objOutputGroupList Select g.TypeOfIO).OfType(Of TypeOfIO)().ToList()
            All.AddRange((From g As cDeviceGroup In m_objInputGroupList Select g.TypeOfIO).OfType(Of TypeOfIO)().ToList())
        Catch ex As Exception
            '
        End Try
        '
        Return (All)
        '
    End Function
    '
    '
    '
    Public Function IsGroupExist(ByVal DeviceID As Integer) As Boolean
        '
        m_objDeviceIDParser.DeviceID = DeviceID
        ' Decides from the ID alone, without looking in either list: a group part of 0 or an IO
        ' type of EMPTY means no group.
        If m_objDeviceIDParser.GroupID = 0 Then
            Return False
        ElseIf m_objDeviceIDParser.IOType = DeviceIOType.EMPTY Then
            Return False
        Else
            Return True
        End If
        '
    End Function

    '
    '
    '
    Public Function IsGroupExist(ByVal GroupName As String, TypeOfIO As TypeOfIO) As Boolean
        '
        SetWorkingList(TypeOfIO)
        ' Compares the name against the list's DevicesGroupNames, not its display names.
        Return m_objWorkingList.DevicesGroupNames.Contains(GroupName)
        '
    End Function


    ''' <summary>
    ''' Does the same pairing as SetDevicesMultiLanguageNames, and has the same behaviour when a
    ''' zone is already stored.
    ''' </summary>
    Public Sub SetZoneMultiLanguageNames(ByVal ZoneMultiLanguageNames As List(Of List(Of String)))
        Dim languageList As List(Of String)

        Try
            '
            ' PIMRC-468 When there is in a templine that is not active
            ' configured as CHW for example in the application sent from server
            ' the templine multilalngauge group does not exsits so adding
            ' item to dictionary (m_listTemperatureZoneMultiLanguageNames) will
            ' cause error.
            '
            For ndx As Integer = 0 To m_listTemperatureZoneKeyName.Count - 1
                '
                Dim index As Integer = ndx

                languageList = (From name In ZoneMultiLanguageNames Where name.Item(0) = "TemperatureZone_" & m_listTemperatureZoneKeyName.Values(index)).FirstOrDefault
                If Not languageList Is Nothing Then
                    Me.m_listTemperatureZoneMultiLanguageNames.Add(Me.m_listTemperatureZoneKeyName.Keys(index), languageList)
                End If
                '
            Next
            '

        Catch ex As Exception
            '
        End Try
    End Sub
    Public Function ZoneKeyName(ByVal ZoneID As Integer) As String
        Try
            ' CByte throws for IDs outside 0 to 255, and an unknown zone throws
            ' KeyNotFoundException; both give "".
            Return m_listTemperatureZoneKeyName.Item(CByte(ZoneID))
        Catch ex As Exception
            Return ""
        End Try
    End Function
    Public Function ZoneDisplayName(ByVal ZoneID As Integer, ByVal SelectedLanguage As Lang) As String
        Try
            ' The zone's name list is indexed by the numeric value of SelectedLanguage. An unknown
            ' zone, or a list too short for that language, gives "".
            Return m_listTemperatureZoneMultiLanguageNames.Item(CByte(ZoneID)).Item(SelectedLanguage)
        Catch ex As Exception
            Return ""
        End Try
    End Function
    '
    '
    '
#Region "IDisposable Support"
    ''' <summary>
    ''' Set when the first Dispose(Boolean) finishes, so later calls release nothing.
    ''' </summary>
    Private disposedValue As Boolean ' To detect redundant calls
    ''' <summary>
    ''' Releases each held object through Utilities.DisposeObject, and only when disposing is True,
    ''' as it is when called from Dispose().
    ''' </summary>
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Utilities.DisposeObject(m_objOutputGroupList)
                Utilities.DisposeObject(m_objInputGroupList)
                Utilities.DisposeObject(m_objWorkingList)
                Utilities.DisposeObject(m_arrayObjDeviceGroupLists)

                Utilities.DisposeObject(m_objGroup)
                Utilities.DisposeObject(m_strConfigFile)
                Utilities.DisposeObject(m_strConfigPath)
                Utilities.DisposeObject(m_objDevice)
                Utilities.DisposeObject(m_objIOMap)
                Utilities.DisposeObject(m_listTemperatureZoneKeyName)
                Utilities.DisposeObject(m_listTemperatureZoneMultiLanguageNames)
                Utilities.DisposeObject(m_listIntTotalConnectedRelays)
                Utilities.DisposeObject(m_listIntTotalConnectedRelays)
            End If

        End If
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Finalization is suppressed because the objects have already been released.
        GC.SuppressFinalize(Me)
    End Sub
#End Region


End Class
