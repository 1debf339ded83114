''' <summary>
''' Delegate types that report the results of controller requests. Each takes an eRNBLResult first.
''' Most then name the house, and often the room, that they concern, along with a RequestID for
''' matching a reply to its request and the data that was read.
''' </summary>
Public Delegate Sub GetControllersMenusAndLayoutsCallback(ByVal Result As eRNBLResult, ByVal ControllersLayouts As Dictionary(Of Integer, clsControllerLayout))
Public Delegate Sub GetControllerMenuAndLayoutCallback(ByVal Result As eRNBLResult, ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal Menu As clsMenuItem, ByVal RequestID As String)

''' <summary>
''' Site info arrives as a DataSet plus a status map keyed by Integer.
''' </summary>
Public Delegate Sub GetControllersSiteInfoCallback(ByVal Result As eRNBLResult, ByVal RequestID As String, ByVal ResultDataSet As DataSet, ByVal HousesStatus As Dictionary(Of Integer, clsHouseStatus))

Public Delegate Sub GetTableCallback(ByVal Result As eRNBLResult, ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal MenuID As Integer, ByVal RequestID As String, ByVal TableData As DataSet)
''' <summary>
''' Save and send-to-all carry no data, only the result and the house, room, menu and request they
''' concern.
''' </summary>
Public Delegate Sub SaveCallback(ByVal Result As eRNBLResult, ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal MenuID As Integer, RequestID As String)
Public Delegate Sub SendToAllCallback(ByVal Result As eRNBLResult, ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal MenuID As Integer, RequestID As String)
Public Delegate Sub GetControllerStatusCallback(ByVal Result As eRNBLResult, ByVal HouseNumber As Integer, ByVal RoomNumber As Integer, ByVal RequestID As String, ByVal ControllerStatus As clsControllerStatus)

''' <summary>
''' The com test names a house only and has no room or request ID.
''' </summary>
Public Delegate Sub ComTestCallback(ByVal Result As eRNBLResult, ByVal HouseNumber As Integer, ByVal ComTestResult As clsComTestResult)

Public Delegate Sub StopSirenCallback(ByVal Result As eRNBLResult, HouseNumber As Integer, RoomNumber As Integer, RequestID As String)

Public Delegate Sub SearchCallback(Result As eRNBLResult, HouseScaned As clsScanedHouse)
