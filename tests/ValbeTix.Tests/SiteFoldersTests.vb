''' <summary>
''' The site's request folders where the host names none: each defaults into the working folder.
''' </summary>
Public Class SiteFoldersTests

    <Fact>
    Public Sub UnnamedOutboxAndErrorFoldersDefaultIntoTheWorkingFolder()
        Dim objGUI As New GUIConfig With {.COM_PORT = "/dev/null", .Baudrate = 9600,
            .WorkingFolder = Path.Combine(Path.GetTempPath(), "valbetix_" & Guid.NewGuid().ToString("N"))}
        Using objEngine As New clsRNBLEngine(eInterfaceConfiguration.TOUCH, objGUI, 1)
            Assert.Equal(modConsts.ApplicationDataFolder & "Parser_Outbox\", objGUI.ProtocolOutboxFolder)
            Assert.Equal(modConsts.ApplicationDataFolder & "Parser_Dumped\", objGUI.ProtocolErrorFolder)
            Assert.Equal(modConsts.ApplicationDataFolder & "GW_Outbox\", modConsts.ProtocolOutboxFolder)
            Assert.Equal(modConsts.ApplicationDataFolder & "GW_Dumped\", modConsts.ProtocolErrorFolder)
        End Using
    End Sub
End Class
