Imports System.Reflection
Imports System.Threading

''' <summary>A web site's engine on no line, and the site and houses inside it, as the tests reach them.</summary>
Friend Module WebEngine
    Private Const Inner As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance

    Friend Function NewWebEngine(Houses As Integer) As clsRNBLEngine
        Return New clsRNBLEngine(eInterfaceConfiguration.WEB, New GUIConfig With {.COM_PORT = "/dev/null", .Baudrate = 9600,
            .WorkingFolder = Path.Combine(Path.GetTempPath(), "valbetix_" & Guid.NewGuid().ToString("N"))}, Houses)
    End Function

    Friend Function SiteOf(Engine As clsRNBLEngine) As clsSite
        Return CType(GetType(clsRNBLEngine).GetProperty("m_objSite", Inner).GetValue(Engine), clsSite)
    End Function

    Friend Function HousesOf(Site As clsSite) As clsMngIns_ControllersManagerDictionary
        Return CType(GetType(clsSite).GetField("dicControllerManagers", Inner).GetValue(Site), clsMngIns_ControllersManagerDictionary)
    End Function

    Friend Function MainScreenTokenOf(Site As clsSite) As CancellationToken
        Return CType(GetType(clsSite).GetField("m_objMainScreenRequestsManagerToken", Inner).GetValue(Site), CancellationTokenSource).Token
    End Function
End Module
