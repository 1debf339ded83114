' Relay device that replaces the base IO state, mode and card type storage with its own fields,
' starting switched off.
Imports DalnoMex

Public Class clsRelay
    Inherits clsDevice


    Sub New(ByVal DeviceID As Integer)
        MyBase.New(DeviceID)
        m_enumRelayStatus = IO_STATE.IO_Off
    End Sub

    Private m_enumRelayStatus As IO_STATE
    Private m_enumRelayMode As RELAY_MODE
    Private m_enumCardType As CARD_TYPE

    Friend Overrides Property IOState As IO_STATE
        Get
            Return m_enumRelayStatus
        End Get
        Set(ByVal value As IO_STATE)
            m_enumRelayStatus = value
        End Set
    End Property
    Friend Overrides Property IOMODE As Byte
        Get
            ' The Byte-typed interface value is stored as RELAY_MODE and converted back on read,
            ' so the base _IOMODE field is not used for relays.
            Return m_enumRelayMode
        End Get
        Set(ByVal value As Byte)
            m_enumRelayMode = value
        End Set
    End Property
    Friend Overrides Property CardType As Byte
        Get
            Return m_enumCardType
        End Get
        Set(value As Byte)
            m_enumCardType = value
        End Set
    End Property

End Class
