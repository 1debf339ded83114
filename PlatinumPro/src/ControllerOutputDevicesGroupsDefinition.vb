' Parses the output side's device group table (command 33) into a list of DeviceGroupDefinition
' records. The constructor fixes the record size one byte below the structure, and InitializeTable
' picks the table version from the memory version. CopyData walks conv_buf from index 1, reading
' each record's group ID, maximum device count and the device type for the side set in
' m_intInputOrOutput. GetConfiguration ignores the requested type and returns that list, which
' CopyData clears and refills on every call.
Imports DalnoMex

Public Class ControllerOutputDevicesGroupsDefinition
    Inherits ConfigurationData

    Protected Const INPUT As Byte = 0
    Protected Const OUTPUT As Byte = 1

    Protected m_StructDeviceMap As DeviceGroupDefinition
    Protected m_intInputOrOutput As Byte

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 33
        m_listDeviceGroupDefinition = New List(Of DeviceGroupDefinition)
        m_intRecordSize = Utilities.sizeof(m_StructDeviceMap) - 1
        m_intInputOrOutput = 1

    End Sub

    Public Overrides Function GetConfiguration(ConfigurationType As ConfigurationData.ConfigurationType) As Object
        Return m_listDeviceGroupDefinition
    End Function

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Select Case m_intMemoryVersion
            Case 0 To 7
                m_enumTableVersion = TableVersion.Version_1
            Case Else
                m_enumTableVersion = TableVersion.Version_2
        End Select
    End Sub

    ''' <summary>
    ''' Each record holds GroupID, MaxDevicesForGroup and the one device type of the side this table
    ''' reads (m_intInputOrOutput), hence a record one byte shorter than the structure.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim intIndex As Integer = 1
        m_listDeviceGroupDefinition.Clear()
        ' Each record's fields are read in turn through the shared intIndex, so no per-record
        ' offset is computed. When TotalElements is zero, the list is left empty.
        For i As Integer = 1 To m_intTotalElements
            m_StructDeviceMap = New DeviceGroupDefinition
            Utilities.ElementConverterA(conv_buf, m_StructDeviceMap.GroupID, DataDirection.DATA_TO_PC, intIndex)
            Utilities.ElementConverterA(conv_buf, m_StructDeviceMap.MaxDevicesForGroup, DataDirection.DATA_TO_PC, intIndex)
            ' Any value other than OUTPUT reads the input type field. The input subclass sets 0,
            ' which is INPUT.
            If m_intInputOrOutput = OUTPUT Then
                Utilities.ElementConverterA(conv_buf, m_StructDeviceMap.DeviceTypeForOutputIs, DataDirection.DATA_TO_PC, intIndex)
            Else
                Utilities.ElementConverterA(conv_buf, m_StructDeviceMap.DeviceTypeForInputIs, DataDirection.DATA_TO_PC, intIndex)
            End If
            m_listDeviceGroupDefinition.Add(m_StructDeviceMap)
        Next
    End Sub

End Class
