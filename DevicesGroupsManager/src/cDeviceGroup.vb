' Keeps one group of numbered devices and tracks which are connected per card kind, which are free
' and which are active. Devices numbered 1 to the group maximum are created when that maximum is
' first set, using the current group ID. ConnectDevice and DisconnectDevice move a number between
' the connected sets and the free list, then hand the device's config to UpdateDeviceCardData,
' which re-stores the device under its number. The other lookups are filters over the devices,
' which are held in device-number order.
Imports DalnoMex


Public Class cDeviceGroup : Implements IDisposable
    Const CONNECTED As Boolean = True
    Const NOT_CONNECTED As Boolean = False

    ''' <summary>
    ''' Index 0 holds the key name; entries added later hold the per-language names that Item reads.
    ''' </summary>
    Dim m_listStrGroupNames As List(Of String)
    Dim m_intGroupID As Int16
    Dim m_intTotalDevicesForGroup As Int16
    ''' <summary>
    ''' One sorted set of device numbers per card kind. ConnectDevice and DisconnectDevice clear a
    ''' number from every set before anything else, so a number sits in at most one set.
    ''' </summary>
    Dim m_listIntConnectedDevicesNumbers As Dictionary(Of CARD_KIND, SortedSet(Of Int16)) = New Dictionary(Of CARD_KIND, SortedSet(Of Int16))
    ''' <summary>
    ''' Device numbers that are not connected. Every number starts here, ConnectDevice removes it
    ''' and DisconnectDevice puts it back without duplicates.
    ''' </summary>
    Dim m_listIntFreeDevicesNumbers As List(Of Int16) = New List(Of Int16)
    Dim m_listActiveDevicesIds As List(Of Int16) = New List(Of Int16)
    Dim m_listGroupDevices As SortedList(Of Int16, cDevice) = New SortedList(Of Int16, cDevice)
    Dim m_listActiveDevicesNumbers As List(Of Int16) = New List(Of Int16)
    ''' <summary>
    ''' Scratch device shared by SetDevice, InitGroupDevices and UpdateDeviceCardData, so these
    ''' calls must run in sequence with nothing in between.
    ''' </summary>
    Dim m_objDevice As cDevice
    Dim m_enumTypeOfIO As TypeOfIO
    Dim m_enumOutputDeviceTypeIS As OutputDeviceTypeIs
    Dim m_enumInputDeviceTypeIS As InputDeviceTypeIs
    Dim m_boolDisplayOutsideLayoutScreen As Boolean = True

    Public Sub New()
        m_listStrGroupNames = New List(Of String)
    End Sub

    ''' <summary>
    ''' Replaces every device with a fresh one numbered 1 to the group maximum and marks every
    ''' number free. A maximum of zero leaves the group empty.
    ''' </summary>
    Private Sub InitGroupDevices()

        m_listGroupDevices.Clear()
        m_listIntFreeDevicesNumbers.Clear()
        For intDeviceNum As Int16 = 1 To m_intTotalDevicesForGroup
            SetDevice(m_intGroupID, intDeviceNum)
            m_listGroupDevices.Add(m_objDevice.DeviceNumber, m_objDevice)
            m_listIntFreeDevicesNumbers.Add(m_objDevice.DeviceNumber)
        Next intDeviceNum

    End Sub


    Private Sub SetDevice(Device As cDevice)
        m_objDevice = Device
    End Sub
    Private Sub SetDevice(GroupID As Int16, DeviceNumber As Int16)
        m_objDevice = New cDevice(GroupID, DeviceNumber)
    End Sub
    Private Sub SetDevice(GroupID As Int16, DeviceNumber As Int16, IOType As DeviceIOType)
        m_objDevice = New cDevice(GroupID, DeviceNumber, IOType)
    End Sub
    ''' <summary>
    ''' If the number is already stored, the existing device is taken out and kept, and any device
    ''' just built by SetDevice is dropped. Otherwise the device in m_objDevice is used. A Nothing
    ''' config becomes a default one with card slot 0.
    ''' </summary>
    Private Sub UpdateDeviceCardData(DeviceNumber As Int16, ConfigData As DeviceConfigData)
        If m_listGroupDevices.Count > 0 Then
            If m_listGroupDevices.ContainsKey(DeviceNumber) Then
                m_objDevice = m_listGroupDevices(DeviceNumber)
                m_listGroupDevices.Remove(DeviceNumber)
            End If
        End If
        If IsNothing(ConfigData) Then
            ConfigData = New DeviceConfigData
            ConfigData.CardSlotNumber = 0
        End If
        m_objDevice.ConfigData = ConfigData
        ' Takes the key name, or Nothing when no names have been set.
        m_objDevice.DeviceGroupKeyName = m_listStrGroupNames.FirstOrDefault
        m_listGroupDevices.Add(DeviceNumber, m_objDevice)
    End Sub


    ''' <summary>
    ''' מקבל או מגדיר שם לקבוצה כתלות בשפה
    ''' </summary>
    ''' <param name="lang">.Whatever = Hebrew (default) or 0 או English =1</param>
    Default Public Property Item(lang As Lang) As String
        Get
            ' Falls back to the key name when there is no entry for that language or only the key
            ' exists. With names {"K","A",""} and lang 2, the count 3 passes both tests, entry 2
            ' is empty, and "A" is returned.
            If m_listStrGroupNames.Count <= lang Or m_listStrGroupNames.Count <= 1 Then
                Return m_listStrGroupNames(0)
            Else
                Return IIf(m_listStrGroupNames(lang) = String.Empty, m_listStrGroupNames(1), m_listStrGroupNames(lang))
            End If
        End Get
        Set(ByVal Value As String)
            ' Writes into an existing slot only. The list must already reach that index.
            m_listStrGroupNames(lang) = Value
        End Set
    End Property

    Property DisplayOutsideLayoutScreen() As Boolean
        Get
            Return m_boolDisplayOutsideLayoutScreen
        End Get
        Set(value As Boolean)
            m_boolDisplayOutsideLayoutScreen = value
        End Set
    End Property

    Property MuliLangNames() As List(Of String)
        Get
            Return m_listStrGroupNames
        End Get
        Set(value As List(Of String))
            If value Is Nothing Then Return
            ' The first element is skipped because index 0 is already held by the key name, so
            ' KeyName must be set before the language names are added.
            m_listStrGroupNames.AddRange(value.Skip(1))
        End Set
    End Property


    Property KeyName As String
        Get
            Return m_listStrGroupNames(0)
        End Get
        Set(value As String)
            ' Appends rather than replaces. Only the first value set lands at index 0 and becomes
            ' the key.
            m_listStrGroupNames.Add(value)
        End Set
    End Property
    Property GroupID As Byte
        Get
            Return CByte(m_intGroupID)
        End Get
        Set(ByVal Value As Byte)
            m_intGroupID = Value
        End Set
    End Property
    Friend Property GroupMaxDevices As Int16
        Get
            Return m_intTotalDevicesForGroup
        End Get
        Set(ByVal TotalDevices As Int16)
            m_intTotalDevicesForGroup = TotalDevices
            If m_listGroupDevices.Count > 0 Then Exit Property
            For intDeviceNum As Int16 = 1 To m_intTotalDevicesForGroup
                SetDevice(m_intGroupID, intDeviceNum)
                m_listGroupDevices.Add(m_objDevice.DeviceNumber, m_objDevice)
                m_listIntFreeDevicesNumbers.Add(m_objDevice.DeviceNumber)
            Next intDeviceNum
        End Set
    End Property
    Friend Property OutputDeviceTypeIs() As OutputDeviceTypeIs
        Get
            Return m_enumOutputDeviceTypeIS
        End Get
        Set(ByVal value As OutputDeviceTypeIs)
            m_enumOutputDeviceTypeIS = value
        End Set
    End Property
    Friend Property InputDeviceTypeIs() As InputDeviceTypeIs
        Get
            Return m_enumInputDeviceTypeIS
        End Get
        Set(ByVal value As InputDeviceTypeIs)
            m_enumInputDeviceTypeIS = value
        End Set
    End Property
    Friend Property GroupIOType(DeviceNumber As Int16) As DeviceIOType
        Get
            Return Me.m_listGroupDevices(DeviceNumber).DeviceIOType
        End Get
        Set(ByVal value As DeviceIOType)
            ' Setting a device's IO type also resets the group-wide TypeOfIO. It becomes Input for
            ' Input or DualInuput and 0 for anything else, so it follows the last device set.
            Me.m_listGroupDevices(DeviceNumber).DeviceIOType = value
            m_enumTypeOfIO = 0
            If value = DeviceIOType.DualInuput Or value = DeviceIOType.Input Then m_enumTypeOfIO = TypeOfIO.Input
        End Set
    End Property

    Friend Property TypeOfIO() As TypeOfIO
        Get
            Return m_enumTypeOfIO
        End Get
        Set(ByVal value As TypeOfIO)
            m_enumTypeOfIO = value
        End Set
    End Property
    Friend ReadOnly Property IsDeviceConnect(DeviceNumber As Int16) As Boolean
        Get
            ' True when any card kind's set holds the number.
            Return Not IsNothing(Me.m_listIntConnectedDevicesNumbers.Values.Where(Function(x As SortedSet(Of Int16)) x.Contains(DeviceNumber))(
                0))

        End Get
    End Property
    Friend Property DeviceActive(DeviceNumber As Int16) As Boolean
        Get
            Return m_listActiveDevicesNumbers.Contains(DeviceNumber)
        End Get
        Set(ByVal value As Boolean)
            If value Then
                If Not m_listActiveDevicesNumbers.Contains(DeviceNumber) Then m_listActiveDevicesNumbers.Add(DeviceNumber)
            Else
                m_listActiveDevicesNumbers.Remove(DeviceNumber)
            End If
        End Set
    End Property
    Friend ReadOnly Property TotalActiveDevices As Int16
        Get
            Return CShort(m_listActiveDevicesNumbers.Count)
        End Get
    End Property
    ''' <value>The connected devices in the this group</value>

    Friend ReadOnly Property ConnectedDevices As List(Of cDevice)
        Get
            ' Values come back in device-number order, because the SortedList keeps its values
            ' sorted by key.
            Return m_listGroupDevices.Values.Where(Function(x As cDevice) x.ConnectStatus = ConnectStatus.Connect).ToList
        End Get
    End Property
    Friend ReadOnly Property ConnectedDevicesCofigData As List(Of DeviceConfigData)
        Get


            Dim list As List(Of DeviceConfigData) = m_listGroupDevices.Values.Where(Function(x As cDevice) x.ConnectStatus = ConnectStatus.Connect).Select(
                Function(o) o.ConfigData).ToList


            ' Config objects of connected devices, in device-number order.
            Return m_listGroupDevices.Values.Where(Function(x As cDevice) x.ConnectStatus = ConnectStatus.Connect).Select(Function(o) o.ConfigData _
                                                                                                                                ).ToList
        End Get
    End Property


    ''' <param name="CardKind">Card type from <see cref="DeviceConfigData.CardKind"/></param>

    Friend ReadOnly Property TotalConnectedDevices(CardKind As CARD_KIND) As Int16
        Get
            ' A card kind that has never been connected counts as 0 instead of failing the lookup.
            If m_listIntConnectedDevicesNumbers.ContainsKey(CardKind) Then
                Return m_listIntConnectedDevicesNumbers(CardKind).Count
            Else
                Return 0
            End If
        End Get
    End Property

    Friend ReadOnly Property TotalConnectedDevices As Int16
        Get
            ' Adds up the set sizes over all card kinds. Because a number sits in at most one set,
            ' each connected device is counted once.
            Dim mass = From o In m_listIntConnectedDevicesNumbers
                Select (o.Value.Count)
            Return mass.Sum
        End Get
    End Property

    Friend ReadOnly Property FreeDevicesNumbers As List(Of Int16)
        Get
            ' Returns the live list, not a copy, so changes made by callers change the group's
            ' state.
            Return m_listIntFreeDevicesNumbers
        End Get
    End Property
    Friend ReadOnly Property ActiveDevicesNumbers As List(Of Int16)
        Get
            Return m_listActiveDevicesNumbers
        End Get
    End Property
    Friend ReadOnly Property ConnectedDevicesNumbers(CardKind As CARD_KIND) As List(Of Int16)
        Get
            ' The card kind must have been connected at least once, or the dictionary lookup
            ' throws. The result is a new list in ascending order.
            Return m_listIntConnectedDevicesNumbers(CardKind).ToList
        End Get
    End Property

    Friend ReadOnly Property ConnectedDevicesIDs(CardKind As CARD_KIND) As List(Of Integer)
        Get
            Return m_listGroupDevices.Values.Where(Function(x As cDevice) x.ConnectStatus = ConnectStatus.Connect _
                                                       And x.DeviceCardKind = CardKind).Select(Function(o) o.DeviceID.DeviceID).ToList
        End Get
    End Property
    Friend ReadOnly Property ConnectedDevicesIDs As List(Of Integer)
        Get
            Return m_listGroupDevices.Values.Where(Function(x As cDevice) x.ConnectStatus = ConnectStatus.Connect).Select(Function(x As cDevice) x.DeviceID.DeviceID).ToList
        End Get
    End Property
    Friend ReadOnly Property GroupDevicesIDs As List(Of Integer)
        Get
            Return m_listGroupDevices.Values.Select(Function(x As cDevice) x.DeviceID.DeviceID).ToList
        End Get
    End Property
    Friend ReadOnly Property GroupDevices As List(Of cDevice)
        Get
            Return m_listGroupDevices.Values.ToList
        End Get
    End Property
    Friend ReadOnly Property Device(DeviceID As Integer) As cDevice
        Get
            ' Matches on device ID, not number, and returns Nothing when no device matches.
            Return m_listGroupDevices.Values.FirstOrDefault(Function(x) x.ID = DeviceID)
        End Get
    End Property

    ''' <summary>
    ''' Clears every connection and activity record, then rebuilds the devices, so all numbers are
    ''' free again and earlier config data is discarded.
    ''' </summary>
    Friend Sub ClearAll()
        m_listIntConnectedDevicesNumbers.Clear()
        m_listActiveDevicesIds.Clear
        m_listActiveDevicesNumbers.Clear
        m_listIntFreeDevicesNumbers.Clear()
        InitGroupDevices()
    End Sub
    ''' <summary>
    ''' SortedList.Add throws on a duplicate key, so the key selector must give each item a distinct
    ''' key.
    ''' </summary>
    Public Shared Function ToSortedList(Of TSource, TKey, TValue)(ByVal source As IEnumerable(Of TSource), ByVal keySelector As Func(Of TSource, TKey), ByVal valueSelector As Func(Of TSource, TValue)) As SortedList(Of TKey, TValue)
        Dim lst = New SortedList(Of TKey, TValue)()

        For Each item As TSource In source
            lst.Add(keySelector(item), valueSelector(item))
        Next

        Return lst
    End Function

    ''' <summary>
    ''' Connects a device under the card kind in ConfigData. If the number was connected under
    ''' another kind it moves to this one, and it is taken off the free list.
    ''' </summary>
    Friend Sub ConnectDevice(DeviceNumber As Int16, ConfigData As DalnoMex.DeviceConfigData)
        Dim bListConnected As SortedSet(Of Int16)
        ' The set is taken out and re-added under the same card kind, and a new kind gets a new
        ' set. The number is first removed from the sets of every card kind.
        For Each connectedNumbers As SortedSet(Of Int16) In m_listIntConnectedDevicesNumbers.Values
            connectedNumbers.Remove(DeviceNumber)
        Next
        If Not m_listIntConnectedDevicesNumbers.Keys.Contains(ConfigData.CardKind) Then
            bListConnected = New SortedSet(Of Int16)
        Else
            bListConnected = m_listIntConnectedDevicesNumbers(ConfigData.CardKind)
            m_listIntConnectedDevicesNumbers.Remove(ConfigData.CardKind)
        End If

        If Not bListConnected.Contains(DeviceNumber) Then bListConnected.Add(DeviceNumber)
        m_listIntConnectedDevicesNumbers.Add(ConfigData.CardKind, bListConnected)

        ' Builds a fresh device for the number. UpdateDeviceCardData uses it only when no device
        ' with that number is stored yet.
        SetDevice(m_intGroupID, DeviceNumber)
        UpdateDeviceCardData(DeviceNumber, ConfigData)
        m_listIntFreeDevicesNumbers.Remove(DeviceNumber)
    End Sub

    ''' <summary>
    ''' Leaves the card-kind sets in place even when they become empty, so
    ''' TotalConnectedDevices(kind) can then return 0 through an existing set.
    ''' </summary>
    Friend Sub DisconnectDevice(DeviceNumber As Int16)
        For Each connectedNumbers As SortedSet(Of Int16) In m_listIntConnectedDevicesNumbers.Values
            connectedNumbers.Remove(DeviceNumber)
        Next
        If Not m_listIntFreeDevicesNumbers.Contains(DeviceNumber) Then m_listIntFreeDevicesNumbers.Add(DeviceNumber)
        ' Passing Nothing stores a default config with card slot 0 on the device.
        UpdateDeviceCardData(DeviceNumber, Nothing)
    End Sub
    ''' <summary>
    ''' Returns the id of the device given by its number
    ''' </summary>
    ''' <param name="DeviceNumber">cDevice.DeviceNumber</param>
    Friend Function DeviceID(DeviceNumber As UInt16) As Int32
        ' The UInt16 number is converted to the Int16 key. A number that is not stored throws.
        Return m_listGroupDevices(DeviceNumber).ID
    End Function
    Friend Function DeviceIDByChannelNumber(ChannelNumber As UInt16) As Int32
        ' Returns 0 when no device uses that channel.
        Return If(m_listGroupDevices.Values.FirstOrDefault(Function(x) x.DeviceChannel = ChannelNumber)?.ID, 0)
    End Function
    Friend Function FirstDeviceID() As Int64
        ' Looks up key 1, which is the first device number, not the first position in the list.
        Return m_listGroupDevices.Item(1).ID
    End Function
    Friend Function LastDeviceID() As Int64
        ' Key equal to the group maximum, the highest number created by GroupMaxDevices or
        ' InitGroupDevices.
        Return m_listGroupDevices.Item(m_intTotalDevicesForGroup).ID
    End Function
    Friend Function DeviceNumber(DeviceID As Int64) As Int16
        ' Takes the device-number part out of the ID through cDevice.ParseDeviceID, without
        ' looking at this group's devices.
        Return cDevice.ParseDeviceID(DeviceID, DeviceIDParts.DeviceNumber)
    End Function
    Friend Function DeviceName(DeviceID As Int64, Inlanguage As Lang, Optional NameToNumberSeperator As String = " ") As String
        Return m_listStrGroupNames(1)
    End Function
    Friend Sub SetMuliLangNames(MultiLangNames As List(Of String))
        ' Like the MuliLangNames setter, this skips the first element and appends, but it has no
        ' check for Nothing.
        m_listStrGroupNames.AddRange(MultiLangNames.Skip(1))
    End Sub

    Friend Function DevicesByCardType(card As CARD_KIND) As List(Of cDevice)
        Dim lst As New List(Of cDevice)
        Dim resultList As IEnumerable(Of cDevice) = Nothing
        resultList = m_listGroupDevices.Values.Where(Function(x) x.DeviceCardKind = card)
        lst = resultList.ToList
        Return lst
    End Function


    Friend Function DevicesByGroupIOType(GroupIOType As DeviceIOType) As List(Of cDevice)
        Dim lst As New List(Of cDevice)
        lst = m_listGroupDevices.Values.Where(Function(x) x.DeviceIOType = GroupIOType).ToList
        Return lst
    End Function

    Friend Function DeviceCardType(DeviceNumber As Int16) As CARD_KIND
        ' When no device has the number, the Nothing from ?. becomes the default, zero-valued
        ' CARD_KIND.
        Return m_listGroupDevices.Values.FirstOrDefault(Function(x) x.DeviceNumber = DeviceNumber)?.DeviceCardKind
    End Function
    Friend Function IsChannelAssign(Channel As Int16, lang As Lang) As Boolean

        ' A channel counts as assigned only while a device using it is connected. A disconnected
        ' device on the channel does not count.
        If IsNothing(m_listGroupDevices.Values.FirstOrDefault(Function(x As cDevice) x.DeviceChannel = Channel And x.ConnectStatus = ConnectStatus.Connect)) Then
            Return False
        Else
            Return True
        End If
    End Function
#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Utilities.DisposeObject is handed each collection, and each stored device is
                ' passed before the list that holds them.
                Utilities.DisposeObject(m_listStrGroupNames)
                Utilities.DisposeObject(m_listIntConnectedDevicesNumbers)
                Utilities.DisposeObject(m_listIntFreeDevicesNumbers)
                Utilities.DisposeObject(m_listActiveDevicesIds)
                For Each objDevice As cDevice In m_listGroupDevices.Values
                    Utilities.DisposeObject(objDevice)
                Next
                Utilities.DisposeObject(m_listGroupDevices)
                Utilities.DisposeObject(m_listActiveDevicesNumbers)
                Utilities.DisposeObject(m_objDevice)
            End If

        End If
        ' Set after the first pass, so later calls to Dispose do nothing.
        Me.disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Dispose(True) has already done all cleanup, so finalization is turned off.
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
