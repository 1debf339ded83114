' Keeps eleven vent-timer records that are packed to and from the shared conversion buffer and
' shown as a ten-row, three-column grid. CopyData moves every record, element 0 included, with all
' five fields. The grid reads and writes only elements 1 to 10, and only their Day, Onn and Off
' fields, so element 0 and the curtain limits go back out exactly as they were read.
Imports System.Runtime.InteropServices
Imports DalnoMex
Public Class MinimumVentTimer : Inherits cPlatinumProTable
    Private Const ARRAY_SIZE As Short = 10
    ''' <summary>
    ''' The upper bound is ARRAY_SIZE, so the array holds 11 records, indexes 0 to 10.
    ''' </summary>
    Private VentTimer(ARRAY_SIZE) As MinimumVentTimer_Struct
    Dim my_dt As datagridTable

    Public Sub New()
        Me.m_intTableCommandID = 243
        Me._ShowColumnsHeader = True
        Me.enable_send_to = True
        VentTimer.Initialize()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        ' The 0-to-10 range and this field order set the buffer layout; index starts at 1 and is
        ' shared by all fifty-five calls.
        For i = 0 To ARRAY_SIZE
            Utilities.ElementConverter(conv_buf, VentTimer(i).Day, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, VentTimer(i).Onn, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, VentTimer(i).Off, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, VentTimer(i).curtains_min, data_direction, index, IsBigEndian)
            Utilities.ElementConverter(conv_buf, VentTimer(i).curtains_max, data_direction, index, IsBigEndian)

        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalRows = 10
        m_intTableTotalColumns = 3
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        ' Grid row i maps to record i+1, so row 0 is record 1 and row 9 is record 10.
        For i = 0 To m_intTableTotalRows - 1
            dg_table.AddData(VentTimer(i + 1).Day, i, 0)
            dg_table.AddData(VentTimer(i + 1).Onn, i, 1)
            dg_table.AddData(VentTimer(i + 1).Off, i, 2)
        Next

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        For i = 0 To m_intTableTotalRows - 1

            VentTimer(i + 1).Day = CShort(dg_table(i, 0))
            VentTimer(i + 1).Onn = CShort(dg_table(i, 1))
            VentTimer(i + 1).Off = CShort(dg_table(i, 2))


        Next
    End Sub

End Class
