''' <summary>
''' System message codes numbered 1 to 5; no member has the value 0.
''' </summary>
Public Enum eSystemMessages
    '
    'Global information
    '
    msgControllerFound = 1
    msgControllerInfo = 2
    msgSaveDataSucceded = 3
    msgGeneralMessage = 4
    msgControllersFoundDone = 5
End Enum
