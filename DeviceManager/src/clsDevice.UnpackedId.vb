' Holds the identity and connection state that every device shares: a connector ID structure
' (group, device ID, number and IO type) and an IO number that decides whether the device counts
' as connected. The read-only properties return fields of that structure. IsConnected depends only
' on the status that is set when IONumber is assigned. The constructor fills in only the device
' ID, so group, number and IO type keep their defaults unless a subclass sets the protected
' structure. IOMode, IOState and CardType are overridable so that each device kind can replace
' them.
Imports enumIOType = DeviceManager.enumIOType

Public Structure strcutConnectorID
   Dim GroupID As Integer
   Dim DeviceID As Integer
   Dim DeviceNumber As Short
   Dim IOType As enumIOType


   Sub New(ByVal GroupID As Integer, ByVal DeviceID As Integer, ByVal DeviceNumber As Integer, ByVal IOType As enumIOType)

      Me.GroupID = GroupID
      Me.DeviceID = DeviceID
      ' The Integer argument is narrowed here into the Short field.
      Me.DeviceNumber = DeviceNumber
      Me.IOType = IOType

   End Sub

End Structure





Public Class clsDevice
   Implements IDevice
   Protected m_strcutDeviceID As strcutConnectorID
   Protected m_strIOMODE As String
   Protected m_enumStatus As DeviceStatus



   Private m_intIONumber As Integer
   Friend ReadOnly Property ID As Integer Implements IDevice.ID
      Get

         Return m_strcutDeviceID.DeviceID

      End Get

   End Property

   Friend ReadOnly Property GroupID As Integer Implements IDevice.GroupID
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

         Return (m_enumStatus = DeviceStatus.Connected)

      End Get

   End Property

   Friend ReadOnly Property Number As Short Implements IDevice.Number
      Get

         Return m_strcutDeviceID.DeviceNumber

      End Get

   End Property

   Friend Property IONumber As Integer Implements IDevice.IONumber
      Get

         Return m_intIONumber

      End Get
      Set(ByVal value As Integer)

         Me.m_intIONumber = value
         ' The status is reset before the check, so only a positive value connects the device:
         ' assigning 3 connects it, while 0 or -1 disconnects it.
         m_enumStatus = DeviceStatus.Disconnected

         If value > 0 Then

            m_enumStatus = DeviceStatus.Connected


         End If


      End Set
   End Property

   Dim _IOMODE As Byte
   Friend Overridable Property IOMode As Byte Implements IDevice.IOMode
      Get
         Return _IOMODE
      End Get
      Set(value As Byte)
         _IOMODE = value
      End Set
   End Property

   ''' <summary>
   ''' The base class only stores this value, with no side effect; clsRelay overrides it to act on
   ''' the card.
   ''' </summary>
   Friend Overridable Property IOState As IO_STATE Implements IDevice.IOState

   Friend Overridable Property CardType As Byte Implements IDevice.CardType


   Friend Sub New(ByVal DeviceID As Integer)

      Me.m_strcutDeviceID.DeviceID = DeviceID

      m_enumStatus = DeviceStatus.Disconnected
      ' -1 means no IO number has been assigned yet, which agrees with the Disconnected status set
      ' just above.
      m_intIONumber = -1

   End Sub


End Class
