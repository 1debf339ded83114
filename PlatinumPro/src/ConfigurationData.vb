Imports DalnoMex
Imports SolnoLio

''' <summary>
''' Base for the configuration tables. Each subclass fills only its own list, so GetConfiguration
''' returns Nothing for the kinds it leaves unset.
''' </summary>
Public Class ConfigurationData
    Inherits cEmptyTable

    Public Enum ConfigurationType
        System
        Output
        Input
        GroupDefinition
        ' Names that the engine (ValbeTix) asks for: an alias stands for the member it means.
        OutputDeviceMap = Output
        InoutDeviceMap = Input
        DevicesGroup = GroupDefinition
        SystemConfig = System
        InoutDevicesGroup = GroupDefinition
    End Enum

    Protected m_intTotalElements As Short
    Public Overrides Property TableSize As Integer
        Get
            Return m_intTotalTableDataSize
        End Get
        Set(value As Integer)
            m_intTotalTableDataSize = value
            If m_intRecordSize > 0 Then
                ' "\" discards any partial trailing record, so only whole records are
                ' counted. For example, 40 \ 4 gives 10 and 10 \ 4 gives 2. A record
                ' size of zero leaves the count unchanged.
                m_intTotalElements = value \ m_intRecordSize
            End If
        End Set
    End Property
    Public ReadOnly Property TotalElements As Integer
        Get
            Return m_intTotalElements
        End Get
    End Property
    Protected m_listObjSystemConfigData As CardsConfigData
    Protected m_listObjOutputConfigData As List(Of DeviceConfigData)
    Protected m_listObjInputConfigData As List(Of DeviceConfigData)
    Protected m_listDeviceGroupDefinition As List(Of DeviceGroupDefinition)
    Public Sub New()
        MyBase.New()
        m_enumTableVersion = TableVersion.Version_1
    End Sub

    Public Overridable Function GetConfiguration(ConfigurationType As ConfigurationType) As Object
        Select Case ConfigurationType
            Case ConfigurationType.System
                Return m_listObjSystemConfigData
            Case ConfigurationType.Output
                Return m_listObjOutputConfigData
            Case ConfigurationType.Input
                Return m_listObjInputConfigData
            Case ConfigurationType.GroupDefinition
                Return m_listDeviceGroupDefinition
        End Select
        ' Reached only for a type the Select does not list.
        Return Nothing
    End Function
End Class
