Imports DalnoMex.Utilities
Imports DalnoMex
Imports SolnoLio

''' <summary>
''' This Class present the version info table
''' Table will be used in uilanguage , uiserver or uiclient projects (only)
''' </summary>
''' <remarks></remarks>
Public Class VersionInfo
    Inherits cRSW2Table

    'The same object of the settings 
    Private Property m_intControllerVersionMajor As Integer
    Private Property m_intControllerVersionMinor As Integer
    Private Property m_intControllerVersionRevision As Integer

    Public Sub New()
        m_intTableCommandID = 254 'Fix number
        _ShowColumnsHeader = False
    End Sub

    ''' <summary>
    ''' Copy controller version fro preferences
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' TablePreferncesSet is typed Object, so these property reads are late bound. A
        ' preferences object without these members fails at run time, not at compile time.
        Me.m_intControllerVersionRevision = TablePreferncesSet.ControllerVersionRevision
        Me.m_intControllerVersionMajor = TablePreferncesSet.ControllerVersionMajor
        Me.m_intControllerVersionMinor = TablePreferncesSet.ControllerVersionMinor
    End Sub

    ''' <summary>
    ''' Number of columns and Rows that represent the table
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3   'col0=dt name,col1=Version ,col2=timestamp 
        m_intTableTotalRows = 3      'rows : Controller , UIServer , UIClient
    End Sub

    ''' <summary>
    ''' No Data request
    ''' </summary>
    ''' <param name="Primery"></param>
    ''' <param name="offset"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides Function ReadData(ByVal Primery As Byte, ByVal offset As UInt16) As Boolean
        'No Data request (it is local date)
        Return True
    End Function

    ''' <summary>
    ''' Build table for the presentation
    ''' </summary>
    ''' <param name="dg_table"></param>
    ''' <param name="SelectedLanguage"></param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Dim path As String

        WriteLoggerFile("GENERAL", "TABLE VERSION", CType(MODULES_NAMES.UNKNOWN, MODULES_NAMES), 0, "VERSION==>")

        ' CodeBase is a URI, and LocalPath turns it into a file path. Both DLLs below are
        ' looked for in this assembly's folder.
        path = New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath
        path = IO.Path.GetDirectoryName(path)

        WriteLoggerFile("GENERAL", "ConvertDataFromStructureToDataTable", CType(MODULES_NAMES.UNKNOWN, MODULES_NAMES), 0, path)

        ' For example, major 2, minor 5 and revision 13 give "2.5.13".
        Dim controller_version As String = [String].Format("{0}.{1}.{2}", Me.m_intControllerVersionMajor, Me.m_intControllerVersionMinor, Me.m_intControllerVersionRevision)
        Dim ui_server_version As System.Version
        Dim ui_client_version As System.Version
        Dim ui_server_timestamp As Date
        Dim ui_client_timestamp As Date

        ' The controller row gets no timestamp, so its column 2 stays empty.
        dg_table.AddData("Controller Version", 0, 0)
        dg_table.AddData(controller_version, 0, 1)

        dg_table.AddData("UI Server Version", 1, 0)
        ' LoadFrom throws if the file is missing from that folder. In .NET Framework an
        ' assembly loaded this way stays in the application domain until it unloads.
        ui_server_version = System.Reflection.Assembly.LoadFrom(path & "\DalraZo.WebSite.dll").GetName.Version
        dg_table.AddData(ui_server_version, 1, 1)

        ' This is the file's last write time in local time, not a build time taken from the
        ' assembly.
        ui_server_timestamp = My.Computer.FileSystem.GetFileInfo(path & "\DalraZo.WebSite.dll").LastWriteTime
        dg_table.AddData(ui_server_timestamp, 1, 2)

        dg_table.AddData("UI Client Version", 2, 0)
        ui_client_version = System.Reflection.Assembly.LoadFrom(path & "\ValbeTix.dll").GetName.Version
        dg_table.AddData(ui_client_version, 2, 1)

        ui_client_timestamp = My.Computer.FileSystem.GetFileInfo(path & "\ValbeTix.dll").LastWriteTime
        dg_table.AddData(ui_client_timestamp, 2, 2)

        MyBase.UpdateHelpArray(dg_table)
    End Sub

End Class
