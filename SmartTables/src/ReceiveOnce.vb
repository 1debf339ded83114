' Holds one controller block describing the smart ventilation setup: ten relay device slots, a
' device count per group, four analog output functions and nine single-byte settings. CopyData
' moves the block between conv_buf and the private structReceiveOnce in a fixed field order. On a
' read, CopyData then calls ParseReceiveOnceData, which copies settings into inherited fields and
' rebuilds the analog output list and the m_listDevices map. InitializeTable must run before
' CopyData or any struct-backed property, because it creates the struct. Most properties return
' raw struct bytes cast to enums.
Imports SolnoLio
Imports DalnoMex

Public Class ReceiveOnce
    Inherits cSmartTable

#Region "Properties Region"
    ''' <summary>
    ''' Refreshed from the received SmartType byte on each read, while the SmartType property reads
    ''' the struct directly.
    ''' </summary>
    Protected m_enumSmartType As SmartType
    Protected m_enumOriginalSmartType As SmartType
    Public Property ControllerVersionMinor As Integer = 0

    ''' <summary>
    ''' Stays Nothing until InitializeTable creates it, so CopyData, ParseReceiveOnceData and every
    ''' property reading it fail before that call.
    ''' </summary>
    Private m_structReceiveOnce As structReceiveOnce ' The Local variable from the former cFourteeny data structure 'ControllerData'
    ''' <summary>
    ''' Holds one entry per DevicesGroups value, all zero; nothing in this class changes them
    ''' afterwards.
    ''' </summary>
    Private m_intDevicesGroupIOType As New List(Of enumIOType)  ' Display IO type for DevicesGroups

    Private m_LocalAnalogOutputsFunctions As New List(Of Analog_Outputs)

#End Region

#Region "Constructor"
    Public Sub New()
        MyBase.New()
        ' Command ID 12 selects this block on the controller.
        m_intTableCommandID = 12

        'Initiate The Local Io Type List
        For Each one As Byte In [Enum].GetValues(GetType(DevicesGroups))
            ' Each enum value is converted to Byte only to drive the loop; the entry added is
            ' always 0 cast to enumIOType.
            m_intDevicesGroupIOType.Add(0)
        Next

        'Now fill up the NOF relays a device will need according to it's smart type.
        m_listIntNOFRelayForType.Add(SmartType.SMART_TWO_STEP, 4)
        m_listIntNOFRelayForType.Add(SmartType.SMART_TWO_STEP_FREEZE, 4)
        ' Each freeze variant needs the same relay count as its plain type: two-step 4, bin 6, bin
        ' front 8, modulu 10.
        m_listIntNOFRelayForType.Add(SmartType.SMART_TWO_STEP_BIN, 6)
        m_listIntNOFRelayForType.Add(SmartType.SMART_TWO_STEP_BIN_FREEZE, 6)
        m_listIntNOFRelayForType.Add(SmartType.SMART_TWO_STEP_BIN_FRONT, 8)
        m_listIntNOFRelayForType.Add(SmartType.SMART_TWO_STEP_BIN_FRONT_FREEZE, 8)
        m_listIntNOFRelayForType.Add(SmartType.SMART_MODULU, 10)
        m_listIntNOFRelayForType.Add(SmartType.SMART_MODULU_FREEZE, 10)
    End Sub
#End Region 'Constructor

#Region "Smart Table Properties"

    Public ReadOnly Property TempUnitSetup As TempUnits
        Get
            Return m_structReceiveOnce.Temp_Unit
        End Get
    End Property

    Public ReadOnly Property TotalDevicesInGroup As List(Of Integer)
        Get
            ' A new list is returned, so a caller editing it never changes the struct array.
            Return New List(Of Integer)(m_structReceiveOnce.TotalDevicesInGroup)
        End Get
    End Property

    Public ReadOnly Property DevicesGroupIOType As List(Of enumIOType)
        Get
            Return New List(Of enumIOType)(m_intDevicesGroupIOType)
        End Get
    End Property

    Public ReadOnly Property RelaysDevicesID As List(Of Integer)
        Get
            ' Only each slot's GroupID is exposed, including empty slots whose GroupID is 0;
            ' device numbers and IO types are left out.
            Return New List(Of Integer)(m_structReceiveOnce.RelaysDevicesID.Select(Function(d) CInt(d.GroupID)))
        End Get
    End Property

    Public ReadOnly Property AllowNatural As Byte
        Get
            Return m_structReceiveOnce.AllowNatural
        End Get
    End Property

    Public ReadOnly Property EmptyHouse As Byte
        Get
            Return m_structReceiveOnce.EmptyHouse
        End Get
    End Property

    Public ReadOnly Property VentMode As SmartVentMode
        Get
            ' CType does no range check, so an unknown byte yields an enum value with no named
            ' member.
            Return CType(m_structReceiveOnce.VentMode, SmartVentMode)
        End Get
    End Property

    Public ReadOnly Property SmartCurve As Smart_Curve
        Get
            Return CType(m_structReceiveOnce.SmartCurve, Smart_Curve)
        End Get
    End Property
    Public ReadOnly Property SmartType As SmartType
        Get
            Return CType(m_structReceiveOnce.SmartType, SmartType)
        End Get
    End Property

    Public ReadOnly Property VarFanBy As VAR_FAN_BY
        Get
            Return CType(m_structReceiveOnce.Var_Fan_By, VAR_FAN_BY)
        End Get
    End Property

    Public ReadOnly Property SmartDeviceId As List(Of DevicesGroups)
        Get
            ' Returns the inherited list itself, not a copy, so caller edits reach the table.
            Return m_listEnumDeviceId
        End Get
    End Property

    Public ReadOnly Property SmartDeviceNum As List(Of Short)
        Get
            Return m_listEnumDeviceNumber
        End Get
    End Property

