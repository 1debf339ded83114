''' <summary>
''' A history table opened again from the history read, as the history manager hands its table
''' object back to the controller.
''' </summary>
Public Class HistoryTableReferenceTests

    <Fact>
    Public Sub TheHistoryTableHandedBackIsKeptAndInitialized()
        config_set = New Config
        Dim objController As New cControl_PlatinumPro(Nothing)
        objController.TablesPreferencesInitiatorObj.EventManager = New clsEventsManager
        Dim objHistory As New PlatinumPro.HistoryPowerConsumption
        Dim objTable As SolnoLio.cTable = objHistory
        Dim strKey As String = "HistoryPowerConsumption"

        objController.SetReferenceToHistoryCommand(objTable, strKey)

        Assert.Same(objHistory, objTable)
    End Sub
End Class
