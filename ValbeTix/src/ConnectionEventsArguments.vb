' Defines plain argument holders, each gathering the parameters of one kind of request made
' against a controller or site, built by a constructor that copies its parameters into public
' fields. Several of them also keep a callback delegate next to the request data. Every class with
' a TargetRoomNumber field sets it to 0 in its initializer, and no constructor takes it, so a
' nonzero room has to be written to the field after construction. DataSet, List and Object
' arguments are stored by reference, so the holder and the caller share the same instance.
#Region "Search Range Arguments"
''' <summary>
''' Carries a search request; unlike most holders here it has neither a TargetRoomNumber field nor a
''' callback field.
''' </summary>
Public Class SearchRangeCallArguments
    Public RequestID As String
    Public TokenID As String
    Public HousesNumbersToSearch As Integer
    Public MaxNumberOfHousesOnSite As Integer
    Public ClientLanguageIndex As Integer

    ''' <summary>
    ''' Stores all five arguments exactly as given; no range checks are made, so a zero or negative
    ''' count passes through unchanged.
    ''' </summary>
    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal HousesNumbersToSearch As Integer, ByVal MaxNumberOfHousesOnSite As Integer, ByVal ClientLanguageIndex As Integer)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.HousesNumbersToSearch = HousesNumbersToSearch
        Me.MaxNumberOfHousesOnSite = MaxNumberOfHousesOnSite
        Me.ClientLanguageIndex = ClientLanguageIndex
    End Sub
End Class

#End Region

#Region "GetTable"
''' <summary>
''' Holds one table read request for a single house and menu; IsIgnoreCache and IsForExportData are
''' only stored here, and any effect they have comes from the code that reads this object.
''' </summary>
Public Class GetTableCallArguments
    Public RequestID As String
    Public TokenID As String
    Public TargetHouseNumber As Integer
    ''' <summary>
    ''' Field initializers run before the constructor body, and the constructor never assigns this
    ''' field, so it stays 0 unless a caller writes it afterwards.
    ''' </summary>
    Public TargetRoomNumber As Integer = 0
    Public MenuID As Integer
    Public ClientLanguageIndex As Integer
    Public ResponseCallBack As GetTableCallback
    Public IsIgnoreCache As Boolean
    Public IsForExportData As Boolean
    ''' <summary>
    ''' ResponseCallBack is stored without a check, so Nothing is accepted and kept as Nothing.
    ''' </summary>
    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal TargetHouseNumber As Integer, ByVal MenuID As Integer, ByVal ClientLanguageIndex As Integer, ByVal ResponseCallBack As GetTableCallback, ByVal IsIgnoreCache As Boolean, ByVal IsForExportData As Boolean)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.TargetHouseNumber = TargetHouseNumber
        Me.MenuID = MenuID
        Me.ClientLanguageIndex = ClientLanguageIndex
        Me.ResponseCallBack = ResponseCallBack
        Me.IsIgnoreCache = IsIgnoreCache
        Me.IsForExportData = IsForExportData
    End Sub
End Class
#End Region

#Region "Save"
''' <summary>
''' Holds a save request, pairing the DataSet to transmit with the house and menu it is meant for.
''' </summary>
Public Class SaveCallArguments
    Public RequestID As String
    Public TokenID As String
    Public TargetHouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public MenuID As Integer
    Public DataToTransmit As DataSet
    Public ClientLanguageIndex As Integer
    Public ResponseCallback As SaveCallback

    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal TargetHouseNumber As Integer, ByVal MenuID As Integer, ByVal DataToTransmit As DataSet, ByVal ClientLanguageIndex As Integer, ByVal ResponseCallback As SaveCallback)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.TargetHouseNumber = TargetHouseNumber
        Me.MenuID = MenuID
        ' Only the reference is stored, so edits the caller makes to the DataSet after
        ' construction are seen by whoever later reads this field.
        Me.DataToTransmit = DataToTransmit
        Me.ClientLanguageIndex = ClientLanguageIndex
        Me.ResponseCallback = ResponseCallback
    End Sub
End Class
#End Region

