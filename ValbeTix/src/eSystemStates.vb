' Application states numbered implicitly from Connecting at 0 to BackgroundReady at 12, so
' inserting a member renumbers every later one.
Imports System.Reflection
Imports DalnoMex

<Obfuscation(Exclude:=True)>
Public Enum eSystemStates
    Connecting
    Connected
    ConnectedANDStartSearch
    Searching
    Loading
    HouseFound
    HouseNotFound
    Ready
    ReadyEmptySite
    Shutdown
    ScanTimeout
    BackgroundConnecting
    BackgroundReady
End Enum
