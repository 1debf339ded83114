' Keeps a controller's hardware card map, a CardsConfigData list of card entries, and answers
' questions about it by card kind, slot, box and absolute channel. The constructor builds the file
' name from the signature, calls the base Load, and adopts the loaded map only when the signature
' is unchanged. ParseConfigData then fills two per-kind dictionaries: how many cards of each kind
' exist and how many channels one such card has. Most properties use the count dictionary to
' decide whether a kind is installed, then search CardsMap with LINQ. Several lookups leave their
' match in the shared m_objCardAttribute field. UpdateConfiguration swaps in a new map, reparses
' it and saves it.
Imports DalnoMex

Friend Class clsCardsHardwareConfiguration : Inherits clsConfiguration

#Region " Private Fields "
    ''' <summary>
    ''' Every query reads this map. It starts empty and is replaced only by the constructor (when
    ''' the signature is unchanged) and by UpdateConfiguration.
    ''' </summary>
    Private m_ObjCardsMap As New CardsConfigData
    Private m_listIntNofCardsForType As New Dictionary(Of CARD_KIND, Short) ' Key = EnumKind ; VALUE = Total number of cards installed
    Private m_listIntNofChannelsInOneCard As New Dictionary(Of CARD_KIND, Short) ' Key = Card kind ; Value = The numbers of channels in one card
    ''' <summary>
    ''' Shared scratch result. GetCardByAttribute and several properties overwrite it, so it holds
    ''' only the most recent lookup.
    ''' </summary>
    Private m_objCardAttribute As CardAttribute
    ''' <summary>
    ''' Distinct kinds present in the map, rebuilt by ParseConfigData to drive its counting loop.
    ''' </summary>
    Private m_listEnumInstalledCard As List(Of CARD_KIND)
    ''' <summary>
    ''' Chooses which card field GetCardByAttribute compares against the value it is given.
    ''' </summary>
    Private Enum Attribs
        CardEnumNumber = 0
        CardBox = 1
        CardSlot = 2
        CardFirstAbsChannel = 3
        CardTotalChannels = 4
        Channels = 5
    End Enum

#End Region

#Region " Ctor "

    Public Sub New(ConfigFolder As String, FarmName As String, HouseInfo As ControllerInfo, Signature As String)
        MyBase.New(ConfigFolder, FarmName, HouseInfo, Signature)

        ' Each signature gets its own file, named prefix + signature + suffix. UpdateConfiguration
        ' rebuilds the name the same way before saving.
        m_strConfigFileNamePrefix = "CardsMap_"
        m_strConfigFileName = m_strConfigFileNamePrefix & Signature & CONFIG_FILE_NAME_SUFFIX

        ' An empty CardsConfigData is in place before Load. If the signature changed,
        ' m_ObjCardsMap stays empty and no kind counts as installed.
        m_objConfig = New CardsConfigData
        Load()

        ' The dictionaries are filled only on this branch. Otherwise TotalCards is 0 and CardExist
        ' is False for every kind.
        If Not SignatureChanged Then
            m_ObjCardsMap = m_objConfig
            ParseConfigData()
        End If

    End Sub

#End Region

#Region "Properties"
    ''' <summary>
    ''' Default property, so the object can be indexed as obj(kind, channel). It returns the card
    ''' whose range first..first+total-1 holds the channel. For example, a card starting at 9 with 8
    ''' channels covers 9 to 16, so channel 12 selects it. Returns Nothing when the kind is not
    ''' installed; otherwise it returns whatever FirstOrDefault left in m_objCardAttribute.
    ''' </summary>
    Default Friend ReadOnly Property GetCardAttributeByChannel(CardType As CARD_KIND, AbsChannelNumber As Integer) As CardAttribute
        '--------------------------------------------------------------------------------------------------------------------------
        Get
            If m_listIntNofCardsForType.ContainsKey(CardType) Then
                GetCardByAttribute(CardType, AbsChannelNumber, Attribs.Channels)
                Return m_objCardAttribute
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same lookup pattern as the channel indexer, matching CardEnumNum to the given value.
    ''' </summary>
    Friend ReadOnly Property GetCardAttributeByCardEnumNumber(CardType As CARD_KIND, CardEnumNumer As Integer) As CardAttribute
        '---------------------------------------------------------------------------------------------------------------------------
        Get
            If m_listIntNofCardsForType.ContainsKey(CardType) Then
                GetCardByAttribute(CardType, CardEnumNumer, Attribs.CardEnumNumber)
                Return m_objCardAttribute
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Same lookup pattern, matching the stored CardSlotNumber exactly, with no offset applied.
    ''' </summary>
    Friend ReadOnly Property GetCardAttributeByCardSlotNumber(CardType As CARD_KIND, CardSlotNumer As Integer) As CardAttribute
        '--------------------------------------------------------------------------------------------------------------------------
        Get
            If m_listIntNofCardsForType.ContainsKey(CardType) Then
                GetCardByAttribute(CardType, CardSlotNumer, Attribs.CardSlot)
                Return m_objCardAttribute
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' This returns only the cards of CardType, or Nothing when no card of that kind is
    ''' installed.
    ''' </summary>
    Friend ReadOnly Property GetCardAttributeList(CardType As CARD_KIND) As List(Of CardAttribute)
        '------------------------------------------------------------------------------------------
        Get
            ' The count dictionary is the installed test, so a kind absent from ParseConfigData's
            ' result yields Nothing rather than an empty list.
            If m_listIntNofCardsForType.ContainsKey(CardType) Then
                Return m_ObjCardsMap.CardsMap.Where(Function(x) x.CardKind = CardType).ToList
            End If
            Return Nothing
        End Get
    End Property

    ''' <summary>
    ''' Takes the first card of the kind in map order, not the lowest channel; FirstAbsChannel uses
    ''' Min instead.
    ''' </summary>
    Friend ReadOnly Property CardFirstAbsChannel(CardType As CARD_KIND) As Short
        '-----------------------------------------------------------------------
        Get
            If m_listIntNofCardsForType.ContainsKey(CardType) Then
                m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CardType)
                If m_objCardAttribute.CardKind = CardType Then
                    Return CShort(m_objCardAttribute.CardFirstAbsChannel)
                End If
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Highest stored slot number among cards of the kind, or 0 when the kind is not installed.
    ''' </summary>
    Friend ReadOnly Property LastConnectedSlot(CardType As CARD_KIND) As Short
        '--------------------------------------------------------------------
        Get
            If m_listIntNofCardsForType.ContainsKey(CardType) Then
                Return m_ObjCardsMap.CardsMap.Where(Function(x) x.CardKind = CardType).Max(Function(y) y.CardSlotNumber)
            Else
                Return 0
            End If
        End Get
    End Property

    ''' <summary>
    ''' Enum number of the first card of the kind in map order, or 0.
    ''' </summary>
    Friend ReadOnly Property CardEnumNumber(CardType As CARD_KIND) As Short
        '------------------------------------------------------------------
        Get
            If m_listIntNofCardsForType.ContainsKey(CardType) Then
                m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CardType)
                If m_objCardAttribute.CardKind = CardType Then
                    Return CShort(m_objCardAttribute.CardEnumNum)
                End If
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Box of the first card of the kind in map order, or 0.
    ''' </summary>
    Friend ReadOnly Property CardBox(CardType As CARD_KIND) As Short
        '----------------------------------------------------------
        Get
            If m_listIntNofCardsForType.ContainsKey(CardType) Then
                m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CardType)
                If m_objCardAttribute.CardKind = CardType Then
                    Return CShort(m_objCardAttribute.CardBox)
                End If
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Count is taken from ParseConfigData's dictionary, not recounted from the map.
    ''' </summary>
    Friend ReadOnly Property TotalCards(CardType As CARD_KIND) As Short
        '-----------------------------------------------------------------
        Get
            If Not m_listIntNofCardsForType.ContainsKey(CardType) Then Return 0
            Return m_listIntNofCardsForType(CardType)
        End Get
    End Property 'TotalCards

    Friend ReadOnly Property CardExist(CardType As CARD_KIND) As Boolean
        '----------------------------------------------------------------
        Get
            Return m_listIntNofCardsForType.ContainsKey(CardType)
        End Get
    End Property 'CardExist

    ''' <summary>
    ''' True only when a card of that kind has exactly this stored slot number.
    ''' </summary>
    Friend ReadOnly Property CardExist(CardType As CARD_KIND, CardSlotNumber As Byte) As Boolean
        '----------------------------------------------------------------------------------------
        Get
            If m_listIntNofCardsForType.ContainsKey(CardType) Then
                m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) _
                                                                  x.CardKind = CardType And x.CardSlotNumber = CardSlotNumber)
                If m_objCardAttribute.CardKind = CardType Then
                    Return True
                End If
            End If
            Return False
        End Get
    End Property 'CardExist

    ''' <summary>
    ''' One entry per relay card in map order, with duplicate sub types kept.
    ''' </summary>
    Friend ReadOnly Property InstalledRelaysCard As List(Of RelayCardType)
        Get
            Return (From x In m_ObjCardsMap.CardsMap Where (x.CardKind = CARD_KIND.RelayCard) Select x.CardSubType).ToList
        End Get
    End Property

    Friend ReadOnly Property InstalledCard(CardKind As CARD_KIND) As List(Of CardAttribute)
        Get
            Return (From x In m_ObjCardsMap.CardsMap
                    Where x.CardKind = CardKind).ToList
        End Get
    End Property

    ''' <summary>
    ''' If any extension card exists, entries from every box are returned; otherwise only box 0. In
    ''' both cases entries of kind None are included with the requested kind.
    ''' </summary>
    Friend ReadOnly Property InstalledAllCard(CardKind As CARD_KIND) As List(Of CardAttribute)
        Get
            If InstalledExtensionCard(CardKind) > 0 Then
                Return (From x In m_ObjCardsMap.CardsMap
                        Where x.CardKind = CardKind OrElse x.CardKind = CARD_KIND.None).ToList
            Else
                Return (From x In m_ObjCardsMap.CardsMap
                        Where x.CardBox = 0 And (x.CardKind = CardKind Or x.CardKind = CARD_KIND.None)).ToList
            End If
        End Get
    End Property

    ''' <summary>
    ''' Counts every entry that is not NONE_CARD and sits outside box 0. The filter does not involve
    ''' CardKind, so every kind gets the same result.
    ''' </summary>
    Friend ReadOnly Property InstalledExtensionCard(CardKind As CARD_KIND) As Integer
        Get
            Return (From x In m_ObjCardsMap.CardsMap
                    Where Not x.CardKind = CARD_KIND.NONE_CARD And Not x.CardBox = 0).ToList().Count
        End Get
    End Property

    ''' <summary>
    ''' Keys are distinct box numbers in order of first appearance, each with a label. For example,
    ''' boxes seen as 0, 1, 2 give 0 "Main", 1 "Extension 1", 2 "Extension 2".
    ''' </summary>
    Friend ReadOnly Property ExtensionQuantity As Dictionary(Of Integer, String)
        Get
            Dim listExtension As New Dictionary(Of Integer, String)
            Dim strExtension As String = "Main"
            For i As Integer = 0 To m_ObjCardsMap.CardsMap.Count - 1
                If Not listExtension.ContainsKey(CInt(m_ObjCardsMap.CardsMap(i).CardBox)) Then
                    If Not m_ObjCardsMap.CardsMap(i).CardBox = 0 Then
                        strExtension = "Extension " & m_ObjCardsMap.CardsMap(i).CardBox
                    End If
                    listExtension.Add(CInt(m_ObjCardsMap.CardsMap(i).CardBox), strExtension)
                End If
            Next
            Return listExtension
        End Get
    End Property

    ''' <summary>
    ''' Relay cards always report 1. Other kinds report the lowest first channel, and LINQ Min
    ''' throws when no card of the kind exists.
    ''' </summary>
    Friend ReadOnly Property FirstAbsChannel(CardType As CARD_KIND) As Integer
        Get
            If CardType = CARD_KIND.RelayCard Then
                Return 1
            End If
            Return (From x In m_ObjCardsMap.CardsMap
                    Where x.CardKind = CardType).Min(Function(y) y.CardFirstAbsChannel)
        End Get
    End Property

    ''' <summary>
    ''' Like FirstAbsChannel, but when the lowest first channel is 0 and the lowest slot is also 0,
    ''' it reports 1. For example, a card in slot 0 with first channel 0 gives 1.
    ''' </summary>
    Friend ReadOnly Property FirstExistChannelNumber(CardType As CARD_KIND) As Integer
        Get
            If CardType = CARD_KIND.RelayCard Then Return 1
            Dim minAbsNo As Integer = (From x In m_ObjCardsMap.CardsMap
                    Where x.CardKind = CardType).Min(Function(y) y.CardFirstAbsChannel)
            If minAbsNo = 0 Then
                Dim minSlotNumber = (From x In m_ObjCardsMap.CardsMap
                    Where x.CardKind = CardType).Min(Function(y) y.CardSlotNumber)
                If minSlotNumber = 0 Then
                    minAbsNo = 1
                End If
            End If
            Return minAbsNo
        End Get
    End Property

    ''' <summary>
    ''' Adds the channel count of the card with the highest first channel to that first channel. For
    ''' example, first 17 and 8 channels give 25. Min and Max here need at least one card of the
    ''' kind.
    ''' </summary>
    Friend ReadOnly Property LastExistChannelNumber(CardType As CARD_KIND) As Integer
        Get
            Dim maxAbsNo As Integer = (From x In m_ObjCardsMap.CardsMap
                    Where x.CardKind = CardType).Max(Function(y) y.CardFirstAbsChannel)
            maxAbsNo += (From x In m_ObjCardsMap.CardsMap
                    Where x.CardKind = CardType And x.CardFirstAbsChannel = maxAbsNo).FirstOrDefault.CardTotalChannels
            Return maxAbsNo
        End Get
    End Property

    ''' <summary>
    ''' This list, FirstAbsChannelsPerCard and TotalChannelsPerCard all filter relay cards in map
    ''' order, so index i refers to the same card in each.
    ''' </summary>
    Friend ReadOnly Property InstalledRelaysCardSlots As List(Of Byte)
        Get
            Return (From x In m_ObjCardsMap.CardsMap
                    Where (x.CardKind = CARD_KIND.RelayCard)).Select(Function(x) x.CardSlotNumber).ToList
        End Get
    End Property

    Friend ReadOnly Property FirstAbsChannelsPerCard As List(Of Integer)
        Get
            Return (From x In m_ObjCardsMap.CardsMap
                    Where x.CardKind = CARD_KIND.RelayCard).Select(Function(x) x.CardFirstAbsChannel).ToList
        End Get
    End Property

    ''' <summary>
    ''' First channels of entries whose kind is None.
    ''' </summary>
    Friend ReadOnly Property ErrorAbsChannelsPerCard As List(Of Integer)
        Get
            Return (From x In m_ObjCardsMap.CardsMap
                    Where x.CardKind = CARD_KIND.None).Select(Function(x) x.CardFirstAbsChannel).ToList
        End Get
    End Property

    ''' <summary>
    ''' Labels each channel of relay cards in boxes 1 and up as "E{box} {n}". The key is first
    ''' channel + index, and n counts from 1 within a box. For example, 8 channels per card and two
    ''' box-1 cards starting at 33 and 41 give keys 33..48 labelled "E1 1".."E1 16". Dictionary.Add
    ''' throws if two cards produce the same key.
    ''' </summary>
    Friend ReadOnly Property ExtensionAbsChannelsPerCard(NumberOfChannelsPerCard As Integer) As Dictionary(Of Integer, String)
        Get
            ' The result is built anew on each call from the current map and
            ' NumberOfChannelsPerCard.
            Dim ExtensionList As New Dictionary(Of Integer, String)
            Dim CurrentExtension, CardChannel As Integer
            CurrentExtension = 0
            For i As Integer = 0 To m_ObjCardsMap.CardsMap.Count - 1
                If m_ObjCardsMap.CardsMap(i).CardBox >= 1 And m_ObjCardsMap.CardsMap(i).CardKind = CARD_KIND.RelayCard Then
                    ' The per-box counter restarts only when the box differs from the previous
                    ' relay entry in a box. A box that reappears later starts again at 1.
                    If Not CurrentExtension = m_ObjCardsMap.CardsMap(i).CardBox Then
                        CardChannel = 0
                    End If
                    CurrentExtension = m_ObjCardsMap.CardsMap(i).CardBox
                    For channelIndex As Integer = 0 To NumberOfChannelsPerCard - 1
                        CardChannel += 1
                        ExtensionList.Add(m_ObjCardsMap.CardsMap(i).CardFirstAbsChannel + channelIndex, String.Format("E{0} {1}", m_ObjCardsMap.CardsMap(i).CardBox, CardChannel))
                    Next

                End If

            Next


            Return ExtensionList
        End Get
    End Property

    Friend ReadOnly Property TotalChannelsPerCard As List(Of Byte)
        Get
            Return (From x In m_ObjCardsMap.CardsMap
                    Where x.CardKind = CARD_KIND.RelayCard).Select(Function(x) x.CardTotalChannels).ToList
        End Get
    End Property

    ''' <summary>
    ''' Channels on one card of the kind, as set by ParseConfigData, or 0 when the kind is absent.
    ''' </summary>
    Friend ReadOnly Property NumberOfChannelsPerCard(CardType As CARD_KIND) As Short
        Get
            If Not m_listIntNofChannelsInOneCard.ContainsKey(CardType) Then Return 0
            Return m_listIntNofChannelsInOneCard(CardType)
        End Get
    End Property

    ''' <summary>
    ''' For example, 3 cards of 8 channels give 24.
    ''' </summary>
    Friend ReadOnly Property TotalCardKindChannels(CardType As CARD_KIND) As Short
        '-----------------------------------------------------------------------
        Get
            Return CShort(TotalCards(CardType) * NumberOfChannelsPerCard(CardType))
        End Get
    End Property

    ''' <summary>
    ''' Converts a 1-based channel into a 1-based slot using R channels per card. With R = 8:
    ''' channel 5 gives 1, 16 gives 2, and 17 gives Fix(2.125)+1 = 3. The kind must be in the
    ''' dictionary, or the indexer throws.
    ''' </summary>
    Friend ReadOnly Property CardSlotNumber(CardType As CARD_KIND, Channel As Short) As Short
        '----------------------------------------------------------------------
        Get
            If Channel <= m_listIntNofChannelsInOneCard(CardType) Then Return 1
            If CShort(Channel Mod m_listIntNofChannelsInOneCard(CardType)) = 0 Then
                Return CShort(Channel / m_listIntNofChannelsInOneCard(CardType))
            End If

            Return CShort(Fix(Channel / m_listIntNofChannelsInOneCard(CardType)) + 1)
        End Get
    End Property

    ''' <summary>
    ''' The argument is 1-based, but the stored slot is compared to it minus one, so stored slots
    ''' are 0-based. Returns 0 when no relay card matches.
    ''' </summary>
    Friend ReadOnly Property RelayCardType(RelayCardSlotNumber As Short) As RelayCardType
        Get
            '--- This function returns the Type of the Relay Cards which are installed in the farm
            m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CARD_KIND.RelayCard And x.CardSlotNumber = RelayCardSlotNumber - 1)
            If Not IsNothing(m_objCardAttribute) Then Return m_objCardAttribute.CardSubType
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' Chains the two conversions. For example, relay 17 with 8 per card gives slot 3, which
    ''' RelayCardType matches against stored slot 2.
    ''' </summary>
    Friend ReadOnly Property RelayCardTypeByRelayNumber(RelayNumber As Short) As RelayCardType
        Get
            Dim SlotNo As Short = CardSlotNumber(CARD_KIND.RelayCard, RelayNumber)
            RelayCardTypeByRelayNumber = RelayCardType(SlotNo)

        End Get
    End Property

    ''' <summary>
    ''' Number of relay cards with this sub type, or 0 when none match.
    ''' </summary>
    Friend ReadOnly Property TotalRelayCards(RelayCardType As RelayCardType) As Short
        Get
            m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CARD_KIND.RelayCard And x.CardSubType = RelayCardType)
            Dim TotalRelayCards1 As Integer = m_ObjCardsMap.CardsMap.Where(Function(x) x.CardKind = CARD_KIND.RelayCard And x.CardSubType = RelayCardType).Count
            If Not IsNothing(m_objCardAttribute) Then
                Return CShort(m_ObjCardsMap.CardsMap.Where(Function(x) x.CardKind = CARD_KIND.RelayCard And x.CardSubType = RelayCardType).Count)
            End If
            Return 0
        End Get
    End Property


    ''' <summary>
    ''' Counts RLedCard entries. The filter does not involve CardType, so every kind gets the same
    ''' result.
    ''' </summary>
    Friend ReadOnly Property TotalRledsCards(CardType As CARD_KIND) As Short
        Get
            m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CARD_KIND.RLedCard)
            Dim Rled As IEnumerable(Of CardAttribute) = m_ObjCardsMap.CardsMap.Where(Function(x) x.CardKind = CARD_KIND.RLedCard)
            If Not IsNothing(m_objCardAttribute) Then
                Return CShort(m_ObjCardsMap.CardsMap.Where(Function(x) x.CardKind = CARD_KIND.RLedCard).Count)
            End If
            Return 0
        End Get
    End Property

    ''' <summary>
    ''' 1-based position of the channel on its card. With R = 8, channel 16 gives 8 and channel 17
    ''' gives 1.
    ''' </summary>
    Friend ReadOnly Property ActualChannelNumber(CardType As CARD_KIND, Channel As Short) As Short
        '-----------------------------------------------------------------------
        Get
            If CShort(Channel Mod m_listIntNofChannelsInOneCard(CardType)) = 0 Then
                Return m_listIntNofChannelsInOneCard(CardType)
            End If
            Return CShort(Channel Mod m_listIntNofChannelsInOneCard(CardType))
        End Get
    End Property

    ''' <summary>
    ''' Slots are reported 1-based by adding 1 to the stored value, matching what RelayCardType
    ''' expects.
    ''' </summary>
    Friend ReadOnly Property EmergencyCardsSlots As List(Of Short)
        Get
            Return (From x In m_ObjCardsMap.CardsMap
                    Where (x.CardKind = CARD_KIND.RelayCard And x.CardSubType = DalnoMex.RelayCardType.EMERGENCY)).Select(Function(x) CShort(x.CardSlotNumber + 1)).ToList
        End Get
    End Property

    ''' <summary>
    ''' Maps each 1-based emergency slot to its block of relay numbers. It uses the relay card
    ''' channel count, which is 0 without relay cards, giving empty lists.
    ''' </summary>
    Friend ReadOnly Property EmergencyCardsRelays As Dictionary(Of Short, List(Of Short))
        Get
            Dim EmergencyCardsRelaysList As New Dictionary(Of Short, List(Of Short))
            Dim Reloysperslot As List(Of Short)
            Dim RelayNo As Short
            Dim RelaysPerCard As Short = NumberOfChannelsPerCard(CARD_KIND.RelayCard)
            For Each slnum As Short In EmergencyCardsSlots
                Reloysperslot = New List(Of Short)
                For relcnt As Integer = 1 To RelaysPerCard
                    ' Slot s gets the block (s-1)*R+1 to s*R, where R is the channel count
                    ' of one relay card. For example, R = 8 and slot 3 give relays 17 to 24.
                    RelayNo = CShort((slnum - 1) * RelaysPerCard + relcnt)
                    Reloysperslot.Add(RelayNo)
                Next
                EmergencyCardsRelaysList.Add(slnum, Reloysperslot)
            Next
            Return EmergencyCardsRelaysList
        End Get
    End Property

