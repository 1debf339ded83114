''' <summary>
''' One device slot of a group. Its ID packs the group ID, the zero-based device number and the IO
''' type into a DeviceID; it is connected while it holds card data.
''' </summary>
Public Class cDevice
    Private m_objDeviceID As DeviceID
    Private m_objConfigData As DeviceConfigData
    Private m_enumConnectStatus As ConnectStatus

    Public Sub New(GroupID As Int16, Num As Int16)
        Me.New(GroupID, Num, DeviceIOType.None)
    End Sub
    Public Sub New(GroupID As Int16, Num As Int16, IOType As DeviceIOType)
        m_objDeviceID.GroupID = CByte(GroupID)
        m_objDeviceID.DeviceNumber = Num - 1
        m_objDeviceID.IOType = IOType
    End Sub

    ''' <summary>
    ''' Reads one part of a device ID. GroupTypeOfIO gives the index of the group list: output for
    ''' relay, analog-output, OUTPUT and VIRTUAL devices, input for the rest.
    ''' </summary>
    Public Shared Function ParseDeviceID(ID As Int64, Part As DeviceIDParts) As Integer
        Dim objID As DeviceID
        objID.DeviceID = BitConverter.ToInt32(BitConverter.GetBytes(ID), 0)
        Select Case Part
            Case DeviceIDParts.GroupID
                Return objID.GroupID
            Case DeviceIDParts.GroupIOType
                Return objID.IOType
            Case DeviceIDParts.GroupTypeOfIO
                Select Case objID.IOType
                    Case DeviceIOType.Relay, DeviceIOType.AnalogOutput, DeviceIOType.OUTPUT, DeviceIOType.VIRTUAL
                        Return TypeOfIO.Output
                    Case Else
                        Return TypeOfIO.Input
                End Select
            Case Else
                Return objID.DeviceNumber
        End Select
    End Function

    ''' <summary>One-based number of the slot in its group.</summary>
    Public ReadOnly Property DeviceNumber As Int16
        Get
            Return m_objDeviceID.DeviceNumber + 1
        End Get
    End Property
    Public ReadOnly Property GroupID As Int16
        Get
            Return m_objDeviceID.GroupID
        End Get
    End Property
    Public ReadOnly Property ID As Int32
        Get
            Return m_objDeviceID.DeviceID
        End Get
    End Property
    Public ReadOnly Property DeviceID As DeviceID
        Get
            Return m_objDeviceID
        End Get
    End Property
    Public Property DeviceIOType As DeviceIOType
        Get
            Return m_objDeviceID.IOType
        End Get
        Set(value As DeviceIOType)
            m_objDeviceID.IOType = value
        End Set
    End Property

    ''' <summary>
    ''' Card data of the device. Empty card data (as a disconnect sets) leaves it not connected.
    ''' </summary>
    Public Property ConfigData As DeviceConfigData
        Get
            Return m_objConfigData
        End Get
        Set(value As DeviceConfigData)
            m_objConfigData = value
            m_enumConnectStatus = If(value.Equals(New DeviceConfigData), ConnectStatus.NotConnect, ConnectStatus.Connect)
        End Set
    End Property
    Public ReadOnly Property ConnectStatus As ConnectStatus
        Get
            Return m_enumConnectStatus
        End Get
    End Property
    Public ReadOnly Property DeviceCardKind As CARD_KIND
        Get
            Return m_objConfigData.CardKind
        End Get
    End Property
    Public ReadOnly Property DeviceChannel As Int16
        Get
            Return m_objConfigData.AbsChannel
        End Get
    End Property
    Public Property DeviceGroupKeyName As String
End Class
