Imports System.Reflection
Imports System.Threading
Imports System.Threading.Tasks

''' <summary>
''' A house's request queue as the site hands it requests: a client's next request cancels the work
''' in process, but a save or a send to all is let finish.
''' </summary>
Public Class RequestsTests

    Private Shared Function Request(ByVal Kind As clsRNBLEngine.eRequestKind) As clsRNBLEngine.RNBLRequest
        Dim objRequest As New clsRNBLEngine.RNBLRequest(Guid.NewGuid().ToString(), "user", Kind, clsRNBLEngine.ePriority.Regular,
                                                        clsRNBLEngine.ePersonality.Israeli, Lang.English)
        objRequest.Properties.Add(New clsRNBLEngine.RequestProperties With {.HouseNumber = 3, .RequestedMenuID = 10})
        Return objRequest
    End Function

    ''' <summary>
    ''' The house's worker loop has taken a save (or a send to all) and made its task; the same user's
    ''' next request comes before the task runs.
    ''' </summary>
    <Fact>
    Public Sub ARequestOfTheSameTokenLetsASaveInProcessRun()
        config_set = New Config
        EventManagerObj = New clsEventsManager
        Dim inner As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim GetField = Function(Name As String) GetType(clsControllerManager).GetField(Name, inner)
        For Each Kind In {clsRNBLEngine.eRequestKind.Save, clsRNBLEngine.eRequestKind.SendToAll}
            Dim objHouse As New clsControllerManager(3, Nothing, Nothing, eInterfaceConfiguration.VELVONO_NET, 10)
            objHouse.Controller = New cControl_Generic(Nothing)
            Dim objSave As New Task(Sub()
                                    End Sub, CType(GetField("m_cancellationToken").GetValue(objHouse), CancellationToken))
            GetField("m_mainRequestTask").SetValue(objHouse, Task.CompletedTask)
            GetField("m_objCurrentRequestInProcess").SetValue(objHouse, Request(Kind))
            GetField("m_objTask").SetValue(objHouse, objSave)

            objHouse.AddNewRequest(Request(clsRNBLEngine.eRequestKind.Table))

            Assert.False(objSave.IsCanceled, Kind.ToString())
        Next
    End Sub

    ''' <summary>
    ''' The site disposes a house whose cache refresh still runs; the refresh checks its token
    ''' between the controller reads, as UpdateCache does.
    ''' </summary>
    <Fact>
    Public Sub AHouseDisposedWhileItsCacheRefreshRunsStopsItFirst()
        config_set = New Config
        EventManagerObj = New clsEventsManager
        Dim inner As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Instance
        Dim objHouse As New clsControllerManager(3, Nothing, Nothing, eInterfaceConfiguration.VELVONO_NET, 10)
        Dim Token = CType(GetType(clsControllerManager).GetField("m_cacheCancellationToken", inner).GetValue(objHouse), CancellationToken)
        Dim objCache As Task = Task.Run(Sub() Token.WaitHandle.WaitOne(10000))
        GetType(clsControllerManager).GetField("m_objUpdateCacheTask", inner).SetValue(objHouse, objCache)

        objHouse.Dispose()

        Assert.True(objCache.IsCompleted)
    End Sub

    ''' <summary>Two requests of one menu and one user, as the queue compares them, under other IDs.</summary>
    <Fact>
    Public Sub EqualRequestsOfOtherIDsAreOneInAHashedSet()
        Dim arrRequests = {Request(clsRNBLEngine.eRequestKind.Table), Request(clsRNBLEngine.eRequestKind.Table)}
        Assert.Single(arrRequests.Distinct(New clsRNBLEngine.RNBLRequestEqualityComparer))
        Assert.Single(arrRequests.Distinct(New clsRNBLEngine.UserRnblRequestEqualityComparer))
    End Sub
End Class
