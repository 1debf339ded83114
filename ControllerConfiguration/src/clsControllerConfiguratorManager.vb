' Gives one access point to a controller's saved card hardware map, program and IO map, and tracks
' whether the controller's reported signatures still match the saved ones. The constructor builds
' the three configuration objects and registers each in a set of parallel lists, indexed by the
' numeric value of SignatureType or ConfigurationType. CheckAndUpdateAllSignatures compares
' freshly read signatures, records the new ones and raises change flags. The caller then reads the
' changed data from the controller, passes it to UpdateConfiguration, and clears the flag with
' SaveSignature. The card, channel, sensor and device-data properties only delegate to the card
' configuration or the IO map.
Imports DalnoMex

Public Class clsControllerConfiguratorManager
    Implements IDisposable

    Private m_objCardsConfiguration As clsCardsHardwareConfiguration
    Private m_objProgramConfiguration As clsProgramConfiguration
    Private m_objIOMap As clsIOMap
    ''' <summary>
    ''' Holds the same ControllerInfo object that is also exposed through the public m_objHouseInfo
    ''' field.
    ''' </summary>
    Private m_objControllerInfo As ControllerInfo
    Private m_objConfigFolder As System.IO.DirectoryInfo
    ''' <summary>
    ''' Change flags per SignatureType slot; for system, program and IO map only SaveSignature sets
    ''' them back to False.
    ''' </summary>
    Private m_listBoolSignatureChange As List(Of Boolean)
    ''' <summary>
    ''' Per-slot actions that store a new signature; slots never registered in the constructor stay
    ''' Nothing.
    ''' </summary>
    Private m_listObjSignatureUpdateFunc As List(Of Action(Of String))
    Private m_listObjConfigurationUpdateFunc As List(Of Action(Of Object))
    ''' <summary>
    ''' Cached configuration data per ConfigurationType slot, returned by GetConfiguration; stays
    ''' Nothing until loaded unchanged or set by UpdateConfiguration.
    ''' </summary>
    Private m_listObjConfigurationData As List(Of Object)
    Private m_listObjConfiguration As List(Of clsConfiguration)
    ''' <summary>
    ''' Current signatures per SignatureType slot, held as Object and read back as String by the
    ''' default property.
    ''' </summary>
    Private m_listStringSignature As List(Of Object)
    Public m_objHouseInfo As ControllerInfo
    Private m_ventMode As Integer

    ''' <summary>
    ''' Loads the card map, program and IO map saved under the given signatures from the house's
    ''' folder under ConfigFolder. A signature with no saved configuration starts as changed, so the
    ''' configuration is read from the controller again.
    ''' </summary>
    Public Sub New(ByVal ConfigFolder As String, ByVal FarmName As String, ByVal ControllerInfo As ControllerInfo, ByVal SystemSignature As String, ByVal ProgramSignature As String, ByVal IOMapSignature As String, ByVal FactoryDefaultsSignature As String)
        m_objControllerInfo = ControllerInfo
        m_objHouseInfo = ControllerInfo
        m_objConfigFolder = New System.IO.DirectoryInfo(ConfigFolder)
        m_objCardsConfiguration = New clsCardsHardwareConfiguration(ConfigFolder, FarmName, ControllerInfo, SystemSignature)
        m_objProgramConfiguration = New clsProgramConfiguration(ConfigFolder, FarmName, ControllerInfo, ProgramSignature)
        m_objIOMap = New clsIOMap(ConfigFolder, FarmName, ControllerInfo, IOMapSignature)

        ' One slot for each value of SignatureType and ConfigurationType, which index the lists.
        Dim intSlots As Integer = Math.Max([Enum].GetValues(GetType(SignatureType)).Cast(Of Integer).Max, [Enum].GetValues(GetType(ConfigurationType)).Cast(Of Integer).Max) + 1
        ' Every list is pre-filled to full length because a List indexer can only replace existing
        ' items, never grow the list; for example, if the highest enum value is 3 then intSlots is
        ' 4 and indices 0 to 3 exist.
        m_listStringSignature = Enumerable.Repeat(Of Object)("", intSlots).ToList
        m_listBoolSignatureChange = Enumerable.Repeat(False, intSlots).ToList
        m_listObjSignatureUpdateFunc = Enumerable.Repeat(Of Action(Of String))(Nothing, intSlots).ToList
        m_listObjConfigurationUpdateFunc = Enumerable.Repeat(Of Action(Of Object))(Nothing, intSlots).ToList
        m_listObjConfigurationData = Enumerable.Repeat(Of Object)(Nothing, intSlots).ToList
        m_listObjConfiguration = Enumerable.Repeat(Of clsConfiguration)(Nothing, intSlots).ToList

        AddConfiguration(SignatureType.SYSTEM, ConfigurationType.Hardware, m_objCardsConfiguration)
        AddConfiguration(SignatureType.PROGRAM, ConfigurationType.Program, m_objProgramConfiguration)
        AddConfiguration(SignatureType.IOMAP, ConfigurationType.IOMap, m_objIOMap)
        m_listStringSignature(SignatureType.FactoryDefaults) = FactoryDefaultsSignature
        ' Factory defaults have no configuration object, so its update action writes straight into
        ' the signature list, unlike the three slots registered through AddConfiguration.
        m_listObjSignatureUpdateFunc(SignatureType.FactoryDefaults) = Sub(NewSignature) m_listStringSignature(SignatureType.FactoryDefaults) = NewSignature
    End Sub

    ''' <summary>
    ''' Wires one configuration object into both index spaces: its signature, change flag and
    ''' signature setter go under SignatureType, while the object and its UpdateConfiguration go
    ''' under ConfigType.
    ''' </summary>
    Private Sub AddConfiguration(ByVal SignatureType As SignatureType, ByVal ConfigType As ConfigurationType, ByVal Configuration As clsConfiguration)
        m_listStringSignature(SignatureType) = Configuration.Signature
        m_listBoolSignatureChange(SignatureType) = Configuration.SignatureChanged
        m_listObjSignatureUpdateFunc(SignatureType) = Sub(NewSignature) Configuration.Signature = NewSignature
        m_listObjConfiguration(ConfigType) = Configuration
        m_listObjConfigurationUpdateFunc(ConfigType) = AddressOf Configuration.UpdateConfiguration
        ' A configuration whose signature changed at load is not cached, so GetConfiguration
        ' returns Nothing for it until UpdateConfiguration supplies new data.
        If Not Configuration.SignatureChanged Then m_listObjConfigurationData(ConfigType) = Configuration.m_objConfig
    End Sub

    ''' <summary>
    ''' As the default property, it lets callers write manager(SignatureType.PROGRAM) to read the
    ''' stored signature.
    ''' </summary>
    Default Public ReadOnly Property Signature(ByVal SignatureType As SignatureType) As String
        Get
            Return m_listStringSignature(SignatureType)
        End Get
    End Property

    Public ReadOnly Property ConfigurationExist As Boolean
        Get
            Return False
        End Get
    End Property

    Public ReadOnly Property CardSlotNumber(ByVal CardType As CARD_KIND, ByVal Channel As Int16) As Int16
        Get
            Return m_objCardsConfiguration.CardSlotNumber(CardType, Channel)
        End Get
    End Property

    Public ReadOnly Property TotalCards(ByVal CardType As CARD_KIND) As Int16
        Get
            Return m_objCardsConfiguration.TotalCards(CardType)
        End Get
    End Property
    Public ReadOnly Property CardEnumNumberByChannel(ByVal CardType As CARD_KIND, ByVal AbsChannelNumber As Integer) As Int16
        Get
            Return m_objCardsConfiguration(CardType, AbsChannelNumber).CardEnumNum
        End Get
    End Property

    Public ReadOnly Property CardSubType(ByVal CardType As CARD_KIND, ByVal CardSlotNumber As Byte) As Int16
        Get
            Return m_objCardsConfiguration.GetCardAttributeByCardEnumNumber(CardType, CardSlotNumber).CardSubType
        End Get
    End Property


    Public ReadOnly Property CardBoxByChannel(ByVal CardType As CARD_KIND, ByVal AbsChannelNumber As Integer) As Int16
        Get
            Return m_objCardsConfiguration(CardType, AbsChannelNumber).CardBox
        End Get
    End Property
    Public ReadOnly Property CardBoxByCardNumber(ByVal CardType As CARD_KIND, ByVal CardNumber As Integer) As Int16
        Get
            Return m_objCardsConfiguration.GetCardAttributeByCardEnumNumber(CardType, CardNumber).CardBox
        End Get
    End Property
    Public ReadOnly Property CardFirstAbsChannel(ByVal CardType As CARD_KIND, ByVal AbsChannelNumber As Integer) As Int16
        Get
            Return CInt(m_objCardsConfiguration(CardType, AbsChannelNumber).CardFirstAbsChannel)
        End Get
    End Property
    Public ReadOnly Property GetCardAttributeList(ByVal CardType As CARD_KIND) As List(Of CardAttribute)
        Get
            Return m_objCardsConfiguration.GetCardAttributeList(CardType)
        End Get
    End Property
    Public ReadOnly Property LastConnectedSlot(ByVal CardType As CARD_KIND) As Int16
        Get
            Return m_objCardsConfiguration.LastConnectedSlot(CardType)
        End Get
    End Property

    ''' <summary>
    ''' Sums TotalCards over every CARD_KIND value; for example, two AI cards and three relay cards
    ''' give 2 by default and 5 with ExcludeRelaysCard False, assuming no other kinds are installed.
    ''' </summary>
    Public ReadOnly Property TotalCardsInstalled(Optional ByVal ExcludeRelaysCard As Boolean = True) As Int16
        Get
            Dim TotalCards As Int16 = 0
            Dim AllCardKind As List(Of CARD_KIND) = New List(Of CARD_KIND)([Enum].GetValues(GetType(CARD_KIND)))

            If (ExcludeRelaysCard) Then
                ' List.Remove drops only the first matching entry from the list of enum values.
                AllCardKind.Remove(CARD_KIND.CARD_Relay)
            End If

            For Each CardKind As CARD_KIND In AllCardKind
                TotalCards += m_objCardsConfiguration.TotalCards(CardKind)
            Next

            Utilities.DisposeObject(AllCardKind)
            Return TotalCards

        End Get
    End Property
    Public ReadOnly Property CardExist(ByVal CardType As CARD_KIND) As Boolean
        Get
            Return m_objCardsConfiguration.CardExist(CardType)
        End Get
    End Property
    Public ReadOnly Property CardExist(ByVal CardType As CARD_KIND, ByVal CardNumber As Byte) As Boolean
        Get
            ' CardNumber counts from one here and is shifted down by one, so card 1 is looked up
            ' as 0.
            Return m_objCardsConfiguration.CardExist(CardType, CardNumber - 1)
        End Get
    End Property

    Public ReadOnly Property ActualChannelNumber(ByVal CardType As CARD_KIND, ByVal Channel As Int16) As Int16
        Get
            Return m_objCardsConfiguration.ActualChannelNumber(CardType, Channel)
        End Get
    End Property
    Public ReadOnly Property CardNumberbyChannel(ByVal CardType As CARD_KIND, ByVal Channel As Int16) As Int16
        Get
            Return m_objCardsConfiguration.ActualChannelNumber(CardType, Channel)
        End Get
    End Property

    Public ReadOnly Property NumberOfChannelsPerCard(ByVal CardType As CARD_KIND) As Int16
        Get
            Return m_objCardsConfiguration.NumberOfChannelsPerCard(CardType)
        End Get
    End Property
    Public ReadOnly Property TotalCardChannels(ByVal CardType As CARD_KIND) As Int16
        Get
            Return m_objCardsConfiguration.TotalCardKindChannels(CardType)
        End Get
    End Property
    Public ReadOnly Property TotalRelays As Int16
        Get
            Return m_objCardsConfiguration.TotalCardKindChannels(CARD_KIND.CARD_Relay)
        End Get
    End Property
    Public ReadOnly Property InstalledRelaysCard As List(Of RelayCardType)
        Get
            Return m_objCardsConfiguration.InstalledRelaysCard
        End Get
    End Property
    Public ReadOnly Property InstalledCard(ByVal CardKind As CARD_KIND) As List(Of CardAttribute)
        Get
            Return m_objCardsConfiguration.InstalledCard(CardKind)
        End Get
    End Property
    Public ReadOnly Property InstalledAllCard(ByVal CardKind As CARD_KIND) As List(Of CardAttribute)
        Get
            Return m_objCardsConfiguration.InstalledAllCard(CardKind)
        End Get
    End Property
    Public ReadOnly Property InstalledExtensionCard(ByVal CardKind As CARD_KIND) As Integer
        Get
            Return m_objCardsConfiguration.InstalledExtensionCard(CardKind)
        End Get
    End Property
    Public ReadOnly Property ExtensionQuantity
        Get
            Return m_objCardsConfiguration.ExtensionQuantity
        End Get
    End Property
    Public ReadOnly Property FirstExistChannelNumber(ByVal CardType As CARD_KIND) As Integer
        Get
            ' When the card configuration reports a first absolute channel of 0 or less, the IO
            ' map's channel numbering is used instead.
            If m_objCardsConfiguration.FirstAbsChannel(CardType) > 0 Then
                Return m_objCardsConfiguration.FirstExistChannelNumber(CardType)
            Else
                Return m_objIOMap.FirstChannelAbsNumber(CardType)
            End If
        End Get
    End Property
    Public ReadOnly Property LastExistChannelNumber(ByVal CardType As CARD_KIND) As Integer
        Get

            ' Uses the same test as FirstExistChannelNumber, so both ends of the range always come
            ' from the same source.
            If m_objCardsConfiguration.FirstAbsChannel(CardType) > 0 Then
                Return m_objCardsConfiguration.LastExistChannelNumber(CardType)
            Else
                Return m_objIOMap.LastChannelAbsNumber(CardType)
            End If
        End Get
    End Property

    Public ReadOnly Property InstalledRelaysCardSlots As List(Of Byte)
        Get
            Return m_objCardsConfiguration.InstalledRelaysCardSlots
        End Get
    End Property
    Public ReadOnly Property FirstAbsChannelsPerRelayCard As List(Of Integer)
        Get
            Return m_objCardsConfiguration.FirstAbsChannelsPerCard
        End Get
    End Property
    Public ReadOnly Property ErrorChannelsPerRelayCard As List(Of Integer)
        Get
            Return m_objCardsConfiguration.ErrorAbsChannelsPerCard
        End Get
    End Property
    Public ReadOnly Property ExtensionAbsChannelsPerCard(ByVal NumberOfChannelsPerCard As Integer) As Dictionary(Of Integer, String)
        Get
            Return m_objCardsConfiguration.ExtensionAbsChannelsPerCard(NumberOfChannelsPerCard)
        End Get
    End Property
    Public ReadOnly Property TotalChannelsPerRelayCard As List(Of Byte)
        Get
            Return m_objCardsConfiguration.TotalChannelsPerCard
        End Get
    End Property
    Public ReadOnly Property TotalEmergencyCard As Int16
        Get
            Return m_objCardsConfiguration.TotalRelayCards(RelayCardType.Emergency)
        End Get
    End Property
    Public ReadOnly Property EmergencyCardsSlotsAndRelaysNumber As Dictionary(Of Int16, List(Of Int16))
        Get
            Return m_objCardsConfiguration.EmergencyCardsRelays
        End Get
    End Property

    Public ReadOnly Property TotalNormalyOpenRelaysCard As Int16
        Get
            Return m_objCardsConfiguration.TotalRelayCards(RelayCardType.NormalyOpen)
        End Get
    End Property

    Public ReadOnly Property TotalNormalyCloseRelaysCard As Int16
        Get
            Return m_objCardsConfiguration.TotalRelayCards(RelayCardType.NormalyClose)
        End Get
    End Property

    Public ReadOnly Property TotalWintchRelaysCard As Int16
        Get
            Return m_objCardsConfiguration.TotalRelayCards(RelayCardType.Winch)
        End Get
    End Property

    Public ReadOnly Property TotalCurrentSenseRelaysCard As Int16
        Get
            Return m_objCardsConfiguration.TotalRelayCards(RelayCardType.CurrentSense)
        End Get
    End Property

    Public ReadOnly Property TotalRledsCard As Int16
        Get
            Return m_objCardsConfiguration.TotalRledsCards(CARD_KIND.CARD_RLED)
        End Get
    End Property


    Public ReadOnly Property RelayCardTypeBySlotNumber(ByVal RelayCardSlotNumber As Int16) As RelayCardType
        Get
            Return m_objCardsConfiguration.RelayCardType(RelayCardSlotNumber)
        End Get
    End Property
    Public ReadOnly Property RelayCardTypebyRelayNumber(ByVal RelayNumber As Int16) As RelayCardType
        Get
            Return m_objCardsConfiguration.RelayCardTypeByRelayNumber(RelayNumber)
        End Get
    End Property

    Public ReadOnly Property TotalAnalogOutputChannels As Int16
        Get
            Return m_objCardsConfiguration.TotalCardKindChannels(CARD_KIND.CARD_AO)
        End Get
    End Property

    Public ReadOnly Property TotalScalesChannels As Int16
        Get
            Return m_objCardsConfiguration.TotalCardKindChannels(CARD_KIND.CARD_Scale)
        End Get
    End Property
    Public ReadOnly Property TotalPressureChannels As Int16
        Get
            Return m_objCardsConfiguration.TotalCardKindChannels(CARD_KIND.CARD_PRESSURE)
        End Get
    End Property

    Public ReadOnly Property TotalAlarmChannels As Int16
        Get
            Return m_objCardsConfiguration.TotalCardKindChannels(CARD_KIND.CARD_Alarm)
        End Get
    End Property

    Public ReadOnly Property TotalRLedChannels As Int16
        Get
            Return m_objCardsConfiguration.TotalCardKindChannels(CARD_KIND.CARD_RLED)
        End Get
    End Property
    Public ReadOnly Property TotalRTD5Channels As Int16
        Get
            Return m_objCardsConfiguration.TotalCardKindChannels(CARD_KIND.CARD_RTD5)
        End Get
    End Property

    Public ReadOnly Property TotalAnalogInChannels As Int16
        Get
            Return m_objCardsConfiguration.TotalCardKindChannels(CARD_KIND.CARD_AI)
        End Get
    End Property

    Public ReadOnly Property TotalDigitalInChannels As Int16
        Get
            Return m_objCardsConfiguration.TotalCardKindChannels(CARD_KIND.CARD_DI)
        End Get
    End Property

    Public ReadOnly Property TotalSensors(ByVal SensorType As SensorsTypes) As Int16
        Get
            Return m_objIOMap.TotalSensors(SensorType)
        End Get
    End Property

    Public ReadOnly Property GetCardAttributeByChannel(ByVal CardType As CARD_KIND, ByVal AbsChannelNumber As Integer) As CardAttribute
        Get
            Return m_objCardsConfiguration(CardType, AbsChannelNumber)
        End Get
    End Property

    ''' <summary>
    ''' Selects which per-channel value DeviceSpecailDataValue reads from the IO map.
    ''' </summary>
    Enum DeviceSpecailData
        RelayNCValue
        AnalogOutMin
        AnalogOutMax
        ' Names that PlatinumPro uses for the same values.
        NC = RelayNCValue
        MIN_VOLT_OUT = AnalogOutMin
        MAX_VOLT_OUT = AnalogOutMax
    End Enum

    ''' <summary>
    ''' Card kinds under the names PlatinumPro passes to TotalCards.
    ''' </summary>
    Enum eCardkind
        ''' <summary>
        ''' Has the same numeric value as CARD_KIND.VIRTUAL_PRO, so a conversion to CARD_KIND lands
        ''' on that kind.
        ''' </summary>
        VIRTUAL_ANALOG_OUT = CARD_KIND.VIRTUAL_PRO
    End Enum

    Public Property VentMode As Integer
        Get
            Return m_ventMode
        End Get
        Set(value As Integer)
            m_ventMode = value
        End Set
    End Property

    ''' <summary>
    ''' Unlike the public SignatureHasChanged(), this also counts the factory defaults slot and any
    ''' other flagged slot.
    ''' </summary>
    Private Function SignatureChange() As Boolean

        Return m_listBoolSignatureChange.Contains(True)

    End Function

    Public Function DeviceSpecailDataValue(ByVal Channel As Short, ByVal RequestedData As DeviceSpecailData) As Object

        ' A value cast from outside the enum's defined numbers matches no case and returns a boxed
        ' 0.
        Dim ReturnValue As Object = CObj(0)
        Select Case RequestedData
            Case DeviceSpecailData.RelayNCValue
                ReturnValue = m_objIOMap.RelayNormalyCloseValue(Channel)
            Case DeviceSpecailData.AnalogOutMin
                ReturnValue = m_objIOMap.AnalogOutMinVoltValue(Channel)
            Case DeviceSpecailData.AnalogOutMax
                ReturnValue = m_objIOMap.AnalogOutMaxVoltValue(Channel)
        End Select

        Return ReturnValue

    End Function

    ''' <summary>
    ''' Checks system, then program, then IO map, and stops at the first raised flag; the factory
    ''' defaults flag is not considered.
    ''' </summary>
    Public Function SignatureHasChanged() As Boolean
        Dim ReturnValue As Boolean = False

        If m_listBoolSignatureChange(SignatureType.SYSTEM) Then
            ReturnValue = True
        End If

        If Not ReturnValue Then
            If m_listBoolSignatureChange(SignatureType.PROGRAM) Then
                ReturnValue = True
            End If
        End If

        If Not ReturnValue Then
            If m_listBoolSignatureChange(SignatureType.IOMAP) Then
                ReturnValue = True
            End If
        End If

        Return ReturnValue

    End Function
    ''' <summary>
    ''' Logs the caller's member name whenever the flag is raised; an index outside the list is
    ''' logged as an error and reported as False.
    ''' </summary>
    Public Function SignatureHasChanged(ByVal SignatureType As SignatureType, <System.Runtime.CompilerServices.CallerMemberName> Optional memberName As String = "") As Boolean

        Try
            If CBool(m_listBoolSignatureChange(SignatureType)) Then
                Utilities.WriteLoggerFile("ControllerConfiguration", "SignatureHasChanged", 0, 0, "The Sig Of " + SignatureType.ToString() + String.Format(" Has Changed. Called by {0}.", memberName))
                Return True
            End If
        Catch ex As Exception
            Utilities.WriteErrorToFile("ControllerConfiguration", "SignatureHasChanged", 0, 0, ex.ToString())
        End Try
        Return False

    End Function
    Public Sub UpdateSignature(ByVal SignatureType As SignatureType, ByVal NewSignature As String)
        ' For system, program and IO map this sets the Signature of the configuration object, not
        ' m_listStringSignature; only the factory defaults action writes to the list.
        m_listObjSignatureUpdateFunc(SignatureType).Invoke(NewSignature)
    End Sub

    ''' <summary>
    ''' SignaturesList must hold at least four entries in the order system, program, IO map, factory
    ''' defaults. The per-check Boolean results are discarded, so callers read the outcome from the
    ''' flags or from SignatureChangeInfo.
    ''' </summary>
    Public Sub CheckAndUpdateAllSignatures(ByVal SignaturesList As List(Of String), Optional ByRef SignatureChangeInfo As String = "", Optional ByVal DoUpdate As Boolean = True)

        ' When the system signature changes, SignatureChangeInfo is overwritten rather than
        ' appended; the later checks append, so a changed system and IO map give "[HRADWARE] AND
        ' [IO MAP]".
        CheckAndUpdateSystemSignature(SignaturesList(0), SignatureChangeInfo, DoUpdate)
        CheckAndUpdateProgramSignature(SignaturesList(1), SignatureChangeInfo, DoUpdate)
        CheckAndUpdateIOMapSignature(SignaturesList(2), SignatureChangeInfo, DoUpdate)
        ' A literal is passed here, so a factory defaults change never appears in the caller's
        ' SignatureChangeInfo.
        CheckAndUpdateFactoryDefaultsSignature(SignaturesList(3), "", DoUpdate)

    End Sub

    Private Function CheckAndUpdateFactoryDefaultsSignature(ByVal factoryDefaultsSignature As String, Optional ByRef SignatureChangeInfo As String = "", Optional ByVal DoUpdate As Boolean = True) As Boolean
        ' Unlike the other three checks, a match here clears the change flag again, so this flag
        ' follows each comparison.
        If m_listStringSignature(SignatureType.FactoryDefaults) <> factoryDefaultsSignature Then
            ' With DoUpdate False, a mismatch is only reported: the stored signature and flag stay
            ' as they were, and the next check reports the same difference again.
            If DoUpdate Then
                m_listBoolSignatureChange(SignatureType.FactoryDefaults) = True
                m_listStringSignature(SignatureType.FactoryDefaults) = factoryDefaultsSignature
            End If
            Return True
        Else
            m_listBoolSignatureChange(SignatureType.FactoryDefaults) = False
        End If

        Return False

    End Function
    Private Function CheckAndUpdateSystemSignature(ByVal SystemSignature As String, Optional ByRef SignatureChangeInfo As String = "", Optional ByVal DoUpdate As Boolean = True) As Boolean

        Dim ReturnValue As Boolean
        ' A mismatch raises a flag that stays True until SaveSignature, even if a later check
        ' matches again.
        If m_listStringSignature(SignatureType.SYSTEM) <> SystemSignature Then
            Utilities.WriteLoggerFile("ControllerConfigurationManager", "CheckAndUpdateSystemSignature", 0, 0, String.Format("previous SYSTEM/HRADWARE Signature:{0}, New Signature: {1}", m_listStringSignature(SignatureType.SYSTEM), SystemSignature))
            If DoUpdate Then
                m_listBoolSignatureChange(SignatureType.SYSTEM) = True
                m_listStringSignature(SignatureType.SYSTEM) = SystemSignature
                SignatureChangeInfo = "[HRADWARE]"
            End If
            ReturnValue = True

        Else
            ReturnValue = False
        End If

        Return ReturnValue
    End Function

    Private Function CheckAndUpdateProgramSignature(ByVal ProgramSignature As String, Optional ByRef SignatureChangeInfo As String = "", Optional ByVal DoUpdate As Boolean = True) As Boolean

        Dim ReturnValue As Boolean
        If m_listStringSignature(SignatureType.PROGRAM) <> ProgramSignature Then
            Utilities.WriteLoggerFile("ControllerConfigurationManager", "CheckAndUpdateSystemSignature", 0, 0, String.Format("previous [INSTALL/PROGRAM Signature:{0}, New Signature: {1}", m_listStringSignature(SignatureType.PROGRAM), ProgramSignature))
            ' Adds the separator before recording, so it also appears when DoUpdate is False and
            ' no label follows.
            If SignatureChangeInfo <> "" Then
                SignatureChangeInfo += " AND "
            End If
            If DoUpdate Then
                m_listBoolSignatureChange(SignatureType.PROGRAM) = True
                SignatureChangeInfo += "[INSTALL/PROGRAM]"
                m_listStringSignature(SignatureType.PROGRAM) = ProgramSignature
            End If
            ReturnValue = True

        Else
            ReturnValue = False
        End If

        Return ReturnValue
    End Function
    Private Function CheckAndUpdateIOMapSignature(ByVal IOMapSignature As String, Optional ByRef SignatureChangeInfo As String = "", Optional ByVal DoUpdate As Boolean = True) As Boolean

        Dim ReturnValue As Boolean
        If m_listStringSignature(SignatureType.IOMAP) <> IOMapSignature Then
            Utilities.WriteLoggerFile("ControllerConfigurationManager", "CheckAndUpdateSystemSignature", 0, 0, String.Format("previous IO MAP Signature:{0}, New Signature: {1}", m_listStringSignature(SignatureType.IOMAP), IOMapSignature))
            ' Same separator handling as the program check, so the labels come out in the order
            ' hardware, program, IO map.
            If SignatureChangeInfo <> "" Then
                SignatureChangeInfo += " AND "
            End If
            If DoUpdate Then
                m_listBoolSignatureChange(SignatureType.IOMAP) = True

                SignatureChangeInfo += "[IO MAP]"
                m_listStringSignature(SignatureType.IOMAP) = IOMapSignature
            End If
            ReturnValue = True

        Else
            ReturnValue = False
        End If

        Return ReturnValue

    End Function
    ''' <summary>
    ''' Expected order: signatures checked, new data read, then this call, then SaveSignature,
    ''' because this method leaves the change flag untouched.
    ''' </summary>
    Public Sub UpdateConfiguration(ByVal ConfigType As ConfigurationType, ByVal NewConfiguration As Object)
        Try
            ' Copies into the configuration object the signature held in the slot whose number
            ' equals ConfigType's value.
            m_listObjConfiguration(ConfigType).Signature = m_listStringSignature(ConfigType)
            ' If the object's update throws, the error is logged and the cached data below is not
            ' replaced, but the signature assigned above has already been written.
            m_listObjConfigurationUpdateFunc(ConfigType).Invoke(NewConfiguration)
            m_listObjConfigurationData(ConfigType) = NewConfiguration


        Catch ex As Exception
            Utilities.WriteErrorToFile("ControllerConfigurationManager", "UpdateConfiguration", 0, 0, "Failed To Update Configuration Due To:" + vbCrLf + ex.ToString)

        End Try
    End Sub

    Public Function GetConfiguration(ByVal ConfigType As ConfigurationType) As Object
        ' Returns Nothing for a configuration changed at load and not yet updated, and for a slot
        ' with no configuration.
        Return m_listObjConfigurationData(ConfigType)
    End Function

    Public Sub SaveSignature(ByVal SignatureType As SignatureType)
        ' This is the only path that lowers the system, program and IO map flags once the caller
        ' has stored the new configuration.
        m_listBoolSignatureChange(SignatureType) = False
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ' Only the six internal lists are handed to Utilities.DisposeObject; the three
                ' configuration objects are not passed.
                Utilities.DisposeObject(m_listBoolSignatureChange)
                Utilities.DisposeObject(m_listObjSignatureUpdateFunc)
                Utilities.DisposeObject(m_listObjConfigurationUpdateFunc)
                Utilities.DisposeObject(m_listObjConfigurationData)
                Utilities.DisposeObject(m_listObjConfiguration)
                Utilities.DisposeObject(m_listStringSignature)

            End If
        End If
        ' Set even when called with disposing False, so a later Dispose(True) will skip the
        ' cleanup.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do Not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        ' Tells the runtime that no finalizer call is needed after explicit disposal.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
