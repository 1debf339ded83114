''' <summary>
''' Holds the configuration of output devices and input (sensor) devices for one controller.
''' </summary>
Public Class IOMap
    Implements IDisposable
    Private m_listObjOutputsMap As New List(Of DeviceConfigData)
    Private m_listObjSensorsMap As New List(Of DeviceConfigData)

    Property OutputDevicesMap As List(Of DeviceConfigData)
        Get
            Return m_listObjOutputsMap
        End Get
        Set(value As List(Of DeviceConfigData))
            ' The setter copies the items rather than keeping the caller's list, so earlier
            ' references from the getter see the new contents.
            If Object.ReferenceEquals(value, m_listObjOutputsMap) Then Return
            m_listObjOutputsMap.Clear()
            m_listObjOutputsMap.AddRange(value)
        End Set
    End Property
    Property InoutDevicesMap As List(Of DeviceConfigData)
        Get
            Return m_listObjSensorsMap
        End Get
        Set(value As List(Of DeviceConfigData))
            If Object.ReferenceEquals(value, m_listObjSensorsMap) Then Return
            Me.m_listObjSensorsMap.Clear()
            m_listObjSensorsMap.AddRange(value)
        End Set
    End Property

    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Guard makes a second Dispose call a no-op.
        If Not Me.disposedValue Then
            If disposing Then
                ' The lists are handed to DisposeObject only on the disposing path, not during
                ' finalization.
                Utilities.DisposeObject(m_listObjOutputsMap)
                Utilities.DisposeObject(m_listObjSensorsMap)
            End If

        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Cleanup has already run, so this instance needs no finalization.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
