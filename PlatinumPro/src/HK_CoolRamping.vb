' Maps the controller's cool pad ramping table, command 329, between a raw byte buffer and a
' display grid. InitializeTable sizes one set of per-pad arrays from the largest possible number
' of cool pad outputs and counts the connected pads as the table's rows. It must run before
' CopyData or ConvertDataFromStructureToDataTable, because both index those arrays. CopyData moves
' the record in or out, and the grid conversion then shows one row per connected pad.
Option Explicit On
Imports DalnoMex
Imports DalnoMex.Utilities
Public Class HK_CoolRamping
    Inherits cPlatinumProTable

    Private m_structHK As HK_CoolRamping_Struct
    Private m_listStructHK As New List(Of HK_CoolRamping_Struct)
    Private TotalCoolPad As Byte
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 329
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' CByte throws if the group maximum is above 255. A maximum of 0 gives empty arrays, and
        ' every loop below then runs zero times.
        TotalCoolPad = CByte(m_objDevicesGroupsManager.MaxDevicesInGroup("CoolPad", TypeOfIO.Output))
        m_structHK = New HK_CoolRamping_Struct(TotalCoolPad)
        struct_size = sizeof(m_structHK)
        m_intRecordSize = struct_size

        ' Rows count only connected pads, which matches the pads the grid conversion skips. For
        ' example, 4 pads with only pads 1 and 3 connected give 2 rows.
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("CoolPad", TypeOfIO.Output) Then
            m_intTableTotalRows = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("CoolPad", TypeOfIO.Output)
        Else
            m_intTableTotalRows = 0
        End If

    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim counter As Integer = 1
        ' Fields are interleaved pad by pad, five per pad, so pad i's values follow all of pad
        ' i-1's. The shared counter makes this call order the record's field order.
        For i As Integer = 0 To TotalCoolPad - 1
            ElementConverterA(conv_buf, m_structHK.IsActive(i), data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.CycleMode(i), data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.OnTime(i), data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.OffTime(i), data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.TimeLeft(i), data_direction, counter)
        Next i
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        ' k is the pad's slot (pad k + 1); row is its grid row, one per connected pad in slot order.
        Dim row As Integer = 0
        For k As Integer = 0 To TotalCoolPad - 1
            If Not m_objDevicesGroupsManager.IsDeviceConnected("CoolPad", CShort(k + 1), TypeOfIO.Output) Then Continue For
            ' An inactive pad still gets a row with its number, but its four value cells show ---.
            If m_structHK.IsActive(k) = 0 Then
                dg_table.AddData(k + 1, row, 0)
                dg_table.AddData("---", row, 1)
                dg_table.AddData("---", row, 2)
                dg_table.AddData("---", row, 3)
                dg_table.AddData("---", row, 4)
            Else
                dg_table.AddData(k + 1, row, 0)
                dg_table.AddData(m_structHK.OnTime(k), row, 1)
                dg_table.AddData(m_structHK.OffTime(k), row, 2)
                dg_table.AddData(m_structHK.TimeLeft(k), row, 3)
                ' CStr of the enum gives its number, so eCycleOnTime yields the text CycleStatus2.
                dg_table.AddData("CycleStatus" & CStr(m_structHK.CycleMode(k)), row, 4)
            End If
            row += 1
        Next k

    End Sub

    Private Structure HK_CoolRamping_Struct
        Public IsActive() As Byte
        Public CycleMode() As CycleMode
        Public OnTime() As Short
        Public OffTime() As Short
        Public TimeLeft() As Integer
        Public Sub New(Qty As Byte)
            ReDim IsActive(Qty - 1)
            ReDim CycleMode(Qty - 1)
            ReDim OnTime(Qty - 1)
            ReDim OffTime(Qty - 1)
            ReDim TimeLeft(Qty - 1)
        End Sub

    End Structure

    Private Enum CycleMode As Byte
        eCycleOff = 0
        eCycleOffTime = 1
        eCycleOnTime = 2
    End Enum
End Class