#Region "Send to all"
''' <summary>
''' Holds a send-to-all request: TargetHouseNumber names one house, while DestinationHousesList
''' holds the house numbers the data is addressed to.
''' </summary>
Public Class SendToAllCallArguments
    Public RequestID As String
    Public TokenID As String
    Public TargetHouseNumber As Integer
    ''' <summary>
    ''' The empty list created here is replaced by the constructor's argument, so after construction
    ''' the field is exactly what the caller passed, including Nothing.
    ''' </summary>
    Public DestinationHousesList As New List(Of Integer)
    Public TargetRoomNumber As Integer = 0
    Public MenuID As Integer
    Public DataToTransmit As DataSet
    Public ClientLanguageIndex As Integer
    Public ResponseCallback As SendToAllCallback

    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal TargetHouseNumber As Integer, ByVal DestinationHousesList As List(Of Integer), ByVal MenuID As Integer, ByVal DataToTransmit As DataSet, ByVal ClientLanguageIndex As Integer, ByVal ResponseCallback As SendToAllCallback)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.TargetHouseNumber = TargetHouseNumber
        ' Shares the caller's list instance, so adding or removing house numbers from that list
        ' later also changes this request.
        Me.DestinationHousesList = DestinationHousesList
        Me.MenuID = MenuID
        Me.DataToTransmit = DataToTransmit
        Me.ClientLanguageIndex = ClientLanguageIndex
        Me.ResponseCallback = ResponseCallback
    End Sub
End Class

''' <summary>
''' Holds the arguments for cancelling a send-to-all; it has no RequestID field, so it cannot be
''' paired with an earlier SendToAllCallArguments through a request ID.
''' </summary>
Public Class CancelSendToAllCallArguments
    Public TokenID As String
    Public HouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public MenuID As Integer
    Public ClientLanguageIndex As Integer

    Public Sub New(ByVal TokenID As String, ByVal TargetHouseNumber As Integer, ByVal MenuID As Integer, ByVal ClientLanguageIndex As Integer)
        Me.TokenID = TokenID
        ' The constructor parameter is named TargetHouseNumber but is stored in the HouseNumber
        ' field, so code reading this object must use HouseNumber.
        Me.HouseNumber = TargetHouseNumber
        Me.MenuID = MenuID
        Me.ClientLanguageIndex = ClientLanguageIndex
    End Sub
End Class
#End Region

#Region "Get min max"
''' <summary>
''' Addresses one cell of a table by RowNumber and ColumnNumber within OriginTableData, for a given
''' house and menu.
''' </summary>
Public Class GetMinMaxCallArguments
    Public TokenID As String
    Public HouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public MenuID As Integer
    ''' <summary>
    ''' Row and column are Short, so they are limited to -32768 through 32767; an Integer outside
    ''' that range cannot be stored here without an overflow error.
    ''' </summary>
    Public RowNumber As Short
    Public ColumnNumber As Short
    Public OriginTableData As DataSet
    Public ClientLanguageIndex As Integer

    Public Sub New(ByVal TokenID As String, ByVal HouseNumber As Integer, ByVal MenuID As Integer, ByVal RowNumber As Short, ByVal ColumnNumber As Short, ByVal OriginTableData As DataSet, ByVal ClientLanguageIndex As Integer)
        Me.TokenID = TokenID
        Me.HouseNumber = HouseNumber
        Me.MenuID = MenuID
        Me.RowNumber = RowNumber
        Me.ColumnNumber = ColumnNumber
        Me.OriginTableData = OriginTableData
        Me.ClientLanguageIndex = ClientLanguageIndex
    End Sub
End Class
#End Region

#Region "CheckValidation"
''' <summary>
''' Carries one cell value together with its position and the DataSet it came from; Value is typed
''' Object, so any cell type can be passed, and value types are boxed.
''' </summary>
Public Class CheckValidationCallArguments
    Public TokenID As String
    Public TargetHouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public MenuID As Integer
    Public Value As Object
    Public RowNumber As Short
    Public ColumnNumber As Short
    ''' <summary>
    ''' Like the other DataSet fields here, this keeps a reference, so the table seen through it
    ''' reflects any later changes the caller makes.
    ''' </summary>
    Public OriginTableData As DataSet
    Public ClientLanguageIndex As Integer
    Public Sub New(ByVal TokenID As String, ByVal TargetHouseNumber As Integer, ByVal MenuID As Integer, ByVal Value As Object, ByVal RowNumber As Short, ByVal ColumnNumber As Short, ByVal OriginTableData As DataSet, ByVal ClientLanguageIndex As Integer)
        Me.TokenID = TokenID
        Me.TargetHouseNumber = TargetHouseNumber
        Me.MenuID = MenuID
        Me.Value = Value
        Me.RowNumber = RowNumber
        Me.ColumnNumber = ColumnNumber
        Me.OriginTableData = OriginTableData
        Me.ClientLanguageIndex = ClientLanguageIndex
    End Sub
