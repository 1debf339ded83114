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
            Select Case m_intMemoryVersion
                Case 0 To 7
                    ' Take 9 off the DeviceConfigData size for memory versions 0 to 7, or 4 for
                    ' later ones, then 1 more. A size of 20 gives 10 or 15.
                    m_intRecordSize = Utilities.sizeof(m_structDeviceMap) - 9
                Case Else
                    m_intRecordSize = Utilities.sizeof(m_structDeviceMap) - 4
            End Select
            m_intRecordSize -= 1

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

End Class
