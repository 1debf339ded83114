' Builds a header-less three-by-three grid showing the controller version, plus the version and
' last write time of two assemblies. The controller version text comes from inherited version
' fields. The assembly data is read from files in the directory this assembly was loaded from.
' ReadData returns True without reading anything, so the grid is filled only when
' ConvertDataFromStructureToDataTable runs.
Imports System.Reflection
Imports DalnoMex

Public Class VersionInfo
    Inherits SolnoLio.cAC2000Table


#Region "Constructor"

    Sub New()
        m_intTableCommandID = 254
        _ShowColumnsHeader = False
        m_strTableName = "TableName_Version"
    End Sub

#End Region

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 3
    End Sub
    Public Overrides Function ReadData(ByVal primery As Byte, ByVal offset As UInt16) As Boolean

        Return True

    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal selectedLanguage As DalnoMex.Lang)

        DalnoMex.Utilities.WriteLoggerFile("GENERAL", "TABLE VERSION", 0, 0, "VERSION==>", 0, True, False, "", False, True, "")

        Dim pathFileStr As Uri

        ' CodeBase is a URI string. Wrapping it in Uri and taking LocalPath gives a file system
        ' path, and its directory is where both assemblies are looked up.
        pathFileStr = New Uri(Assembly.GetExecutingAssembly().GetName.CodeBase)

        Dim loadedPath As String = System.IO.Path.GetDirectoryName(pathFileStr.LocalPath)

        WriteLoggerFile("GENERAL", "ConvertDataFromStructureToDataTable", 0, 0, loadedPath, 0, True, False, "", False, True, "")

        ' For example, major 3, minor 1 and revision 7 give "3.1.7" followed by two spaces and the
        ' ACType text.
        Dim AC2000ControllerVersion As String = ControllerVersionMajor.ToString & "." & ControllerVersionMinor.ToString & "." & ControllerVersionRevision.ToString & "  " & ACType.ToString

        ' AddData takes value, row and column. Column 0 holds labels, column 1 holds versions and
        ' column 2 holds file write times, which the controller row leaves empty.
        dg_table.AddData("Controller Version", 0, 0)
        dg_table.AddData(AC2000ControllerVersion, 0, 1)
        dg_table.AddData("UI Server Version", 1, 0)
        dg_table.AddData(Assembly.LoadFrom(loadedPath & "\DalraZo.WebSite.dll").GetName.Version, 1, 1)
        dg_table.AddData(My.Computer.FileSystem.GetFileInfo(loadedPath & "\DalraZo.WebSite.dll").LastWriteTime, 1, 2)
        dg_table.AddData("UI Client Version", 2, 0)
        dg_table.AddData(Assembly.LoadFrom(loadedPath & "\ValbeTix.dll").GetName.Version, 2, 1)
        dg_table.AddData(My.Computer.FileSystem.GetFileInfo(loadedPath & "\ValbeTix.dll").LastWriteTime, 2, 2)

        MyBase.UpdateHelpArray(dg_table)
    End Sub


End Class
