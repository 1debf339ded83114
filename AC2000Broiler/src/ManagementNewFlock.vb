' Holds a new-flock flag byte for command 53, only in Table_Version 1. The grid shows it as a
' yes/no key by indexing LANG_KEY_YES_NO with the byte, so the byte is expected to be 0 or 1.
' ManagementFlock sets the flag through SetIsNewFlock and sends this table only when the flag is
' non-zero.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class ManagementNewFlock
    Inherits cAC2000Table


    Private m_intNewFlock As Byte

    Public Sub New()
        m_intTableCommandID = 53
        m_strTableName = "AC_Menu_2_6"
        enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(data_direction As DataDirection)
        ElementConverter(conv_buf, m_intNewFlock, data_direction, 1, IsBigEndian)
        ' enTableToData is the opposite of the enDataToTable copy made before transmitting in
        ' ManagementTimeAndGrowthDay. In this direction the converted value is cleared at once, so
        ' a copy in this direction never leaves the flag set.
        If (data_direction = DataDirection.enTableToData) Then
            m_intNewFlock = False
        End If
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 1
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        dg_table(0, 1) = LANG_KEY_YES_NO(m_intNewFlock)
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer1(dg_table As datagridTable)
        m_intNewFlock = dg_table(0, 1)
    End Sub

    Public Overrides Sub UpdateVariables(ByRef VariablesList As System.Collections.Generic.List(Of Object))
        VariablesList.Add(m_intNewFlock)
    End Sub

    Public Sub SetIsNewFlock(NewVal As Byte)
        m_intNewFlock = NewVal
    End Sub
End Class
