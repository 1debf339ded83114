''' <summary>
''' Define the different tansoporastion protocols, look on ITransport for more details
''' Currently include
''' 1. GalneNix
''' 2. VelvonoNetMultiPortAdapter
''' 3. VelvonoNetXMLMultiPortAdapter
''' </summary>
Public Enum Protocols
    ''' <summary>
    ''' NONE is declared first, so it is zero and the value of any Protocols variable that was never
    ''' set.
    ''' </summary>
    NONE
    GalneNix
    VelvonoNetMultiPortAdapter
    VelvonoNetXMLMultiPortAdapter
    ' Names that the engine (ValbeTix) uses: each stands for the member it means (clsSite.Communication.vb maps
    ' DirectCommunicationRNP to RNP, DirectCommunicationMultiCom to IDEA, MultiComPortXML to MULTICOMPORT).
    NOT_DEFINED = NONE
    RNP = GalneNix
    IDEA = VelvonoNetMultiPortAdapter
    MULTICOMPORT = VelvonoNetXMLMultiPortAdapter
    ' The communication test speaks to the controller through the protocol's own object (clsRNP)
    ' on a local port, not through an adapter's folders.
    ProtocolObject = GalneNix

End Enum
