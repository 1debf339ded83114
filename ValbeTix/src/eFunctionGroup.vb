''' <summary>
''' Passed in the controller-number slot of WriteLoggerFile/WriteErrorToFile by code that logs for
''' no one controller (start-up, site threads); 0 is the slot's own default.
''' </summary>
Public Enum eFunctionGroup As Byte
    Initialization = 0
End Enum

Public Enum ERROR_LEVELS As Byte
    med = 0
End Enum
