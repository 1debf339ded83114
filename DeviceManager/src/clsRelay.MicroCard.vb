' Relay device that stores its own on/off state, relay mode and card type as enumerations in place
' of the base values, and exposes the mode and card type as bytes. Setting IOState records the
' value and, for a micro card, passes it to micro.write_one together with the group ID and device
' number. CardType must therefore be set before IOState for that call to happen.
Imports System.Security

Public Class clsRelay
   Inherits clsDevice

   Dim m_enumRelayStatus As IO_STATE = IO_STATE.IO_Off
   Dim m_enumRelayMode As RELAY_MODE

   Dim m_enumCardType As CARD_TYPE
   Friend Overrides Property IOState As IO_STATE
      Set(value As IO_STATE)

         m_enumRelayStatus = value

         ' The card type decides whether the new state is passed on; plenum cards and any other
         ' type only keep the stored value.
         Select Case m_enumCardType

         Case CARD_TYPE.IO_CARD_PLENUM


            Case CARD_TYPE.IO_CARD_MICRO
            micro.write_one(m_enumRelayStatus, Me.m_strcutDeviceID.GroupID, Me.m_strcutDeviceID.DeviceNumber)
         Case Else

            m_enumRelayStatus = value
      End Select


      End Set
      Get
         Return m_enumRelayStatus
      End Get

   End Property

   Friend Overrides Property IOMODE As Byte
      Get
         Return CByte(Me.m_enumRelayMode)
      End Get
      Set(value As Byte)
         ' Any byte is cast to RELAY_MODE without a range check, and the getter returns the same
         ' byte.
         Me.m_enumRelayMode = CType(value, DeviceManager.RELAY_MODE)
      End Set
   End Property


   Friend Overrides Property CardType As Byte
      Get
         Return CByte(Me.m_enumCardType)
      End Get
      Set(value As Byte)
         Me.m_enumCardType = CType(value, CARD_TYPE)
      End Set
   End Property

   Public Sub New(ByVal DeviceID As Integer)

      MyBase.New(DeviceID)


   End Sub


End Class
