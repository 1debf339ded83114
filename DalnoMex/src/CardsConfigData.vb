' Holds the card map as a list of CardAttribute structures, one per card, filled through Add or
' the CardsMap setter and read back by list index, by card kind, or by kind and slot number.
' Lookups by kind return the first match in list order, and the CardsMap setter copies items into
' the existing list, so a reference taken from the getter stays live.
Imports System.Runtime.InteropServices

<StructLayout(LayoutKind.Sequential)>
Public Structure CardAttribute
    Public ReadOnly Property InputOrOutput As TypeOfIO
        Get
            ' Analog output, relay and virtual cards count as outputs; every other card kind is
            ' reported as an input.
            Return If(CardKind = CARD_KIND.ANALOG_OUT_CARD Or CardKind = CARD_KIND.RELAY_CARD Or CardKind = CARD_KIND.VIRTUAL_CARD, TypeOfIO.Output, TypeOfIO.Input)
        End Get
    End Property

    Public CardFirstAbsChannel As Integer
    Public CardKind As CARD_KIND
    Public CardEnumNum As Byte
    Public CardBox As Byte
    Public CardSlotNumber As Byte
    Public CardTotalChannels As Byte
    Public CardSubType As RelayCardType
    Public CardError As Byte

End Structure
Public Class CardsConfigData
    Private m_listObjCardMap As New List(Of CardAttribute)

    Property CardsMap As List(Of CardAttribute)
        Get
            Return m_listObjCardMap
        End Get
        Set(value As List(Of CardAttribute))
            m_listObjCardMap.Clear()
            m_listObjCardMap.AddRange(value)
        End Set
    End Property

    Public ReadOnly Property TotalCards As Short
        Get
            ' Returns the last valid index, not the count: three cards give 2 and an empty map
            ' gives -1.
            Return Me.m_listObjCardMap.Count - 1
        End Get
    End Property
    ''' <summary>
    ''' Elements are structures, so the getter returns a copy; change a field and assign the whole
    ''' value back through this setter to update the map.
    ''' </summary>
    Default Public Property CardAttribute(index As Short) As CardAttribute
        Get
            Return m_listObjCardMap.Item(index)
        End Get
        Set(value As CardAttribute)
            m_listObjCardMap.Item(index) = value
        End Set
    End Property

    Default Public Property CardAttribute(card As CARD_KIND) As CardAttribute
        Get
            ' First throws InvalidOperationException when no card of that kind is in the map.
            Return CType(Me.m_listObjCardMap.First(Function(x) x.CardKind = card), CardAttribute)
        End Get
        Set(value As CardAttribute)

        End Set
    End Property

    Public Function GetCardAttribute(card As CARD_KIND) As CardAttribute
        Return CType(Me.m_listObjCardMap.First(Function(x) x.CardKind = card), CardAttribute)
    End Function
    Public Function GetCardAttribute(card As CARD_KIND, add As Byte) As CardAttribute
        Return CType(m_listObjCardMap.First(Function(x) x.CardKind = card And x.CardSlotNumber = add), CardAttribute)
    End Function
    Public Function GetCardsAttributes(CardType As CARD_KIND) As IEnumerable(Of CardAttribute)
        Return m_listObjCardMap.Where(Function(x) x.CardKind = CardType)
    End Function

    Public Sub Add(ByVal item As CardAttribute)
        Me.m_listObjCardMap.Add(item)
    End Sub

End Class
