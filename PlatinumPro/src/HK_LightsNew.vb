''' <summary>
''' Both classes add nothing to HK_LightBaseNew and inherit its behavior.
''' </summary>
Public Class LightsBroilerNew
    Inherits HK_LightBaseNew

End Class

Public Class LightsLayersNew
    Inherits HK_LightBaseNew

End Class
