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

    <Fact>
    Public Sub EngineNames_ReachTheEventsTheEngineListensTo_WithTheirControllerNumbers()
        Dim hub As New clsEventsManager
        Dim received As New List(Of String)
        AddHandler hub.PingOK, Sub(data) received.Add("PingOK:" & data(0))
        AddHandler hub.ScanProgress, Sub(data) received.Add("ScanProgress:" & data)
        AddHandler hub.SiteControllersInfoProgress, Sub(data) received.Add("SiteInfo:" & data)
        AddHandler hub.DoneReadingHistoryTable, Sub(controller) received.Add("DoneReading:" & controller)
        AddHandler hub.DoneUpdatingControllerHistoryTables, Sub(controller) received.Add("DoneUpdating:" & controller)
        AddHandler hub.LoadControllersProcessDone, Sub() received.Add("LoadDone")

        hub.Raise_Event(clsEventsManager.Events.FORM_PING_SUCCESS, New List(Of Object) From {4, True, 0})
        hub.Raise_Event(clsEventsManager.Events.Update_ScanProgress, "house 4")
        hub.Raise_Event(clsEventsManager.Events.SITE_CONTROLLERS_INFO_PROGRESS, "2 of 5")
        hub.Raise_Event(clsEventsManager.Events.History_Table_Read_Finished, 4)
        hub.Raise_Event(clsEventsManager.Events.SetHistoryTable, 4)
        hub.Raise_Event(clsEventsManager.Events.FINISH_INITIALIZE_COMPONENTS)
        ' No listener in the program: dropped without error.
        hub.Raise_Event(clsEventsManager.Events.UpdateSystemLoadingFinishState)

        Assert.Equal({"PingOK:4", "ScanProgress:house 4", "SiteInfo:2 of 5", "DoneReading:4", "DoneUpdating:4", "LoadDone"}, received)
    End Sub
End Class
