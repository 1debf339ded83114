Public Class EventsManagerTests

    <Fact>
    Public Sub RaiseEvent_DeliversEachGroupToItsTypedEvent()
        Dim hub As New clsEventsManager
        Dim received As New List(Of String)
        AddHandler hub.NetworkFailor, Sub(data) received.Add("NetworkFailor:" & data)
        AddHandler hub.CommunicationRecovered, Sub() received.Add("CommunicationRecovered")
        AddHandler hub.TableCollectDone, Sub(info) received.Add("TableCollectDone:" & info)
        AddHandler hub.ErrExcutingRequest, Sub(house, room, token, data) received.Add($"Err:{house}/{room}/{token}/{data}")

        hub.Raise_Event(clsEventsManager.Events.NetworkFailor, "line down")
        hub.Raise_Event(clsEventsManager.Events.NetworkRecovered)
        hub.Raise_Event(clsEventsManager.Events.TableCollectDone, 12)
        hub.Raise_Event(clsEventsManager.Events.ErrExcutingRequest, "bad", 3, "tok", 2)
        ' A group marker falls in its range but matches no event, so nothing is raised.
        hub.Raise_Event(clsEventsManager.Events.COMMUNICATION_EVENTS_START, "ignored")

        Assert.Equal({"NetworkFailor:line down", "CommunicationRecovered", "TableCollectDone:12", "Err:3/2/tok/bad"}, received)
    End Sub

    <Fact>
    Public Sub ColdStartRequests_UnderEveryName_RaiseColdStartNotification()
        TestFolders.Init()
        Dim hub As New clsEventsManager
        Dim received As New List(Of Object)
        AddHandler hub.ColdStartNotification, Sub(p) received.Add(p)

        hub.Raise_Event(clsEventsManager.Events.COLD_START_NOTIFICATION, 1)
        hub.Raise_Event(clsEventsManager.Events.CombinedRawDataEvent, 2, 0, Nothing, 0, "RaiseColdStartEventDueNoNewCommands")
        hub.Raise_Event(clsEventsManager.Events.ReloadController_Event, 3)

        Assert.Equal(New Object() {1, 2, 3}, received.ToArray)
    End Sub
End Class
