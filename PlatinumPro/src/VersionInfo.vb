' Fills a fixed, header-less table with version details: the controller type, the controller
' version from configuration, and the assembly version and last write time of two DLLs in the
' running assembly's directory. ReadData reads nothing, so all values come from configuration and
' local files.
Imports DalnoMex

Public Class VersionInfo
    Inherits cPlatinumProTable
#Region "Local members"

#End Region
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 254
        _ShowColumnsHeader = False
        m_strTableName = "TableName_Version"
    End Sub
#Region "InitializeTable"
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub
#End Region

#Region "SetRowsAndColsNum"
    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 is the label key, column 1 the value, and column 2 a file timestamp.
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 4
    End Sub
#End Region

#Region "ReadData"
    ''' <summary>
    ''' ReadData
    ''' </summary>
    ''' <param name="Primery"></param>
    ''' <param name="offset"></param>
    ''' <returns></returns>
    ''' <remarks>20150701</remarks>
    Public Overrides Function ReadData(Primery As Byte, offset As UInt16) As Boolean
        ' Returns success without reading anything.
        Return True
    End Function
#End Region

#Region "ConvertDataFromStructureToDataTable"
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Utilities.WriteLoggerFile("GENERAL", "TABLE VERSION", DebugLevel.Always, 0, "VERSION==>", 0, True, False, "", False, True, "", False)

        ' The CodeBase URI is converted to a local path, and its directory is used to find the
        ' DLLs.
        Dim WebDirectory As String = System.IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName.CodeBase).LocalPath)

        Utilities.WriteLoggerFile("GENERAL", "ConvertDataFromStructureToDataTable", DebugLevel.Always, 0, WebDirectory, 0, True, False, "", False, True, "", False)

        ' Joined as major.minor.revision, for example "3.1.7".
        Dim ControllerVersion As String = m_objConfigurator.m_objHouseInfo.ControllerVersionMajor.ToString & "." & m_objConfigurator.m_objHouseInfo.ControllerVersionMinor.ToString & "." & m_objConfigurator.m_objHouseInfo.ControllerVersionRevision.ToString

        Dim Line As Int16 = 0


        dg_table.AddData("AP_HouseScan_CONTROLLER_TYPE", Line, 0)
        dg_table.AddData("AP_ControllerTypes_" & m_objConfigurator.m_objHouseInfo.strControllerType, Line, 1)
        Line += 1

        dg_table.AddData("LangKey_ContVersion", Line, 0)
        dg_table.AddData(ControllerVersion, Line, 1)
        Line += 1

        dg_table.AddData("LangKey_UIServerVersion", Line, 0)
        ' The DLL is loaded only to read its assembly version; a missing file makes this call
        ' throw.
        Dim webAss As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(WebDirectory & "\DalraZo.WebSite.dll")

        dg_table.AddData(webAss.GetName.Version, Line, 1)


        dg_table.AddData(My.Computer.FileSystem.GetFileInfo(WebDirectory & "\DalraZo.WebSite.dll").LastWriteTime, Line, 2)
        Line += 1

        dg_table.AddData("LangKey_UIClientVersion", Line, 0)

        Dim ass As System.Reflection.Assembly = System.Reflection.Assembly.LoadFrom(WebDirectory & "\ValbeTix.dll")
        dg_table.AddData(ass.GetName.Version, Line, 1)


        ' The last row does not advance Line, because no further rows follow.
        dg_table.AddData(My.Computer.FileSystem.GetFileInfo(WebDirectory & "\ValbeTix.dll").LastWriteTime, Line, 2)

        UpdateHelpArray(dg_table)
    End Sub
#End Region

End Class