#End Region

#Region "Methods"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Must precede creating the struct, because structReceiveOnce sizes TotalDevicesInGroup
        ' from this value: 12 gives indexes 0 to 11.
        TOTAL_DEVICES_GROUPS = 12

        m_structReceiveOnce = New structReceiveOnce
    End Sub

    ''' <summary>
    ''' Converts the block field by field in the order structReceiveOnce declares them, one index
    ''' running through all of them; a read then rebuilds the lists through ParseReceiveOnceData.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Integer = 1
        Dim io_type As Byte
        ' The order of these calls is the block layout: per slot GroupID, DeviceNumber and IO
        ' type, then the group counts, then the analog functions, then the single bytes. Moving
        ' any line shifts every later field.
        For i As Integer = 0 To m_structReceiveOnce.RelaysDevicesID.Length - 1
            ElementConverter(conv_buf, m_structReceiveOnce.RelaysDevicesID(i).GroupID, data_direction, index, MyBase.IsBigEndian)
            ElementConverter(conv_buf, m_structReceiveOnce.RelaysDevicesID(i).DeviceNumber, data_direction, index, MyBase.IsBigEndian)
            ' The converter sizes a value by its type, so the IO type enum goes through its Byte.
            io_type = m_structReceiveOnce.RelaysDevicesID(i).IOType
            ElementConverter(conv_buf, io_type, data_direction, index, MyBase.IsBigEndian)
            ' On a read this stores the received byte; on a transmit it puts back the unchanged
            ' value.
            m_structReceiveOnce.RelaysDevicesID(i).IOType = io_type
        Next
        For i As Integer = 0 To m_structReceiveOnce.TotalDevicesInGroup.Length - 1
            ElementConverter(conv_buf, m_structReceiveOnce.TotalDevicesInGroup(i), data_direction, index, MyBase.IsBigEndian)
        Next
        For i As Integer = 0 To m_structReceiveOnce.AnalogOutputFunction.Length - 1
            ElementConverter(conv_buf, m_structReceiveOnce.AnalogOutputFunction(i), data_direction, index, MyBase.IsBigEndian)
        Next
        ' The nine single-byte settings follow in struct order; IsHumEnable is converted but never
        ' parsed or exposed here.
        ElementConverter(conv_buf, m_structReceiveOnce.SmartType, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structReceiveOnce.SmartCurve, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structReceiveOnce.VentMode, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structReceiveOnce.TemperatureSensor3Functionality, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structReceiveOnce.AllowNatural, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structReceiveOnce.EmptyHouse, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structReceiveOnce.IsHumEnable, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structReceiveOnce.Temp_Unit, data_direction, index, MyBase.IsBigEndian)
        ElementConverter(conv_buf, m_structReceiveOnce.Var_Fan_By, data_direction, index, MyBase.IsBigEndian)

        ' Only reads rebuild the lists, so after a transmit they still show the last received
        ' data.
        If data_direction = DataDirection.DATA_TO_PC Then ParseReceiveOnceData()
    End Sub

    Private Sub ParseReceiveOnceData()
        ' VentMode and AllowNatural are not copied to fields and stay available only through their
        ' properties.
        m_enumSmartType = m_structReceiveOnce.SmartType

        m_enumSmartCurve = m_structReceiveOnce.SmartCurve
        m_enumEmptyHouse = m_structReceiveOnce.EmptyHouse
        temp_unit = m_structReceiveOnce.Temp_Unit
        m_enumVarFanBy = m_structReceiveOnce.Var_Fan_By
        Temp3Function = m_structReceiveOnce.TemperatureSensor3Functionality

        ' Cleared first so each read gives exactly four entries, one per received Short, cast to
        ' Analog_Outputs.
        m_listEnumAnalogOutputsFunctions.Clear()
        For cnt As Integer = 0 To m_structReceiveOnce.AnalogOutputFunction.Length - 1
            Dim Func As Analog_Outputs = m_structReceiveOnce.AnalogOutputFunction(cnt)
            m_listEnumAnalogOutputsFunctions.Add(Func)
        Next
        Dim active_lists As New Dictionary(Of DevicesGroups, Short)
        active_lists.Clear()

        ' Rebuilt from scratch on each read, so devices from an earlier read never linger.
        m_listDevices.Clear()
        For group_index As Integer = 0 To m_structReceiveOnce.RelaysDevicesID.Length - 1
            ' A nonzero GroupID counts as True, so empty slots with GroupID 0 add nothing.
            If m_structReceiveOnce.RelaysDevicesID(group_index).GroupID Then
                ' Shifting by 0 changes nothing; the mask keeps the low byte, so GroupID &H0105
                ' gives group code &H05.
                Dim SmartRelay As SmartExtendedRelay = (m_structReceiveOnce.RelaysDevicesID(group_index).GroupID >> 0) And &HFF
                ' Codes for groups with several members are narrowed by DeviceNumber. A number
                ' outside the listed cases leaves the group code as the key; for example FANRelay
                ' with DeviceNumber 7 stays FANRelay.
                Select Case SmartRelay
                    Case SmartExtendedRelay.FOR2RELAY
                        Select Case m_structReceiveOnce.RelaysDevicesID(group_index).DeviceNumber
                            Case 0 : SmartRelay = SmartExtendedRelay.ONRelay
                            Case 1 : SmartRelay = SmartExtendedRelay.OPRelay
                        End Select
                    Case SmartExtendedRelay.FANRelay
                        Select Case m_structReceiveOnce.RelaysDevicesID(group_index).DeviceNumber
                            Case 0 : SmartRelay = SmartExtendedRelay.RELAY_FAN_1
                            Case 1 : SmartRelay = SmartExtendedRelay.RELAY_FAN_2
                            Case 2 : SmartRelay = SmartExtendedRelay.RELAY_FAN_3
                            Case 3 : SmartRelay = SmartExtendedRelay.RELAY_FAN_4
                            Case 4 : SmartRelay = SmartExtendedRelay.RELAY_FAN_5
                            Case 5 : SmartRelay = SmartExtendedRelay.RELAY_FAN_6
                            Case 6 : SmartRelay = SmartExtendedRelay.RELAY_FAN_7
                        End Select
                    Case SmartExtendedRelay.FOGRelay
                        Select Case m_structReceiveOnce.RelaysDevicesID(group_index).DeviceNumber
                            Case 0 : SmartRelay = SmartExtendedRelay.RELAY_FOG_1
                            Case 1 : SmartRelay = SmartExtendedRelay.RELAY_FOG_2
                            Case 2 : SmartRelay = SmartExtendedRelay.RELAY_FOG_3
                        End Select
                    ' Single-member kinds map the same way whatever the DeviceNumber, and codes
                    ' not listed pass through as the masked byte.
                    Case SmartExtendedRelay.ANALOGInRelay
                        SmartRelay = SmartExtendedRelay.ANALOG_IN
                    Case SmartExtendedRelay.COOLRelay
                        SmartRelay = SmartExtendedRelay.Cooling
                    Case SmartExtendedRelay.RP
                        SmartRelay = SmartExtendedRelay.RP
                    Case SmartExtendedRelay.PADRelay
                        SmartRelay = SmartExtendedRelay.Pad
                    Case SmartExtendedRelay.HIRelay
                        Select Case m_structReceiveOnce.RelaysDevicesID(group_index).DeviceNumber
                            Case 0 : SmartRelay = SmartExtendedRelay.HI_1
                            Case 1 : SmartRelay = SmartExtendedRelay.HI_2
                        End Select
                    Case SmartExtendedRelay.HEATRelay
                        Select Case m_structReceiveOnce.RelaysDevicesID(group_index).DeviceNumber
                            Case 0 : SmartRelay = SmartExtendedRelay.HEAT_1
                            Case 1 : SmartRelay = SmartExtendedRelay.HEAT_2
                        End Select
                    Case SmartExtendedRelay.DeadBandRelay
                        SmartRelay = SmartExtendedRelay.DeadBand
                End Select
                ' The key is the resolved relay kind and the value is the slot's DeviceNumber.
                m_listDevices.Add(SmartRelay, m_structReceiveOnce.RelaysDevicesID(group_index).DeviceNumber)
            End If
        Next
    End Sub
#End Region

#Region "Nested Classes"
    ''' <summary>
    ''' Mirrors the block in CopyData order; its arrays are sized when it is constructed, which
    ''' InitializeTable does after setting TOTAL_DEVICES_GROUPS.
    ''' </summary>
    Private Class structReceiveOnce
        Public RelaysDevicesID(9) As SmartDevice '1+2 smart_types+3 fog in every new device could maybe need more.
        ''' <summary>
        ''' Length follows TOTAL_DEVICES_GROUPS at construction time, which sets how many Integers
        ''' CopyData converts.
        ''' </summary>
        Public TotalDevicesInGroup(TOTAL_DEVICES_GROUPS - 1) As Integer
        Public AnalogOutputFunction(3) As Short
        Public SmartType As Byte
        Public SmartCurve As Byte
        Public VentMode As Byte
        Public TemperatureSensor3Functionality As Byte
        Public AllowNatural As Byte
        Public EmptyHouse As Byte
        Public IsHumEnable As Byte
        Public Temp_Unit As Byte 'enumTemperatureUnits
        Public Var_Fan_By As Byte 'enumAdjustFanBy
        Public Sub New()
        End Sub
    End Class
#End Region 'Nested Classes
End Class
