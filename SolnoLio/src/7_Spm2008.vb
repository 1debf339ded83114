' Holds the settings of a smart controller table, such as the set temperature, pressures, relay
' counts per type, analog output functions and the extended-relay map, and exposes them through
' properties for other code to read and fill. Its data-transfer overrides do nothing, so this
' class only carries state. The second class is a platinum table for the warnings reminder. Its
' InitializeTable sizes conv_buf from the table data size. Its CopyData then converts one element
' of that buffer in the requested direction, so InitializeTable must run before CopyData.
Imports DalnoMex

Public Class cSmartTable
    Inherits cTable


#Region "Classes"
    ''' <summary>
    ''' Pairs a device group byte and a device number with its IO type, so one value names a single
    ''' physical device.
    ''' </summary>
    Public Structure SmartDevice
        Dim GroupID As Byte
        Dim DeviceNumber As Short
        Dim IOType As DeviceIOType
    End Structure

    ''' <summary>
    ''' The analog output functions under the names the settings tables test them by.
    ''' </summary>
    Public NotInheritable Class eAnalog
        Public Const eVar_Heat As Analog_Outputs = Analog_Outputs.Heat_Temp_Inputs_Driven_Multi_Step
        Public Const eFan As Analog_Outputs = Analog_Outputs.Fan_Driven_Multi_Step_Temp_Diff
    End Class

    ''' <summary>
    ''' The extended relays (keys of Devices) under the names the settings tables test them by;
    ''' the seven on/off fans are the regular fans 3 to 9.
    ''' </summary>
    Public NotInheritable Class eSX
        Public Const Floor_Heat As SmartExtendedRelay = SmartExtendedRelay.Floor_Heat_Sable
        Public Const Room_Heat As SmartExtendedRelay = SmartExtendedRelay.Room_Heat
        Public Const MV_Fans As SmartExtendedRelay = SmartExtendedRelay.Mech_Vent_1_in_more_Fans
        Public Const MV_Fans2 As SmartExtendedRelay = SmartExtendedRelay.Mech_Vent_2_in_more_Fans
        Public Const VentFanOnOff As SmartExtendedRelay = SmartExtendedRelay.Regular_Fan_3
        Public Const MoveFanOnOff As SmartExtendedRelay = SmartExtendedRelay.Regular_Fan_4
        Public Const FlowIOFanOnOff As SmartExtendedRelay = SmartExtendedRelay.Regular_Fan_5
        Public Const PadsFanOnOff As SmartExtendedRelay = SmartExtendedRelay.Regular_Fan_6
        Public Const ColosFanOnOff As SmartExtendedRelay = SmartExtendedRelay.Regular_Fan_7
        Public Const NebulaFanOnOff As SmartExtendedRelay = SmartExtendedRelay.Regular_Fan_8
        Public Const CirculationFanOnOff As SmartExtendedRelay = SmartExtendedRelay.Regular_Fan_9
        Public Const Cooling As SmartExtendedRelay = SmartExtendedRelay.Air_Conditioning
        ''' <summary>
        ''' Only the first curtain control is named here, so code that tests Winchs sees no other
        ''' curtain.
        ''' </summary>
        Public Const Winchs As SmartExtendedRelay = SmartExtendedRelay.CurtainControl_No1
    End Class

#End Region
#Region "TableCells"

    Protected m_intSetTemperature As Short
    Protected m_snlZeroPressure As Single
    Protected m_snlTargetPressure As Single
    ''' <summary>
    ''' Starts as an empty list rather than Nothing, so callers can add sensors at once.
    ''' </summary>
    Protected m_intArrayTemperatureSensors As New List(Of Short)

    ''' <summary>
    ''' These three arrays have no size when declared and stay Nothing until assigned, so indexing
    ''' them first throws.
    ''' </summary>
    Protected m_snlArrayFeedInventory() As Single
    Protected m_enumArrayRelayStatus() As RelayStatus
    Protected m_arrayAnalogOutputs() As Object

    Protected _NofAnalogInputCards As Integer
    Public Delegate Function GetRelayLanguageStringDelegate(RelayCode As Integer) As String
    ''' <summary>
    ''' Starts as Nothing, so it must be assigned before anything calls it to turn a relay code into
    ''' text.
    ''' </summary>
    Protected _SetRelayLanguageGetStringFunction As GetRelayLanguageStringDelegate
    Protected m_enumSmartType As SmartType
    Protected m_enumSmartCurve As Smart_Curve
    Protected SmartVentMode As SmartVentMode
    Protected Temp3Function As TemperatureSensor3Function
    Protected AllowNatural As YES_NO
    Protected m_enumEmptyHouse As YES_NO
    Protected IsHumEnable As YES_NO
    ''' <summary>
    ''' Created with New, so the getter never returns Nothing unless the setter is given Nothing.
    ''' </summary>
    Protected m_listIntNOFRelayForType As New SortedList(Of SmartType, Short)
    Protected m_listEnumAnalogOutputsFunctions As New List(Of Analog_Outputs)
    Protected m_listEnumDeviceId As New List(Of DevicesGroups)
    Protected m_listEnumDeviceNumber As New List(Of Short)
    ''' <summary>
    ''' Being a SortedList, it iterates devices in ascending SmartExtendedRelay order. Adding a key
    ''' twice throws, while assigning through the indexer overwrites the count.
    ''' </summary>
    Protected m_listDevices As New SortedList(Of SmartExtendedRelay, Short)

    Protected m_objDeviceManager As DeviceManager.clsIOTypeManager
    Protected m_enumVarFanBy As VAR_FAN_BY

#End Region

#Region " Properties and Methods "

    Public Property DeviceManager() As DeviceManager.clsIOTypeManager
        Get
            Return m_objDeviceManager
        End Get
        Set(ByVal Value As DeviceManager.clsIOTypeManager)
            m_objDeviceManager = Value
        End Set
    End Property
    Public Property VarFanBy As VAR_FAN_BY
        Get
            Return m_enumVarFanBy
        End Get
        Set(value As VAR_FAN_BY)
            m_enumVarFanBy = value
        End Set
    End Property


    Public Property SmartCurve As Smart_Curve
        Get
            Return m_enumSmartCurve
        End Get
        Set(ByVal value As Smart_Curve)
            m_enumSmartCurve = value
        End Set
    End Property
    Protected m_BoolRecieveOnceRefresh As Boolean
    Public Property RecieveOnceRefresh As Boolean
        Get
            Return m_BoolRecieveOnceRefresh
        End Get
        Set
            m_BoolRecieveOnceRefresh = Value
        End Set
    End Property
    Public Property Vent_Mode() As SmartVentMode
        Get
            ' The backing field carries the same name as its type SmartVentMode, so inside this
            ' class the name refers to the field.
            Return SmartVentMode
        End Get
        Set(ByVal Value As SmartVentMode)
            SmartVentMode = Value
        End Set
    End Property

    Public Overrides Property SmartType() As SmartType
        Get
            Return m_enumSmartType
        End Get
        Set(ByVal Value As SmartType)
            m_enumSmartType = Value
        End Set
    End Property
    Public Property TemperatureSensor3Function() As TemperatureSensor3Function
        Get
            Return Temp3Function
        End Get
        Set(ByVal Value As TemperatureSensor3Function)
            Temp3Function = Value
        End Set
    End Property

    Public Property Allow_Natural() As YES_NO
        Get
            Return AllowNatural
        End Get
        Set(ByVal Value As YES_NO)
            AllowNatural = Value
        End Set
    End Property
    Public Property EmptyHouse() As YES_NO
        Get
            Return m_enumEmptyHouse
        End Get
        Set
            m_enumEmptyHouse = Value
        End Set
    End Property

    Public Property Is_HumEnable() As YES_NO
        Get
            Return IsHumEnable
        End Get
        Set(ByVal Value As YES_NO)
            IsHumEnable = Value
        End Set
    End Property

    Public Property NOFRelayForType() As SortedList(Of SmartType, Short)
        Get
            Return m_listIntNOFRelayForType
        End Get
        Set(ByVal Value As SortedList(Of SmartType, Short))
            ' Unlike the list setters below, this replaces the reference, so a list a caller
            ' fetched earlier no longer belongs to the table.
            m_listIntNOFRelayForType = Value
        End Set
    End Property

    Public Property AnalogOutputsFunctions() As List(Of Analog_Outputs)
        Get
            Return m_listEnumAnalogOutputsFunctions
        End Get
        Set(ByVal Value As List(Of Analog_Outputs))
            ' Copies into the existing list, so references taken from the getter stay live and see
            ' the new contents. Passing Nothing throws at ToArray after the list has already been
            ' cleared.
            m_listEnumAnalogOutputsFunctions.Clear()
            m_listEnumAnalogOutputsFunctions.AddRange(Value.ToArray())
        End Set
    End Property


    Public Property SmartDeviceId() As List(Of DevicesGroups)
        Get
            Return m_listEnumDeviceId
        End Get
        Set(ByVal Value As List(Of DevicesGroups))
            m_listEnumDeviceId.Clear()
            m_listEnumDeviceId.AddRange(Value.ToArray())
        End Set
    End Property
    Public Property Devices() As SortedList(Of SmartExtendedRelay, Short)
        Get
            Return m_listDevices
        End Get
        Set(ByVal Value As SortedList(Of SmartExtendedRelay, Short))
            ' Replaces the whole map, so an old reference held elsewhere keeps the old entries.
            m_listDevices = Value
        End Set
    End Property

    Public Property SmartDeviceNum() As List(Of Short)
        Get
            Return m_listEnumDeviceNumber
        End Get
        Set(ByVal Value As List(Of Short))
            m_listEnumDeviceNumber.Clear()
            m_listEnumDeviceNumber.AddRange(Value.ToArray())
        End Set
    End Property

    ''' <summary>
    ''' These overrides are empty, so copying, sizing and grid conversion on this class leave every
    ''' field unchanged.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As DalnoMex.Lang)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    End Sub

    ''' <summary>
    ''' Empty by default; a derived class overrides it to copy a given length of data in either
    ''' direction.
    ''' </summary>
    Public Overridable Sub Collect_CopyData(ByVal length As Integer, ByVal data_direction As DataDirection)

    End Sub

#End Region

End Class
Public Class WarningReminder
    Inherits cPlatinumTable

    Dim WarninngFlag As Byte

    ''' <summary>
    ''' The command ID is set after MyBase.New returns, so the base constructor still sees the
    ''' earlier value.
    ''' </summary>
    Sub New()
        MyBase.New()
        m_intTableCommandID = &H13F 'PCBT__TABLE_COMMAND__WARNINGS_REMINDER
    End Sub
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' ReDim takes an upper bound rather than a count, so a total data size of 10 gives indices
        ' 0 to 10, which is 11 bytes. Because it runs after MyBase.InitializeTable, the size the
        ' base computed is used.
        ReDim conv_buf(m_intTotalTableDataSize)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)


        ' Works only on the conv_buf allocated by InitializeTable, passing offset 1, the direction
        ' and 1 to ElementConverterA.
        Utilities.ElementConverterA(conv_buf, 1, data_direction, 1)

    End Sub

End Class
