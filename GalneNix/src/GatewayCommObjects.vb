' The gateway communication objects that RNMultiCommPortAdapter (VelvonoNetAPI.cs, MultiPortAPI.cs) and ValbeTix
' (clsSite.Construction.vb) import. Only what those files use is here.
Namespace GatewayCommObjects
    ' GalneNix.GatewayCommObjects: imported by VelvonoNetAPI.cs and, as types, by clsSite.Construction.vb.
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
