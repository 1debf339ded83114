' Converts one position, target and step record per zone inlet device between the conversion
' buffer and a list, and shows each record as a grid row. SetRowsAndColsNum and CopyData both take
' their count from the ZoneInletOpen output group, so the list matches the row count while that
' group's size is unchanged between the calls. A derived class reuses all of this under another
' command ID.
Imports DalnoMex

Public Class HK_ZoneInletPosition
    Inherits cPlatinumProTable

    Private Structure structZoneDef
        Public Position As Single
        Public Target As Byte
        Public Steps As Byte
    End Structure

    Private m_listStructHKZone As New List(Of structZoneDef)
    Private m_structZoneDef As structZoneDef

    Public Sub New()
        m_intTableCommandID = 188
        m_structZoneDef = New structZoneDef
        ' Record size is taken from the structure instance created just above.
        m_intRecordSize = Utilities.sizeof(m_structZoneDef)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim index As Int32 = 1
        m_listStructHKZone.Clear()
        For iDeviceIndex As Integer = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("ZoneInletOpen", DalnoMex.TypeOfIO.Outputs) - 1
            m_structZoneDef = New structZoneDef
            Utilities.ElementConverterA(conv_buf, m_structZoneDef.Position, data_direction, index)
            Utilities.ElementConverterA(conv_buf, m_structZoneDef.Target, data_direction, index)
            Utilities.ElementConverterA(conv_buf, m_structZoneDef.Steps, data_direction, index)
            m_listStructHKZone.Add(m_structZoneDef)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup("ZoneInletOpen", DalnoMex.TypeOfIO.Outputs)
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        For iDeviceIndex As Integer = 0 To m_intTableTotalRows - 1
            m_structZoneDef = m_listStructHKZone(iDeviceIndex)
            ' The first column is a title key; row 0 gives
            ' LangKey_ParametersOnly_2||$Temp_Def_Inlet||1.
            dg_table(iDeviceIndex, 0) = String.Format("LangKey_ParametersOnly_2{0}${1}{2}{3}", "||", "Temp_Def_Inlet", "||", (iDeviceIndex + 1).ToString)
            dg_table(iDeviceIndex, 1) = m_structZoneDef.Target
            ' Position is shown with no decimals, so 42.6 displays as 43. The grid puts target
            ' before position, unlike the record order.
            dg_table(iDeviceIndex, 2) = String.Format("{0:0}", m_structZoneDef.Position)
            dg_table(iDeviceIndex, 3) = m_structZoneDef.Steps

        Next
    End Sub
End Class

Public Class HK_ZoneInletPosition_MemoryVersion23
    Inherits HK_ZoneInletPosition

    Public Sub New()
        MyBase.New()
        ' This runs after the base constructor has set 188, so it replaces that value.
        m_intTableCommandID = 303
    End Sub
End Class
