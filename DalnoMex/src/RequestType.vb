''' <summary>
''' Explicit request codes 1, 2 and 254; no member has value 0.
''' </summary>
Public Enum RequestType As Integer
    INSPECT_PASSWORD = 1
    SKIP_PASSWORD = 2
    ATTENTION_ALL = 254
End Enum