#End Region

#Region "Functions"

    ''' <summary>
    ''' Each case stores the first match in map order in m_objCardAttribute, and callers read the
    ''' field afterwards. An Attrib value with no case leaves the previous result in place.
    ''' </summary>
    Private Sub GetCardByAttribute(CardType As CARD_KIND, AttribValue As Integer, Attrib As Attribs)
        '--------------------------------------------------------------------------------------------
        Select Case Attrib
            Case Attribs.CardBox
                m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CardType And x.CardBox = AttribValue)
            Case Attribs.CardEnumNumber
                m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CardType And x.CardEnumNum = AttribValue)
            Case Attribs.CardFirstAbsChannel
                m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CardType And x.CardFirstAbsChannel = AttribValue)
            Case Attribs.CardSlot
                m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CardType And x.CardSlotNumber = AttribValue)
            Case Attribs.CardTotalChannels
                m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CardType And x.CardTotalChannels = AttribValue)
            Case Attribs.Channels
                m_objCardAttribute = m_ObjCardsMap.CardsMap.FirstOrDefault(Function(x) x.CardKind = CardType And (AttribValue >= x.CardFirstAbsChannel And AttribValue <= (x.CardFirstAbsChannel + x.CardTotalChannels - 1)))
        End Select
    End Sub 'GetCardByAttribute

    Friend Overrides Sub ParseConfigData()
        '----------------------------------------------
        Try
            ' Distinct kinds drive the loop, so each kind is added to the dictionaries once.
            Me.m_listEnumInstalledCard = (From x In m_ObjCardsMap.CardsMap
                    Select x.CardKind).Distinct.ToList
            ' Clearing first lets UpdateConfiguration reparse without duplicate-key failures from
            ' Add.
            m_listIntNofCardsForType.Clear()
            m_listIntNofChannelsInOneCard.Clear()

            ' An exception inside the loop is swallowed. The dictionaries then hold only the kinds
            ' handled before it.
            For Each TypeOfCard In m_listEnumInstalledCard
                m_listIntNofCardsForType.Add(key:=TypeOfCard, value:=CShort(m_ObjCardsMap.CardsMap.Where(Function(x) x.CardKind = TypeOfCard).ToList.Count))
                ' Kind None has no channel count of its own and borrows the relay card count.
                ' That count is taken from the first relay card in CardsMap, wherever it
                ' appears; with no relay card it is 0.
                If TypeOfCard = CARD_KIND.None Then
                    Dim x As Integer = m_ObjCardsMap.CardsMap.Where(Function(c) c.CardKind = CARD_KIND.RelayCard).Select(Function(c) CInt(c.CardTotalChannels)).FirstOrDefault()
                    m_listIntNofChannelsInOneCard.Add(key:=TypeOfCard, value:=CShort(x))
                Else
                    ' Takes the channel count from the first card of the kind; other cards of that
                    ' kind are not consulted.
                    m_listIntNofChannelsInOneCard.Add(key:=TypeOfCard, value:=m_ObjCardsMap.CardsMap.First(Function(x) x.CardKind = TypeOfCard).CardTotalChannels)
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub 'ParseConfigData()

    ''' <summary>
    ''' CType fails before any state changes if the object is not a CardsConfigData. After that, the
    ''' map is replaced, the dictionaries are rebuilt, and the file name is recomputed from the
    ''' current Signature before Save writes it.
    ''' </summary>
    Overrides Sub UpdateConfiguration(NewConfiguration As Object)
        '--------------------------------------------------------
        m_ObjCardsMap = CType(NewConfiguration, CardsConfigData)
        m_objConfig = NewConfiguration
        ParseConfigData()
        m_strConfigFileName = m_strConfigFileNamePrefix & Signature & CONFIG_FILE_NAME_SUFFIX
        Save()
    End Sub

#End Region


End Class 'clsCardsHardwareConfiguration
