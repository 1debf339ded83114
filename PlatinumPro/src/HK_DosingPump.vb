' Maps the dosing pump housekeeping table, command 318, between the raw record and a grid.
' InitializeTable takes both the array size and the row count from the largest number of inputs in
' the PumpCycle group, so every pump gets a row whether it is connected or not. It must run before
' the other methods, because they index those arrays. CopyData fills or writes the arrays, and
' ConvertDataFromStructureToDataTable formats them one row per pump.
Imports DalnoMex
Imports DalnoMex.Utilities
Public Class HK_DosingPump
    Inherits cPlatinumProTable

    Private m_structHK As HK_DosingPump_Struct
    Private m_listStructHK As New List(Of HK_DosingPump_Struct)
    Private TotalDosingPump As Byte
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 318
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        TotalDosingPump = CByte(m_objDevicesGroupsManager.MaxDevicesInGroup("PumpCycle", TypeOfIO.Input))
        m_structHK = New HK_DosingPump_Struct(TotalDosingPump)
        struct_size = sizeof(m_structHK)
        m_intRecordSize = struct_size
        m_intTableTotalRows = TotalDosingPump
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim counter As Integer = 1
        ' Fields interleave per pump in the order AdditiveNum, Dummy, TotalWorkingTime,
        ' WaterVolume, DosingVolume, then the next pump begins. Dummy takes its place in the
        ' record but is never shown.
        For i As Integer = 0 To TotalDosingPump - 1
            ElementConverterA(conv_buf, m_structHK.AdditiveNum(i), data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.Dummy(i), data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.TotalWorkingTime(i), data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.WaterVolume(i), data_direction, counter)
            ElementConverterA(conv_buf, m_structHK.DosingVolume(i), data_direction, counter)
        Next i
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intTableTotalRows = TotalDosingPump

    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        For k As Integer = 0 To TotalDosingPump - 1
            dg_table.AddData(k + 1, k, 0)
            ' CStr of the Short gives its digits, so additive 3 yields the text AdditiveName3.
            ' Working time and volumes are formatted by the shared Utilities helpers.
            dg_table.AddData("AdditiveName" & CStr(m_structHK.AdditiveNum(k)), k, 1)
            dg_table.AddData(Utilities.FromNumToTimesecNew(m_structHK.TotalWorkingTime(k)), k, 2)
            dg_table.AddData(WaterToViewWithDecimal(m_structHK.WaterVolume(k)), k, 3)
            dg_table.AddData(WaterToViewWithDecimal(m_structHK.DosingVolume(k)), k, 4)
        Next k


    End Sub
    Private Structure HK_DosingPump_Struct
        Public AdditiveNum() As Short
        Public Dummy() As Short
        Public TotalWorkingTime() As Integer
        Public WaterVolume() As Single
        Public DosingVolume() As Single

        Public Sub New(Qty As Byte)
            ReDim AdditiveNum(Qty - 1)
            ReDim Dummy(Qty - 1)
            ReDim TotalWorkingTime(Qty - 1)
            ReDim WaterVolume(Qty - 1)
            ReDim DosingVolume(Qty - 1)
        End Sub

    End Structure
End Class