End Class
#End Region

#Region "Get Controller Menu Layout"
''' <summary>
''' Single-house form of the menu and layout request; GetControllersMenuLayoutCallArguments below is
''' the multi-house form, taking a list of house numbers and a different callback type.
''' </summary>
Public Class GetControllerMenuLayoutCallArguments
    Public RequestID As String
    Public TokenID As String
    Public HouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public ClientLanguageIndex As Integer
    Public ResponseCallback As GetControllerMenuAndLayoutCallback

    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal HouseNumber As Integer, ByVal ClientLanguageIndex As Integer, ByVal ResponseCallback As GetControllerMenuAndLayoutCallback)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.HouseNumber = HouseNumber
        Me.ClientLanguageIndex = ClientLanguageIndex
        Me.ResponseCallback = ResponseCallback
    End Sub
End Class

Public Class GetControllersMenuLayoutCallArguments
    Public RequestID As String
    Public TokenID As String
    ''' <summary>
    ''' Stored by reference, so changes the caller makes to this list after construction are visible
    ''' through this field.
    ''' </summary>
    Public TargetHousesNumber As List(Of Integer)
    Public TargetRoomNumber As Integer = 0
    Public ClientLanguageIndex As Integer
    Public ResponseCallback As GetControllersMenusAndLayoutsCallback

    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal TargetHousesNumber As List(Of Integer), ByVal ClientLanguageIndex As Integer, ByVal ResponseCallback As GetControllersMenusAndLayoutsCallback)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.TargetHousesNumber = TargetHousesNumber
        Me.ClientLanguageIndex = ClientLanguageIndex
        Me.ResponseCallback = ResponseCallback
    End Sub
End Class

#End Region

#Region "Get Site Controllers Info"
''' <summary>
''' Site-wide request: it names no house, room or menu, only the token, language index and callback.
''' </summary>
Public Class GetSiteControllersInfoCallArguments
    Public RequestID As String
    Public TokenID As String
    Public ClientLanguageIndex As Integer
    Public ResponseCallback As GetControllersSiteInfoCallback

    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal ClientLanguageIndex As Integer, ByVal ResponseCallback As GetControllersSiteInfoCallback)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.ClientLanguageIndex = ClientLanguageIndex
        Me.ResponseCallback = ResponseCallback
    End Sub
End Class
#End Region

#Region "Lock Table"
''' <summary>
''' LockTableCallArguments and UnlockTableCallArguments have identical fields and constructors, so
''' which action is meant is carried only by the type of the object passed.
''' </summary>
Public Class LockTableCallArguments
    Public RequestID As String
    Public TokenID As String
    Public HouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public MenuID As Integer
    Public ClientLanguageIndex As Integer

    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal HouseNumber As Integer, ByVal MenuID As Integer, ByVal ClientLanguageIndex As Integer)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.HouseNumber = HouseNumber
        Me.MenuID = MenuID
        Me.ClientLanguageIndex = ClientLanguageIndex
    End Sub
End Class
#End Region

#Region "Unlock Table"
Public Class UnlockTableCallArguments
    Public RequestID As String
    Public TokenID As String
    Public HouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public MenuID As Integer
    Public ClientLanguageIndex As Integer

    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal HouseNumber As Integer, ByVal MenuID As Integer, ByVal ClientLanguageIndex As Integer)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.HouseNumber = HouseNumber
        Me.MenuID = MenuID
        Me.ClientLanguageIndex = ClientLanguageIndex
    End Sub
End Class
#End Region

#Region "Stop Siren"
''' <summary>
''' Addresses a whole house rather than a menu, and stores a StopSirenCallback next to the house
''' number.
''' </summary>
Public Class StopSirenCallArguments
    Public RequestID As String
    Public TokenID As String
    Public HouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public ClientLanguageIndex As Integer
    Public ResponseCallBack As StopSirenCallback

    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal HouseNumber As Integer, ByVal ClientLanguageIndex As Integer, ByVal ResponseCallBack As StopSirenCallback)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.HouseNumber = HouseNumber
        Me.ClientLanguageIndex = ClientLanguageIndex
        Me.ResponseCallBack = ResponseCallBack
    End Sub
End Class
#End Region

#Region "GetStatus"
''' <summary>
''' Status request for one house; the callback is stored without a null check, like the other
''' callbacks in these holders.
''' </summary>
Public Class GetControllerStatusCallArguments
    Public RequestID As String
    Public TokenID As String
    Public TargetHouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public ClientLanguageIndex As Integer
    Public ResponseCallBack As GetControllerStatusCallback

    Public Sub New(ByVal RequestID As String, ByVal TokenID As String, ByVal TargetHouseNumber As Integer, ByVal ClientLanguageIndex As Integer, ByVal ResponseCallBack As GetControllerStatusCallback)
        Me.RequestID = RequestID
        Me.TokenID = TokenID
        Me.TargetHouseNumber = TargetHouseNumber
        Me.ClientLanguageIndex = ClientLanguageIndex
        Me.ResponseCallBack = ResponseCallBack
    End Sub
End Class

#End Region

#Region "Unlock Controller"
''' <summary>
''' The only holder that also carries a clsUser, which the constructor stores unchanged.
''' </summary>
Public Class UnlockControllerCallArguments
    Public TokenID As String
    Public TargetHouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public ClientLanguageIndex As Integer
    Public ClientUser As clsUser

    Public Sub New(ByVal TokenID As String, ByVal TargetHouseNumber As Integer, ByVal ClientLanguageIndex As Integer, ByVal ClientUser As clsUser)
        Me.TokenID = TokenID
        Me.TargetHouseNumber = TargetHouseNumber
        Me.ClientLanguageIndex = ClientLanguageIndex
        Me.ClientUser = ClientUser
    End Sub


