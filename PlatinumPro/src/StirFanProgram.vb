' Edits a per-stir-fan program in which each fan has one byte whose low five bits are separate
' on/off flags. CopyDataForReceive reads one byte per stir fan into m_listIntStirFanProgram, and
' CopyDataForTransmit writes the same bytes back in order. The grid has 15 rows and 6 columns: the
' fan number, then one column per bit. UpdateStruct refreshes the list from the controller, then
' rebuilds each byte from the grid cells.
Imports DalnoMex

Public Class StirFanProgram
    Inherits cPlatinumProTable

    ''' <summary>
    ''' One program byte per stir fan, indexed by fan number minus one.
    ''' </summary>
    Protected m_listIntStirFanProgram As New List(Of Byte)
    Protected m_intTotalStirFans As Byte

    Public Sub New()
        m_intTableCommandID = 61
        Me._ShowColumnsHeader = True
        Me.enable_send_to = True
    End Sub

    Public Overrides Function TableMenuCanBeDisplay() As String
        'Return StirFan programs menu can be displayed
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("StirFan") = True Then
            Return String.Empty
        End If
        ' A connected variable stir fan also allows the menu; otherwise the returned text is a
        ' message key.
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("VariableStirFan") Then
            Return String.Empty
        End If
        Return "PP_Message_StirLevels1"
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_intTotalStirFans = m_objDevicesGroupsManager.MaxDevicesInGroup("STIR_FAN")
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        Dim offset As Integer = 1
        m_listIntStirFanProgram.Clear()
        Dim First As Byte
        ' Reads one byte per stir fan, starting at buffer position 1.
        For i As Integer = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("StirFan") - 1
            Utilities.ElementConverterA(conv_buf, First, DataDirection.BufferToVariable, offset)
            m_listIntStirFanProgram.Add(First)
        Next
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        Dim offset As Integer = 1
        Dim Data As Byte
        For i As Integer = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("StirFan") - 1
            Data = m_listIntStirFanProgram(i)
            Utilities.ElementConverterA(conv_buf, Data, DataDirection.VariableToBuffer, offset)
        Next
    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 6
        ' The row count is fixed at 15, so the list is expected to hold at least 15 bytes when the
        ' grid is filled or updated.
        m_intTableTotalRows = 15
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim i As Integer
        Dim list_int_cards_kind As List(Of Short) = m_objDevicesGroupsManager.GroupDevicesNumbers("StirFan", CARD_KIND.CardKind_Stir, True)
        For i = 0 To m_intTableTotalRows - 1                    '1 record per loop
            ' From memory version 11, fans whose numbers appear in the list returned for stir
            ' cards get a trailing ~ after their number.
            If MyBase.MemoryVersion >= 11 And list_int_cards_kind.Contains(i + 1) Then
                dg_table.AddData(String.Format("{0}{1}", i + 1, "~"), i, 0)
            Else
                dg_table.AddData(i + 1, i, 0)
            End If
            ' Each column shows one bit as 0 or 1, found by masking the byte and dividing by the
            ' bit value. For example, byte 13 (8+4+1) gives 1, 0, 1, 1, 0 in columns 1 to 5.
            dg_table.AddData((m_listIntStirFanProgram(i) And 1) / 1, i, 1)
            dg_table.AddData((m_listIntStirFanProgram(i) And 2) / 2, i, 2)
            dg_table.AddData((m_listIntStirFanProgram(i) And 4) / 4, i, 3)
            dg_table.AddData((m_listIntStirFanProgram(i) And 8) / 8, i, 4)
            dg_table.AddData((m_listIntStirFanProgram(i) And 16) / 16, i, 5)
        Next
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer
        Dim j As Integer
        Dim res As Boolean
        Dim str(4) As String
        Dim mask As Byte
        Dim bit_indx As Byte
        '-----------------
        ReadData(m_intControllerID)
        Me.CopyData(DataDirection.BufferToVariable)
        For i = 0 To m_intTableTotalRows - 1                    'go over all records in table (every row is one record)
            mask = 0
            bit_indx = 1
            For j = 1 To 5
                ' Any cell text other than False or 0 sets the bit. For example, cells True,
                ' False, 1, 0, True give 1 + 4 + 16 = 21.
                res = (dg_table(i, j) <> "False") And (dg_table(i, j) <> "0")
                If res = True Then
                    mask = mask Or bit_indx
                End If
                bit_indx *= 2
            Next
            ' The mask replaces the whole byte, so bits above the fifth are written back as zero.
            Me.m_listIntStirFanProgram(i) = mask
        Next
    End Sub
End Class
