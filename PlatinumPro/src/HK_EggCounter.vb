' Shows one count for each device in the controller's "EggCounter" group as a two-column grid.
' InitializeTable must run first: it sizes the backing array from the group's maximum device count
' and sets both the record size and the total data size to the array's measured size. CopyData
' then moves each counter through conv_buf, and ConvertDataFromStructureToDataTable writes them
' out with one row per device.
Imports DalnoMex

Public Class HK_EggCounter
    Inherits cPlatinumProTable

    Protected m_structHK As HK_EggCounterStruct

    Public Sub New()
        MyBase.new()

        m_intTableCommandID = 280
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_structHK = New HK_EggCounterStruct(m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter"))
        struct_size = Utilities.sizeof(m_structHK)

        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim i As Integer = 1

        ' The loop bound is read again from the devices manager, so it has to still equal the
        ' count used in InitializeTable or indexing the array fails.
        For index = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter") - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.EggCounter(index), data_direction, i)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter")
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        With dg_table
            For i = 0 To m_objDevicesGroupsManager.MaxDevicesInGroup("EggCounter") - 1
                ' Column 0 holds a 1-based number, so index 0 shows as 1, and "{0:0}" prints the
                ' count with no decimals.
                .Item(i, 0) = i + 1
                .Item(i, 1) = String.Format("{0:0}", m_structHK.EggCounter(i))
            Next
        End With

    End Sub

    Protected Structure HK_EggCounterStruct
        Public EggCounter() As UInt32

        Public Sub New(ByVal TotalEggCounter As UInt32)
            ' ReDim takes the top index, so a count of 8 gives indices 0 to 7.
            ReDim EggCounter(TotalEggCounter - 1)
        End Sub
    End Structure

End Class
