''' <summary>
''' A farm's start that fails, here on an engine made without a port (so without a site): the host
''' hears the error notification, and the call returns.
''' </summary>
Public Class InitializeFarmTests

    <Fact>
    Public Sub AFailedFarmStartIsToldAsAnErrorNotification()
        Dim objGUI As New GUIConfig With {.Baudrate = 9600}
        Using objEngine As New clsRNBLEngine(eInterfaceConfiguration.VELVONO_NET, objGUI, New List(Of Integer) From {1, 2})
            Dim lstErrors As New List(Of eSystemError)
            AddHandler objEngine.OnSystemNotification, Sub(House, Room, Token, Notifications) lstErrors.AddRange(Notifications.Select(Function(n) n.ErrCode))

            objEngine.InitializeFarm()
            objEngine.InitializeFarm(New List(Of Integer) From {1, 2})

            Assert.Equal(2, lstErrors.Count)
            Assert.All(lstErrors, Sub(e) Assert.Equal(eSystemError.ErrFaildToCreateCommunicationLayer, e))
        End Using
    End Sub
End Class
