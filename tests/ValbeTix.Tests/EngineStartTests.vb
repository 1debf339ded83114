''' <summary>
''' The engine's start rules, before any site or line is made: a host must name the houses to search,
''' and a touch panel serves exactly one.
''' </summary>
Public Class EngineStartTests

    <Fact>
    Public Sub EngineRefusesNoHousesToSearchAndATouchPanelOfMoreThanOneHouse()
        Dim objGUI As New GUIConfig With {.COM_PORT = "/dev/null", .Baudrate = 9600}
        Assert.Throws(Of ArgumentException)(Function() New clsRNBLEngine(eInterfaceConfiguration.VELVONO_NET, objGUI, 0))
        Assert.Throws(Of ArgumentException)(Function() New clsRNBLEngine(eInterfaceConfiguration.VELVONO_NET, objGUI, New List(Of Integer)))
        Assert.Throws(Of ArgumentException)(Function() New clsRNBLEngine(eInterfaceConfiguration.TOUCH, objGUI, 2))
        Assert.Throws(Of ArgumentException)(Function() New clsRNBLEngine(eInterfaceConfiguration.TOUCH, objGUI, New List(Of Integer) From {1, 2}))
    End Sub
End Class
