Public Enum CheckValidErrorCodes
    ''' <summary>
    ''' Every error is negative, from -9999 to -9993; only EC_NoError is zero.
    ''' </summary>
    EC_Start = -10000
    EC_EmptyCell = -9999
    EC_NotNumeric = -9998
    EC_NotInRange = -9997
    EC_Negative = -9996
    EC_NotInteger = -9995
    EC_DeviceAssigned = -9994
    EC_NotDefined = -9993
    EC_NoError = 0
End Enum
