' Exchanges a single scale-mode byte with the controller under table command 58, the same command
' as BirdScaleSettingBreAsBro. The byte is shown in one grid cell at row 0, column 1, and
' UpdateStruct reads it back from that cell.
Imports DalnoMex

Public Class BirdScaleSettingBroiler
    Inherits cPlatinumProTable
    Private ScaleSetting As Byte
    Protected m_intSelectedMode As List(Of Int32)
    Public Sub New()
        MyBase.m_intTableCommandID = 58
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
        m_intSelectedMode = New List(Of Int32)
    End Sub
    Public ReadOnly Property IsBirdScaleDefined As Boolean
        Get
            Return m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("Scale", 0)
        End Get
    End Property
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Dim i As Byte
        m_intSelectedMode.Clear()
        ' Adds every ScaleModeBro value, 0 (Auto) through 5, as a selectable mode; this loop needs
        ' the enum's values to stay consecutive.
        For i = ScaleModeBro.Auto To ScaleModeBro.Ross708
            m_intSelectedMode.Add(i)
        Next
    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Int32 = 1
        ' The whole record is this one byte, with the index starting at 1 as in the other tables.
        Utilities.ElementConverterA(conv_buf, ScaleSetting, data_direction, index)
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        dg_table.AddData(ScaleSetting, 0, 1)

        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ScaleSetting = dg_table.Item(0, 1)
    End Sub
    Protected Enum ScaleModeBro
        Auto = 0
        Custom = 1
        Cobb500 = 2
        Cobb700 = 3
        Ross308 = 4
        Ross708 = 5
    End Enum
End Class
