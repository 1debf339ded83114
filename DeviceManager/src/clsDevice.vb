' Base device that holds a device ID structure, a connection status and an IO number, and exposes
' them through IDevice. Connection status is never set on its own: it is recomputed from the IO
' number each time that is assigned. Group ID, number and IO type are all read from the ID
' structure filled in at construction.
Imports DalnoMex

Public Class clsDevice
    Implements IDevice
    ''' <summary>
    ''' A new device starts Disconnected with IO number -1, meaning no IO assigned.
    ''' </summary>
    Friend Sub New(ByVal DeviceID As Integer)
        m_strcutDeviceID.DeviceID = DeviceID
        m_enumStatus = DeviceStatus.Disconnected
        m_intIONumber = -1
    End Sub
    Private m_strcutDeviceID As DeviceID
    Private m_enumStatus As DeviceStatus
    Private m_intIONumber As Int32
    Friend ReadOnly Property ID As Int32 Implements IDevice.ID
        Get
            Return m_strcutDeviceID.DeviceID
        End Get
    End Property
    Friend ReadOnly Property GroupID As Int32 Implements IDevice.GroupID
        Get
            Return m_strcutDeviceID.GroupID
        End Get
    End Property
    Friend ReadOnly Property IOType As enumIOType Implements IDevice.IOType
        Get
            Return m_strcutDeviceID.IOType
        End Get
    End Property
    Friend ReadOnly Property IsConnected As Boolean Implements IDevice.IsConnected
        Get
            Return m_enumStatus = DeviceStatus.Connected
        End Get
    End Property
    Friend ReadOnly Property Number As Short Implements IDevice.Number
        Get
            Return m_strcutDeviceID.DeviceNumber
        End Get
    End Property
    Friend Property IONumber As Int32 Implements IDevice.IONumber
        Get
            Return m_intIONumber
        End Get
        Set(value As Int32)
            m_intIONumber = value
            m_enumStatus = DeviceStatus.Disconnected
            ' Only a positive IO number counts as connected: 5 gives Connected, while 0 or -1
            ' leaves it Disconnected.
            If value > 0 Then
                m_enumStatus = DeviceStatus.Connected
            End If
        End Set
    End Property

    Private _IOMODE As Byte
    Friend Overridable Property IOMODE As Byte Implements IDevice.IOMode
        Get
            Return _IOMODE
        End Get
        Set(value As Byte)
            _IOMODE = value
        End Set
    End Property
    ''' <summary>
    ''' Auto-implemented here; clsRelay overrides these and IOMODE with its own fields.
    ''' </summary>
    Friend Overridable Property IOState As IO_STATE Implements IDevice.IOState
    Friend Overridable Property CardType As Byte Implements IDevice.CardType
End Class
