Partial Public Class clsDeviceGroup

    ''' <summary>
    ''' The device InitializeGroup has just created.
    ''' </summary>
    Private m_objDevice As IDevice

    ''' <summary>
    ''' One entry per device of the group, in ID order, connected or not.
    ''' </summary>
    Friend Function DeviceMap() As List(Of structIOAttribute)
        Dim lstStrctDevAttr As New List(Of structIOAttribute)
        For Each objDevice As IDevice In m_listObjDevices.Values
            lstStrctDevAttr.Add(DeviceAttribute(objDevice))
        Next
        Return lstStrctDevAttr
    End Function

    ''' <summary>
    ''' Adds the group's connected devices to the map, keyed by IO number.
    ''' </summary>
    Friend Sub IOMap(ByRef TheMap As SortedList(Of Integer, structIOAttribute))
        If TheMap Is Nothing Then TheMap = New SortedList(Of Integer, structIOAttribute)
        For Each objDevice As IDevice In m_listObjDevices.Values
            If objDevice.IsConnected Then TheMap(objDevice.IONumber) = DeviceAttribute(objDevice)
        Next
    End Sub

    Private Function DeviceAttribute(ByVal objDevice As IDevice) As structIOAttribute
        Dim strctAttr As structIOAttribute
        strctAttr.DeviceGroupName = m_strGroupName
        strctAttr.DeviceID.DeviceID = objDevice.ID
        strctAttr.IONumber = objDevice.IONumber
        strctAttr.IOState = objDevice.IOState
        strctAttr.IOMode = objDevice.IOMode
        strctAttr.CardType = objDevice.CardType
        strctAttr.IOStatus = If(objDevice.IsConnected, DeviceStatus.Connected, DeviceStatus.Disconnected)
        Return strctAttr
    End Function

End Class
