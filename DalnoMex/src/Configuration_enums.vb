''' <summary>
''' Two integer enums: status codes for hot-key reads and refreshes, and the chosen interface
''' configuration.
''' </summary>
Public Enum HotKeysStatus As Integer
    IDLE = 0
    READING
    READ_FAIL
    READ_DONE
    REFRESH_DONE
    REFRESH_FAIL
End Enum

Public Enum InterfaceConfiguration As Integer
    TOUCH = 0
    LOCAL_VELVONO_NET
    REMOTE_VELVONO_NET
End Enum
