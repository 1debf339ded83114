Imports System.Threading

''' <summary>
''' A web site's dashboard, as the host asks for it with GetSiteControllersInfo: each house fills its
''' row, and the site adds the totals and each house's share of its rooms in alarm.
''' </summary>
Public Class SiteDashboardTests

    ''' <summary>A house whose controller gives its active rooms and its rooms in alarm.</summary>
    Private Class House : Inherits clsControllerManager
        Private ReadOnly m_intRooms, m_intInAlarm As Integer
        Public Sub New(Number As Integer, Rooms As Integer, InAlarm As Integer)
            MyBase.New(Number, Nothing, Nothing, eInterfaceConfiguration.WEB, 10)
            m_intRooms = Rooms
            m_intInAlarm = InAlarm
        End Sub
        Friend Overrides Sub LoadDashboard(HouseDashboardRow As DataRow, DashboardFields As List(Of String), WebDashboardCallback As DashboardLoadCallback, DashboardUnits As UnitsHolder)
            HouseDashboardRow(DashboardHouseFields.NUMBER_OF_ACTIVE_ROOMS.ToString) = m_intRooms
            HouseDashboardRow(DashboardHouseFields.NUMBER_OF_ROOMS_IN_ALARM.ToString) = m_intInAlarm
            WebDashboardCallback.Invoke(ControllerNumber, 0, HouseDashboardRow, Nothing, True)
        End Sub
    End Class

    <Fact>
    Public Sub EachHouseShowsTheShareOfItsOwnRoomsInAlarm()
        Using objEngine As clsRNBLEngine = NewWebEngine(2)
            Dim dicHouses = HousesOf(SiteOf(objEngine))
            dicHouses.AddManager(1, New House(1, 4, 1) With {.Controller = New cControl_Generic(Nothing)})
            dicHouses.AddManager(2, New House(2, 2, 2) With {.Controller = New cControl_Generic(Nothing)})
            Dim dsResult As DataSet = Nothing
            Dim objDone As New ManualResetEvent(False)
            objEngine.GetSiteControllersInfo(New GetSiteControllersInfoCallArguments(Guid.NewGuid().ToString(), "test", 0,
                Sub(Result, ID, Data, Houses)
                    dsResult = Data
                    objDone.Set()
                End Sub))
            Assert.True(objDone.WaitOne(20000), "no GetSiteControllersInfo callback")

            Dim Percent = Function(Number As Integer) dsResult.Tables("Houses").Select("House_Number = '" & Number & "'")(0)(DashboardHouseFields.PERCENT_ROOMS_IN_ALARM.ToString).ToString()
            Assert.Equal("25", Percent(1))
            Assert.Equal("100", Percent(2))
            ' the site's share of its rooms in alarm: 3 of 6
            Assert.Equal("50", dsResult.Tables("Global").Rows(0)(DashboardGlobalFields.PERCENT_CONTROLLERS_IN_ALARM.ToString).ToString())
        End Using
    End Sub
End Class
