' Carries the active feed bin as one byte at buffer offset 1, packed or unpacked by
' ElementConverter in the given direction, and refreshes it from the grid row named
' Sys_NewFeedInventory_Active_Silo.
Imports DalnoMex
Public Class ActiveSilo : Inherits cPlatinumProTable

    Protected m_enumActiveSilo As ActiveFeedBin

    Public Sub New()
        m_intTableCommandID = &H70
    End Sub

    Public Property ActiveFeedBin() As ActiveFeedBin
        Get
            Return m_enumActiveSilo
        End Get
        Set(ByVal value As ActiveFeedBin)
            m_enumActiveSilo = value
        End Set
    End Property

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Staged through a Byte so the converter handles exactly one byte.
        Dim temp1 As Byte = m_enumActiveSilo

        ElementConverter(conv_buf, temp1, data_direction, 1)

        m_enumActiveSilo = CType(temp1, ActiveFeedBin)

    End Sub

    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        ActiveFeedBin = CByte(GetValueFromGridByName(dg_table, "Sys_NewFeedInventory_Active_Silo"))
    End Sub
End Class
