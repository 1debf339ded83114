''' <summary>
''' The engine's start loads Config.xml from the settings folder and falls back to the archive copy
''' when Config.xml is missing or broken. It runs alone, because it sets the shared settings.
''' </summary>
<Collection("Config load")>
Public Class ConfigLoadTests

    <Theory>
    <InlineData(Nothing)>
    <InlineData("<Config><comm_set>")>
    Public Sub AMissingOrBrokenConfigIsRestoredFromTheArchive(ByVal ConfigText As String)
        Dim strOldFolder As String = SettingFolder
        SettingFolder = Path.Combine(Path.GetTempPath(), "ValbeTixConfig" & Guid.NewGuid().ToString("N")) & Path.DirectorySeparatorChar
        Try
            Directory.CreateDirectory(SettingFolder & "Archive")
            Dim objArchived As New Config
            objArchived.comm_set.TimeToKeepTableAliveSeconds = 123
            Using writer As New StreamWriter(SettingFolder & "Archive\Config.xml")
                Call New Xml.Serialization.XmlSerializer(GetType(Config)).Serialize(writer, objArchived)
            End Using
            If ConfigText IsNot Nothing Then File.WriteAllText(SettingFolder & "Config.xml", ConfigText)

            LoadApplicationConfig_Set()

            Assert.Equal(123, config_set.comm_set.TimeToKeepTableAliveSeconds)
        Finally
            Directory.Delete(SettingFolder, True)
            SettingFolder = strOldFolder
        End Try
    End Sub
End Class

<CollectionDefinition("Config load", DisableParallelization:=True)>
Public Class ConfigLoadCollection
End Class
