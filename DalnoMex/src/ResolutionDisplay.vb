''' <summary>
''' Display resolution choice; Low is 0 and the default, High is 1.
''' </summary>
Public Enum ResolutionDisplay As Integer
    Low
    High

End Enum
