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

End Enum
