Imports System.Threading

''' <summary>
''' A web site's main screen polling, as the engine starts it once the farm is loaded: every house's
''' main screen is read, cycle after cycle.
''' </summary>
Public Class MainScreenPollingTests

    ''' <summary>A house whose first main screen read fails.</summary>
    Private Class House : Inherits clsControllerManager
        Public Reads As Integer
        Public Sub New()
            MyBase.New(1, Nothing, Nothing, eInterfaceConfiguration.WEB, 10)
        End Sub
        Public Overrides Sub ProcessRequestMainScreen(token As CancellationToken)
            If Interlocked.Increment(Reads) = 1 Then Throw New InvalidOperationException("the house did not answer")
        End Sub
    End Class

    <Fact>
    Public Sub AFailedMainScreenReadDoesNotEndThePolling()
        Using objEngine As clsRNBLEngine = NewWebEngine(1)
            Dim objSite As clsSite = SiteOf(objEngine)
            Dim objHouse As New House With {.Controller = New cControl_Generic(Nothing)}
            HousesOf(objSite).AddManager(1, objHouse)
            Dim intOldInterval As Integer = FastMainScreenRefreshIntervalInMs
            FastMainScreenRefreshIntervalInMs = 50
            Try
                objSite.StartMainScreenRequestsManager()
                Dim intWaited As Integer = 0
                While objHouse.Reads < 2 AndAlso intWaited < 5000
                    Thread.Sleep(50)
                    intWaited += 50
                End While
                objSite.CancelMainScreenTasks()
                Assert.True(objHouse.Reads >= 2, "main screen reads: " & objHouse.Reads)
            Finally
                FastMainScreenRefreshIntervalInMs = intOldInterval
            End Try
        End Using
    End Sub

    <Fact>
    Public Sub ARestartedPollingStopsThePreviousOne()
        Using objEngine As clsRNBLEngine = NewWebEngine(1)
            Dim objSite As clsSite = SiteOf(objEngine)
            objSite.StartMainScreenRequestsManager()
            Dim objFirst = MainScreenTokenOf(objSite)
            objSite.StartMainScreenRequestsManager()
            objSite.CancelMainScreenTasks()
            Assert.True(objFirst.IsCancellationRequested, "the first polling task's token is not cancelled")
        End Using
    End Sub
End Class
