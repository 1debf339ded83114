''' <summary>
''' Holds output and input device group definitions. Both lists are created with the instance
''' and are never Nothing unless a derived type changes them.
''' </summary>
Public Class DevicesGroup
    Private m_listObjOutputDevicesGroupsMap As New List(Of DeviceGroupDefinition)
    Private m_listObjInputDevicesGroupsMap As New List(Of DeviceGroupDefinition)
    Public Sub New()
    End Sub
    Public Sub New(ConfigFile As String)
        If IO.File.Exists(ConfigFile) Then
        End If
    End Sub


    Property OutputDevicesGroupMap As List(Of DeviceGroupDefinition)
        Get
            Return m_listObjOutputDevicesGroupsMap
        End Get
        Set(value As List(Of DeviceGroupDefinition))
            ' Items are copied into the existing list, so references taken from the getter
            ' stay live. Assigning the getter's own list back leaves it as it is.
            If value Is m_listObjOutputDevicesGroupsMap Then Exit Property
            m_listObjOutputDevicesGroupsMap.Clear()
            m_listObjOutputDevicesGroupsMap.AddRange(value)
        End Set
    End Property
    Property InoutDevicesGroupMap As List(Of DeviceGroupDefinition)
        Get
            Return m_listObjInputDevicesGroupsMap
        End Get
        Set(value As List(Of DeviceGroupDefinition))
            ' Same copy rule as OutputDevicesGroupMap: a Nothing value makes AddRange throw
            ' ArgumentNullException.
            If value Is m_listObjInputDevicesGroupsMap Then Exit Property
            Me.m_listObjInputDevicesGroupsMap.Clear()
            m_listObjInputDevicesGroupsMap.AddRange(value)
        End Set
    End Property


    Private Sub Load()

    End Sub

End Class