End Class
#End Region

#Region "Lock Controller"
''' <summary>
''' Has the same fields as UnlockControllerCallArguments except ClientUser, and no RequestID or
''' callback.
''' </summary>
Public Class LockControllerCallArguments
    Public TokenID As String
    Public TargetHouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public ClientLanguageIndex As Integer

    Public Sub New(ByVal TokenID As String, ByVal TargetHouseNumber As Integer, ByVal ClientLanguageIndex As Integer)
        Me.TokenID = TokenID
        Me.TargetHouseNumber = TargetHouseNumber
        Me.ClientLanguageIndex = ClientLanguageIndex
    End Sub
End Class
#End Region

#Region "Event Confirmation"
''' <summary>
''' EventConfirmed holds an eEventConfirmation value and AdditionalData holds any Object, Nothing
''' included; both are stored unchanged.
''' </summary>
Public Class EventConfirmaationCallArguments
    Public TokenID As String
    Public TargetHouseNumber As Integer
    Public TargetRoomNumber As Integer = 0
    Public ClientLanguageIndex As Integer
    Public EventConfirmed As eEventConfirmation
    Public AdditionalData As Object
    Public Sub New(ByVal TokenID As String, ByVal TargetHouseNumber As Integer, ByVal ClientLanguageIndex As Integer, ByVal EventConfirmed As eEventConfirmation, ByVal AdditionalData As Object)
        Me.TokenID = TokenID
        Me.TargetHouseNumber = TargetHouseNumber
        Me.ClientLanguageIndex = ClientLanguageIndex
        Me.EventConfirmed = EventConfirmed
        Me.AdditionalData = AdditionalData
    End Sub

End Class
#End Region

#Region "Com test"
''' <summary>
''' Describes a port test and is the only holder without a TokenID; it carries a port name, baud
''' rate, house number and callback.
''' </summary>
Public Class ComTestCallArguments
    Public ComPort As String
    Public Baudrate As Integer
    Public HouseNumber As Integer

    Public ResponseCallBack As ComTestCallback

    ''' <summary>
    ''' Neither the port name nor the baud rate is checked; whatever values are given are stored.
    ''' </summary>
    Public Sub New(ByVal ComPort As String, ByVal Baudrate As Integer, ByVal HouseNumber As Integer, ByVal ResponseCallBack As ComTestCallback)
        Me.ComPort = ComPort
        Me.Baudrate = Baudrate
        Me.HouseNumber = HouseNumber
        Me.ResponseCallBack = ResponseCallBack
    End Sub

End Class
#End Region

#Region "Get History Tables"
''' <summary>
''' Carries only the token, which is the one value its constructor takes.
''' </summary>
Public Class GetHistoryTablesCallArguments
    Public TokenID As String

    Public Sub New(ByVal TokenID As String)
        Me.TokenID = TokenID

    End Sub

End Class
#End Region
