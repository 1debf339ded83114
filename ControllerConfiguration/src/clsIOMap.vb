' Wraps a controller's IO map configuration and answers channel and device count queries from it.
' The constructor names the file "IOMap_" plus signature plus suffix, calls Load, and adopts the
' loaded map only when SignatureChanged is False. ParseConfigData tallies input and output devices
' per IO type into a dictionary that TotalSensors reads, so it must run after every map
' replacement. UpdateConfiguration swaps in a new map, recounts and saves it under the current
' signature.
Imports DalnoMex
Imports System.Math

Friend Class clsIOMap
    Inherits clsConfiguration
    Implements IDisposable

    ''' <summary>
    ''' Working map for every query; it keeps this empty IOMap when the constructor finds the
    ''' signature changed.
    ''' </summary>
    Private m_ObjIOMap As New IOMap
    Private m_objDevcieAttribute As DeviceConfigData
    ''' <summary>
    ''' Device counts keyed by IO type, rebuilt by ParseConfigData; a type with no devices has no
    ''' key.
    ''' </summary>
    Private m_listIntTotalDevices As New Dictionary(Of DeviceIOType, Short)

    Sub New(ConfigFolder As String, FarmName As String, HouseInfo As ControllerInfo, Signature As String)
        MyBase.New(ConfigFolder, FarmName, HouseInfo, Signature)

        Me.m_strConfigFileNamePrefix = "IOMap_"
        Me.m_strConfigFileName = Me.m_strConfigFileNamePrefix & Signature & Me.CONFIG_FILE_NAME_SUFFIX

        Me.m_objConfig = New IOMap

        Me.Load()

        If Me.SignatureChanged = False Then
            ' Until this assignment m_ObjIOMap is the empty initializer map, so skipping it leaves
            ' all queries answering from an empty map.
            Me.m_ObjIOMap = Me.m_objConfig
            Me.ParseConfigData()
        End If
    End Sub

    ''' <param name="CardKind"></param>
    Default Friend ReadOnly Property FirstChannelAbsNumber(CardKind As CARD_KIND) As Short
        Get
            ' Min throws when no output device has this card kind, matching LastChannelAbsNumber.
            Return (From m_objDevcieAttribute As DeviceConfigData In Me.m_ObjIOMap.OutputDevicesMap Where m_objDevcieAttribute.CardKind = CardKind Select m_objDevcieAttribute.AbsChannel).Min
        End Get
    End Property

    ''' <summary>
    ''' The highest absolute channel of the output devices of this card kind; Max throws when none has it.
    ''' </summary>
    Friend ReadOnly Property LastChannelAbsNumber(CardKind As CARD_KIND) As Short
        Get
            Return (From m_objDevcieAttribute As DeviceConfigData In Me.m_ObjIOMap.OutputDevicesMap Where m_objDevcieAttribute.CardKind = CardKind Select m_objDevcieAttribute.AbsChannel).Max
        End Get
    End Property

    Friend ReadOnly Property TotalRelays As Short
        Get
            ' Counts every output device, analog outputs included, not only relays.
            Return Me.m_ObjIOMap.OutputDevicesMap.Count
        End Get
    End Property
    Friend ReadOnly Property TotalAnalogOutput As Short
        Get
            Return (From m_objDevcieAttribute As DeviceConfigData In Me.m_ObjIOMap.OutputDevicesMap Where m_objDevcieAttribute.CardKind = CARD_KIND.ANALOG_OUTPUT).Count()
        End Get
    End Property

    Friend ReadOnly Property RelayNormalyCloseValue(RelayNumber As Short) As Byte
        Get
            Dim objDevice As DeviceConfigData = (From m_objDevcieAttribute As DeviceConfigData In Me.m_ObjIOMap.OutputDevicesMap Where m_objDevcieAttribute.AbsChannel = RelayNumber).FirstOrDefault()
            ' Returns 0 when no output device has this absolute channel.
            If IsNothing(objDevice) Then Return 0 Else Return objDevice.NormalyClose
        End Get
    End Property

    Friend ReadOnly Property AnalogOutMinVoltValue(ChannelNumber As Short) As Single
        Get
            ' Matches on both card kind and channel, so a relay on the same channel number is
            ' ignored and yields 0.
            Dim Channel As DeviceConfigData = (From m_objDevcieAttribute As DeviceConfigData In Me.m_ObjIOMap.OutputDevicesMap Where m_objDevcieAttribute.CardKind = CARD_KIND.ANALOG_OUTPUT And m_objDevcieAttribute.AbsChannel = ChannelNumber).FirstOrDefault()
            If IsNothing(Channel) Then Return 0 Else Return Channel.MinimumVolt_Out
        End Get
    End Property

    Friend ReadOnly Property AnalogOutMaxVoltValue(ChannelNumber As Short) As Single
        Get
            Dim Channel As DeviceConfigData = (From m_objDevcieAttribute As DeviceConfigData In Me.m_ObjIOMap.OutputDevicesMap Where m_objDevcieAttribute.CardKind = CARD_KIND.ANALOG_OUTPUT And m_objDevcieAttribute.AbsChannel = ChannelNumber).FirstOrDefault()
            If Channel.CardKind = CARD_KIND.NONE_CARD Then Return 0 Else Return Channel.MaximumVolt_Out
        End Get
    End Property

    Friend ReadOnly Property TotalSensors(SensorType As SensorsTypes) As Short
        Get
            ' Relies on the SensorsTypes ordering: values below AnalogInput_LeakDetection read the
            ' analog input count, values below Flow_Pulse the digital input count, and the rest
            ' the virtual count. The dictionary indexer throws KeyNotFoundException when that IO
            ' type was never counted.
            If SensorType < SensorsTypes.AnalogInput_LeakDetection Then
                Return Me.m_listIntTotalDevices(DeviceIOType.AINPUT)
            ElseIf SensorType < SensorsTypes.Flow_Pulse Then
                Return Me.m_listIntTotalDevices(DeviceIOType.DINPUT)
            Else
                Return Me.m_listIntTotalDevices(DeviceIOType.Virtual)
            End If
        End Get
    End Property

    Friend Overrides Sub ParseConfigData()
        ' Cleared first so that repeated calls recount from zero rather than adding to earlier
        ' totals.
        Me.m_listIntTotalDevices.Clear()

        Dim I As Integer
        For I = 0 To Me.m_ObjIOMap.InoutDevicesMap.Count - 1
            With m_objDevcieAttribute
                Try
                    m_objDevcieAttribute = Me.m_ObjIOMap.InoutDevicesMap(I)
                    ' The first device of a type adds the key at 0, and the next line raises it to
                    ' 1.
                    If Not Me.m_listIntTotalDevices.ContainsKey(m_objDevcieAttribute.DeviceID.IOType) Then Me.m_listIntTotalDevices.Add(m_objDevcieAttribute.DeviceID.IOType, 0)
                    Me.m_listIntTotalDevices(m_objDevcieAttribute.DeviceID.IOType) += 1
                Catch ex As Exception

                End Try
            End With
        Next

        ' Output devices add to the same per-type totals as the inputs, so an IO type present in
        ' both lists is counted once per device across both.
        For I = 0 To Me.m_ObjIOMap.OutputDevicesMap.Count - 1
            With m_objDevcieAttribute
                ' A device that throws while being read is skipped and left out of the totals; the
                ' loop continues.
                Try
                    m_objDevcieAttribute = Me.m_ObjIOMap.OutputDevicesMap(I)
                    If Not Me.m_listIntTotalDevices.ContainsKey(m_objDevcieAttribute.DeviceID.IOType) Then Me.m_listIntTotalDevices.Add(m_objDevcieAttribute.DeviceID.IOType, 0)
                    Me.m_listIntTotalDevices(m_objDevcieAttribute.DeviceID.IOType) += 1
                Catch ex As Exception

                End Try
            End With
        Next

    End Sub
    Public Overrides Sub UpdateConfiguration(NewConfiguration As Object)
        ' Both fields end up referring to the same object, so the saved configuration and the
        ' queried map stay identical.
        Me.m_ObjIOMap = NewConfiguration
        Me.m_objConfig = NewConfiguration
        Me.ParseConfigData()

        ' Rebuilt from the current Signature so Save writes under the present signature rather
        ' than the one given at construction.
        Me.m_strConfigFileName = Me.m_strConfigFileNamePrefix & Me.Signature & Me.CONFIG_FILE_NAME_SUFFIX
        Me.Save()
    End Sub

#Region "IDisposable Support"
    Private disposedValue As Boolean ' To detect redundant calls

    ' IDisposable
    Protected Overridable Sub Dispose(disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                Utilities.DisposeObject(Me.m_ObjIOMap)
                Utilities.DisposeObject(Me.m_objDevcieAttribute)
                Utilities.DisposeObject(Me.m_listIntTotalDevices)
            End If
        End If
        ' Set even on a repeated call, so disposal runs at most once.
        Me.disposedValue = True
    End Sub

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(disposing As Boolean) above.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region

End Class
