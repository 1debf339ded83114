' Carries the outcome of a range check: Reset starts from a copy of the given table with no error
' and zero bounds, and SetError records the failing code, a message key and the allowed minimum
' and maximum.
Imports System.Data

Public Class CheckValidationResult
    Public CheckValidationChanges As DataTable
    Public ErrorMsg As String
    Public ErrorCode As CheckValidErrorCodes
    Public MinValue As Object
    Public MaxValue As Object

    Public Sub New()

    End Sub
    Public Sub Reset(ByVal DataTable As DataTable)
        Me.CheckValidationChanges = DataTable.Copy()
        ErrorCode = CheckValidErrorCodes.EC_NoError
        ErrorMsg = ""
        MinValue = 0
        MaxValue = 0
    End Sub

    Public Sub SetError(_MinValue As Object, _MaxValue As Object, Optional _ErrorCode As CheckValidErrorCodes = CheckValidErrorCodes.EC_NotInRange,
                        Optional _ErrorMsgKey As String = "LangKey_CheckValidMsg")
        ErrorCode = _ErrorCode
        ' ErrorMsg keeps the key that was passed in, not resolved text.
        ErrorMsg = _ErrorMsgKey
        MinValue = _MinValue
        MaxValue = _MaxValue
    End Sub
End Class
