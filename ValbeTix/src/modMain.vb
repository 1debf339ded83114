' Loads the application configuration into config_set. The main Config.xml in SettingFolder is
' tried first, then Archive\Config.xml, then a new default Config. When the main file is picked,
' four upgrade routines each reload it, read or rewrite its XML in place and save it, so each sees
' the previous one's edits. GetConfigData then deserializes the file and it is copied to the
' archive. House IDs from an old serial scan image are applied only after that, because
' GetConfigData replaces config_set.
Imports DalnoMex
Imports System.IO

Module modMain

    ''' <summary>
    ''' Set by SupportVersion409FarmName: it stays empty unless global_set/CurrentFarmName holds
    ''' plain text with no child elements.
    ''' </summary>
    Private m_strCurrentFarmName As String

    Public DoNotDisplayCommMessage As Boolean = False

    Private recover_state As NetworkRecoverState = NetworkRecoverState.DONE
    ''' <summary>
    ''' Load the Config.xml file and check the data with the config class 
    ''' in a order to pick a new Config class definition for a new version release.
    ''' </summary>
    Public Sub LoadApplicationConfig_Set()

        Try
            Dim loadConfigFileName As String = SettingFolder & "Config.xml"

            ' Valid here only means the file exists, parses as XML and has a root with content;
            ' deserialization can still fail later in GetConfigData.
            If Not ConfigFileIsValid(loadConfigFileName) Then
                loadConfigFileName = SettingFolder & "Archive\Config.xml"

                If (Not (ConfigFileIsValid(loadConfigFileName))) Then
                    ' Neither file is usable, so a fresh Config is saved, and the Return skips the
                    ' upgrades, the archive backup and the language fix-up.
                    config_set = New Config
                    config_set.Save()
                    Return
                End If
            End If

            Dim OldImageHousesIDList As New List(Of Integer)()

            WriteLoggerFile("mfrmMain", "LoadApplicationConfig_Set", eFunctionGroup.Initialization, 0, "Load application config and setting data")

            ' The upgrades rewrite Config.xml, so they run only when that file is the one loaded.
            If loadConfigFileName = SettingFolder & "Config.xml" Then
                ' The 404 and 409 routines have no Try of their own, so an exception they throw
                ' ends in the outer Catch and a new Config.
                SupportVersion404ControlSetChange()
                SupportVersion409FarmName()
                SupportOLDSiteScanImage(OldImageHousesIDList)
                SupportVersion415MainScreenCollectResolution()
            End If

            'If the laod was succefull
            If (GetConfigData(loadConfigFileName)) Then
                'If the file was loaded as Config.xml then backup it to the Archive\Config.xml
                My.Computer.FileSystem.CreateDirectory(SettingFolder & "Archive")
                ' Only a main file that also deserialized is backed up, so a Config.xml that fails
                ' either check never overwrites the archive copy.
                If loadConfigFileName = SettingFolder & "Config.xml" Then
                    My.Computer.FileSystem.CopyFile(loadConfigFileName, SettingFolder &
                                                    "Archive\Config.xml", True)
                End If

                ' An empty list leaves the deserialized HousesIDs as they are.
                If (OldImageHousesIDList.Count > 0) Then
                    config_set.SiteHousesImageForLocalConnection_Set.HousesIDs = OldImageHousesIDList
                End If
            End If

            ' A language index never set reads as 0, Lang.KEY, which is no display language.
            If config_set.global_set.languageIndex = Lang.KEY Then
                config_set.global_set.languageIndex = Lang.ENGLISH
            End If

            config_set.Save()

        Catch ex As Exception
            ' Any exception from the upgrades, the load or the backup copy lands here and replaces
            ' the whole configuration with defaults.
            WriteErrorToFile("modMain", "LoadApplicationConfig_Set", eFunctionGroup.Initialization, 0, "Error Loading Config.XML:" & ex.ToString)
            WriteErrorToFile("modMain", "LoadApplicationConfig_Set", eFunctionGroup.Initialization, 0, "Creating a new Config.xml file.")
            config_set = New Config
            config_set.Save()
        End Try

    End Sub

    ''' <summary>
    ''' XElement.IsEmpty is true only for a root with no content, such as &lt;Config/&gt;, so a root
    ''' holding only attributes also counts as invalid.
    ''' </summary>
    Private Function ConfigFileIsValid(ConfigFileName As String) As Boolean
        Dim configel As XElement

        If (My.Computer.FileSystem.FileExists(ConfigFileName) = False) Then
            Return False
        Else
            Try
                configel = XElement.Load(ConfigFileName)
            Catch ex As Exception
                Return False
            End Try
            If configel.IsEmpty Then
                Return False
            End If
            Return True
        End If
    End Function

    ''' <summary>
    ''' Rewrites a numeric CollectResolution value as the name of the COLLECT_RESULOTION member with
    ''' that value; a number with no member stays as its digits.
    ''' </summary>
    Private Sub SupportVersion415MainScreenCollectResolution()

        If (My.Computer.FileSystem.FileExists(SettingFolder & "Config.xml") = False) Then
            Exit Sub
        End If

        Dim configEl As XElement = Nothing
        Dim collectResEl As XElement = Nothing
        Dim previouseNode As XElement = Nothing
        Try
            'Try to pick the config data from the config.xml file
            configEl = XElement.Load(SettingFolder & "Config.xml")

            If configEl.IsEmpty Then
                Exit Sub
            End If

            collectResEl = configEl.Element("main_screen_set")
            If (collectResEl Is Nothing) Then Exit Sub
            collectResEl = collectResEl.Element("CollectResolution")
            previouseNode = collectResEl.PreviousNode
            ' A value that is already a name is skipped, so running this again changes nothing.
            If (IsNumeric(collectResEl.Value) = True) Then
                collectResEl.Remove()
                collectResEl.Value = System.Enum.ToObject(GetType(COLLECT_RESULOTION), CByte(collectResEl.Value)).ToString
                previouseNode.AddAfterSelf(collectResEl)
                ' The file is written only after every step succeeds. Any exception, for example a
                ' missing element or a value over 255 failing CByte, goes to the empty Catch and
                ' leaves the file unchanged.
                configEl.Save(SettingFolder & "Config.xml")
            End If
        Catch ex As Exception

        End Try

        DisposeObject(collectResEl)
        DisposeObject(previouseNode)
        DisposeObject(configEl)
    End Sub

    ''' <summary>
    ''' Moves control_set to be the root's last child and saves the file; when control_set is absent
    ''' or already last, nothing is written.
    ''' </summary>
    Private Sub SupportVersion404ControlSetChange()

        If (My.Computer.FileSystem.FileExists(SettingFolder & "Config.xml") = False) Then
            Exit Sub
        End If

        Dim configEl As XElement = XElement.Load(SettingFolder & "Config.xml")

        If configEl.IsEmpty Then
            Exit Sub
        End If

        Dim _lastEl As XElement = CType(configEl.LastNode, XElement)
        Dim _controlSetEl As XElement
        If configEl.Element("control_set") Is Nothing Then
            DisposeObject(configEl)
            Exit Sub
        Else
            If (_lastEl.Name = "control_set") Then
                DisposeObject(_lastEl)
                DisposeObject(configEl)
                Exit Sub
            Else
                _controlSetEl = configEl.Element("control_set")
                ' Removed first because adding an element that still has a parent adds a copy,
                ' which would leave control_set in the file twice.
                _controlSetEl.Remove()
                _lastEl.AddAfterSelf(_controlSetEl)
                configEl.Save(SettingFolder & "Config.xml")
                DisposeObject(_controlSetEl)
            End If
        End If

        DisposeObject(_lastEl)
        DisposeObject(configEl)
    End Sub

    ''' <summary>
    ''' Reads only and never saves; a missing global_set or CurrentFarmName element throws here with
    ''' no local Catch.
    ''' </summary>
    Private Sub SupportVersion409FarmName()
        m_strCurrentFarmName = ""
        If (My.Computer.FileSystem.FileExists(SettingFolder & "Config.xml") = False) Then
            Exit Sub
        End If

        Dim configEl As XElement = XElement.Load(SettingFolder & "Config.xml")

        If configEl.IsEmpty Then
            Exit Sub
        End If

        Dim globalSetEl As XElement = configEl.Element("global_set")
        Dim FarmEl As XElement = globalSetEl.Element("CurrentFarmName")

        If (Not FarmEl.HasElements) Then
            m_strCurrentFarmName = FarmEl.Value
        End If

        DisposeObject(configEl)
        DisposeObject(globalSetEl)
        DisposeObject(FarmEl)
    End Sub

    ''' <summary>
    ''' Figurs if old config file has old Image setting.
    ''' </summary>
    Private Sub SupportOLDSiteScanImage(ByRef OldImageHousesIDList As List(Of Integer))
        ' Takes the first controllers_image_settings under control_set/search_image_settings whose
        ' comm_type_image_setting is Serial, and turns its exist_controllers value into house IDs.
        Dim configEl As XElement = Nothing
        Dim resultEl As XElement = Nothing
        If (My.Computer.FileSystem.FileExists(SettingFolder & "Config.xml") = False) Then
            Exit Sub
        End If

        Try
            configEl = XElement.Load(SettingFolder & "Config.xml")

            If configEl.IsEmpty Then
                Exit Sub
            End If

            If configEl.Element("control_set") IsNot Nothing Then
                resultEl = configEl.Element("control_set").Element("search_image_settings")
                resultEl = resultEl.Elements("controllers_image_settings").FirstOrDefault(Function(x) x.Element("comm_type_image_setting").Value() = "Serial")
                ' The text is converted to ULong implicitly, and ByRef lets this line replace the
                ' caller's list. A non-numeric value or a missing element throws into the empty
                ' Catch, leaving the list as it was.
                OldImageHousesIDList = ParseImage(resultEl.Element("exist_controllers").Value)
            End If

        Catch ex As Exception

        End Try
        DisposeObject(resultEl)
        DisposeObject(configEl)
    End Sub

    ''' <summary>
    ''' Turns a bit mask into 1-based IDs, where a set bit n gives ID n+1. For 5 (binary 101) the
    ''' result is {1, 3}; for 8 it is {4}; for 0 it is an empty list.
    ''' </summary>
    Public Function ParseImage(oldImage As ULong) As List(Of Integer)
        Dim IdList As New List(Of Integer)()
        Dim IsNeedToCountinue As Boolean = True
        Dim checkImage As ULong
        Dim resultImage As ULong

        'Taite error Value Was Out Of Range ULong
        Dim controllerIndex As Integer = 0

        checkImage = oldImage
        While checkImage > 0
            IsNeedToCountinue = True
            If (oldImage >> controllerIndex) > 0 Then
                ' Skips zero bits, shifting checkImage right and counting them in controllerIndex,
                ' until the lowest remaining bit is 1; the increment before Add makes the ID
                ' 1-based.
                While (IsNeedToCountinue = True)
                    resultImage = CType(1, ULong)
                    resultImage = checkImage And resultImage

                    If resultImage = 1 Then
                        controllerIndex += 1
                        IdList.Add(controllerIndex)
                        IsNeedToCountinue = False
                    Else
                        If (controllerIndex >= 64) Then
                            IsNeedToCountinue = False
                        Else
                            checkImage >>= 1
                            controllerIndex += 1
                        End If
                    End If
                End While
            End If
            ' Drops the bit just recorded, so the next pass starts at the bit above it.
            checkImage >>= 1
        End While

        Return IdList
    End Function

    ''' <summary>
    ''' Load Config.Xml into a the Config class
    ''' If Failed create a new config class
    ''' </summary>
    Private Function GetConfigData(ConfigFileName As String) As Boolean
        ' The file is read into this separate object and then copied into config_set by
        ' copy_exist_set.
        Dim config As New Config
        Try
            ' Rebuilt with defaults before reading, so after any failure config_set is a plain
            ' default Config.
            config_set = New Config
            DefaultSettings.DefaultAll()

            If DeserializeXMLFileToObject(GetType(Config), config, ConfigFileName) Then
                config_set.copy_exist_set(config)
                Return True
            Else
                ' {A} marks a failure reported by the deserializer and {B} below marks a thrown
                ' exception; both return False.
                WriteErrorToFile("modMain", "GetConfigData", eFunctionGroup.Initialization, 0, "{A} Error Loading the Config.XML")
                Return False
            End If

        Catch ex As Exception
            WriteErrorToFile("modMain", "GetConfigData", eFunctionGroup.Initialization, 0, "{B} Error Loading the Config.XML")
            Return False
        End Try
    End Function

    Private Function IsTypeOfControllerIsAC2000SE(controller As cController) As Boolean

        ' True for five ControlType values: TNP2000SE, TNP3000SE, FNP4000 and the two SE tunnel
        ' types. Or evaluates every comparison.
        Dim isAC2000SE As Boolean = controller.ControlType = ControllerType.TNP2000SE Or
        controller.ControlType = ControllerType.TNP3000SE Or
        controller.ControlType = ControllerType.FNP4000 Or
        controller.ControlType = ControllerType.TNP2000SETunnel Or
        controller.ControlType = ControllerType.TNP3000SETunnel
        Return isAC2000SE
    End Function

    Public Delegate Sub UpdateMainScreenMessangerDelegate()
    Public Delegate Sub EnableDisableToolsDelegate(ByVal flag As Boolean)
End Module
