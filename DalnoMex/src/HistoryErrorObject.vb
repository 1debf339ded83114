''' <summary>
''' Holds one history error: its code and description, the table, the house and the collect state.
''' </summary>
Public Structure HistoryErrorObject
    Dim ErrorCode As Integer
    Dim ErrorDescription As String
    Dim Table As String
    Dim HouseID As Integer
    Dim HouseName As String
    Dim CollectState As String
End Structure
