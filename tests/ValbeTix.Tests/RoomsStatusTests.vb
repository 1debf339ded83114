''' <summary>
''' A pig house's controller status, as the site hands the engine's ControllerStatus request to its
''' rooms manager: the gateway and the touch panel take the first answer, so it must hold every room.
''' </summary>
Public Class RoomsStatusTests

    Private Shared Function Status(ByVal RoomsCount As Integer) As List(Of clsControllerStatus)
        config_set = New Config
        EventManagerObj = New clsEventsManager
        Dim lstAnswers As New List(Of clsControllerStatus)
        Dim objHouse As New clsRoomsManager(3, Nothing, Nothing, eInterfaceConfiguration.VELVONO_NET)
        objHouse.Controller = New cControl_Generic(Nothing)
        For intRoom As Integer = 1 To RoomsCount
            Dim objRoom As New clsControllerManager(3, Nothing, Nothing, eInterfaceConfiguration.VELVONO_NET, 10)
            objRoom.Controller = New cControl_Generic(Nothing) With {.RoomNumber = intRoom}
            objHouse.AddNewRoom(intRoom, objRoom)
        Next
        Dim objRequest As New clsRNBLEngine.RNBLRequest("status", Nothing, clsRNBLEngine.eRequestKind.ControllerStatus, clsRNBLEngine.ePriority.Regular,
                                                        clsRNBLEngine.ePersonality.Israeli, Lang.English, eRequestTypes.RT_GET,
                                                        New GetControllerStatusCallback(Sub(Result, House, Room, ID, ControllerStatus) lstAnswers.Add(ControllerStatus)))
        objRequest.Properties.Add(New clsRNBLEngine.RequestProperties With {.HouseNumber = 3})
        objHouse.GetControllerStatus(objRequest)
        Return lstAnswers
    End Function

    <Fact>
    Public Sub AHouseAnswersOnceWithAllItsRoomsAndAlsoWithNone()
        Dim lstAnswers = Status(2)
        Assert.Equal(1, lstAnswers.Count)
        Assert.Equal(2, lstAnswers(0).Rooms.Count)
        Assert.Empty(Assert.Single(Status(0)).Rooms)
    End Sub
End Class
