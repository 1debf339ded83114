Imports DalnoMex

Partial Public Class ControllerOutputDeviceMap
    Inherits ConfigurationData

    Protected m_structDeviceMap As DeviceConfigData
    Protected m_boolForOutput As Boolean = True
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 28
        m_listObjOutputConfigData = New List(Of DeviceConfigData)
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Recreated on every initialisation, which discards any earlier input entries.
        m_listObjInputConfigData = New List(Of DeviceConfigData)
        ' The input map subclass skips this block, so it keeps the record size of 6 set in its
        ' constructor.
        If Me.GetType.Name <> "ControllerInputDevicesMap" Then
            ' sizeof counts DeviceID's four bytes twice (its fields and their union v), so 4 comes
            ' off: 23 bytes as CopyDataVer2 reads them; memory versions 0 to 7 have no volts (15).
            Select Case m_intMemoryVersion
                Case 0 To 7
                    m_intRecordSize = Utilities.sizeof(m_structDeviceMap) - 12
                Case Else
                    m_intRecordSize = Utilities.sizeof(m_structDeviceMap) - 4
            End Select

            ' Only memory version 14 switches to version 2 here. Every other version keeps the
            ' version that was already set.
            If m_intMemoryVersion = 14 Then
                m_enumTableVersion = TableVersion.Version_2
            End If
        End If
    End Sub


    Public Overrides Sub CopyData(data_direction As DataDirection)

        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            ' Any version other than 1 uses the version 2 copy.
            Case Else
                CopyDataVer2(data_direction)
        End Select

    End Sub

    ' Version 1 records: the device's ID (4 bytes) and channel, then for an output its card slot,
    ' card, box, relay card type, normally-closed flag and card kind; an input record ends after
    ' the channel (6 bytes).
    Private Sub CopyDataVer1(data_direction As DataDirection)
        CopyDeviceRecords(False)
    End Sub

    ' Version 2 output records add the analog output's minimum and maximum volts.
    Private Sub CopyDataVer2(data_direction As DataDirection)
        CopyDeviceRecords(True)
    End Sub

    Private Sub CopyDeviceRecords(WithVolts As Boolean)
        Dim listDevices As List(Of DeviceConfigData) = If(m_boolForOutput, m_listObjOutputConfigData, m_listObjInputConfigData)
        listDevices.Clear()
        For i As Integer = 0 To m_intTotalElements - 1
            ' Each record starts at its own place, after the command byte.
            Dim intIndex As Integer = 1 + i * m_intRecordSize
            m_structDeviceMap = New DeviceConfigData
            Utilities.ElementConverterA(conv_buf, m_structDeviceMap.DeviceID.v, DataDirection.DATA_TO_PC, intIndex)
            Utilities.ElementConverterA(conv_buf, m_structDeviceMap.AbsChannel, DataDirection.DATA_TO_PC, intIndex)
            If m_boolForOutput Then
                Utilities.ElementConverterA(conv_buf, m_structDeviceMap.CardSlotNumber, DataDirection.DATA_TO_PC, intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceMap.CardNumber, DataDirection.DATA_TO_PC, intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceMap.BoxNumber, DataDirection.DATA_TO_PC, intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceMap.CardType, DataDirection.DATA_TO_PC, intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceMap.NormalyClose, DataDirection.DATA_TO_PC, intIndex)
                Utilities.ElementConverterA(conv_buf, m_structDeviceMap.CardKind, DataDirection.DATA_TO_PC, intIndex)
                If WithVolts Then
                    Utilities.ElementConverterA(conv_buf, m_structDeviceMap.MinimumVolt_Out, DataDirection.DATA_TO_PC, intIndex)
                    Utilities.ElementConverterA(conv_buf, m_structDeviceMap.MaximumVolt_Out, DataDirection.DATA_TO_PC, intIndex)
                End If
            End If
            ' From memory version 8 on, the map holds the input devices too, told apart by their card kind.
            If m_boolForOutput AndAlso m_intMemoryVersion >= 8 AndAlso m_structDeviceMap.InputOrOutput = TypeOfIO.Input Then
                m_listObjInputConfigData.Add(m_structDeviceMap)
            Else
                listDevices.Add(m_structDeviceMap)
            End If
        Next
    End Sub

End Class
