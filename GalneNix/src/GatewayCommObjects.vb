' The gateway communication objects that 027 (VelvonoNetAPI.cs, MultiPortAPI.cs) and 029
' (clsSite.2.vb) import. Only what those files use is here.
Namespace GatewayCommObjects
    ' GalneNix.GatewayCommObjects: imported by VelvonoNetAPI.cs and, as types, by clsSite.2.vb.
    Public Class clsWriteDataToController
    End Class

    Public Class clsGatewayConstants
    End Class

    Public Class WriteMessageContainer
    End Class
End Namespace

Namespace Global.GatewayCommObjects
    ''' <summary>
    ''' Kind of a request file that MultiPortAPI.execMessage writes: read values or set them.
    ''' </summary>
    Public Enum eRequestType
        None
        GetValues
        SetValues
    End Enum
End Namespace
