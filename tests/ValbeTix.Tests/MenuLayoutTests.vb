''' <summary>
''' The menu data files that ship beside ValbeTix.dll, read by the engine's layout parser as a
''' controller's LoadControllerLayout reads them.
''' </summary>
Public Class MenuLayoutTests

    Private Shared Function Menus(ByVal ControllerTypeName As String, ByVal MemoryVersion As Integer) As clsControllerLayoutParser
        config_set = New Config
        Dim dicDeviceGroups As New Dictionary(Of Integer, Dictionary(Of Integer, String))
        Dim byteRsw2Type As Byte = 0
        Return New clsControllerLayoutParser(ControllerType.PLATINUM_PRO, MemoryVersion, 1, 0, LevelControl.CM_ByDay,
                                             New DirectoryInfo(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "Setting", "Metadata")),
                                             ControllerTypeName, DataLoadingType.Generic, dicDeviceGroups, byteRsw2Type)
    End Function

    ''' <summary>
    ''' Send To All compares relays by the enumTables menu IDs, so the menu file must hold each
    ''' table under that ID, with its command and class.
    ''' </summary>
    <Fact>
    Public Sub EachFamilysMenuFileGivesItsTablesUnderTheSendToAllMenuIDs()
        Dim objPlatinum = Menus("BC_3010", 11)
        Dim objMenus As New clsMenuManager(objPlatinum.ExportClassesDefinition)
        Assert.Subset(New HashSet(Of Integer)(objMenus.GetTableMenusIDs()),
                      New HashSet(Of Integer)({enumTables.iSilo, enumTables.iLightPrograms, 244, enumTables.iFoggerProgram, enumTables.iCoolPad}.Select(Function(e) CInt(e))))
        Assert.Equal(36, objMenus.GetCommandID(enumTables.iCoolPad))
        Assert.Equal("CoolPad", objMenus.MenuMainClassName(enumTables.iCoolPad))
        Assert.Equal(8, objPlatinum.ExportMenu().SubMenus.Count)

        Dim objAC2000 As New clsMenuManager(Menus("AC2000", 0).ExportClassesDefinition)
        Assert.Equal("ControlFoggers", objAC2000.MenuMainClassName(enumTables.iFoggerProgram))
        Assert.Equal(-1, objAC2000.GetCommandID(enumTables.iCoolPad))
    End Sub
End Class
