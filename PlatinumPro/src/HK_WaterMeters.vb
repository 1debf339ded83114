' Shows twenty water meter quantities, one per grid row. InitializeTable fixes the count at 20 and
' builds the array with it. CopyData converts that many values through conv_buf. The display loop
' runs to m_intTableTotalRows, which SetRowsAndColsNum also sets to 20.
Imports DalnoMex

Public Class HK_WaterMeters
    Inherits cPlatinumProTable

    Private m_structHK As HK_WaterMeters_Struct
    Private m_intTotalWaterMetersLine As Byte

    Public Sub New()
        MyBase.new()

        m_intTableCommandID = 258

    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' This count, the 20 rows in SetRowsAndColsNum and the display loop bound must stay equal,
        ' or the display indexes past the array.
        m_intTotalWaterMetersLine = 20

        m_structHK = New HK_WaterMeters_Struct(m_intTotalWaterMetersLine)
        struct_size = Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size

    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        '    I NEED TO FILL THE STRUCT FROM THE CONV_BUF
        Dim i As Integer = 1

        For index = 0 To m_intTotalWaterMetersLine - 1
            Utilities.ElementConverterA(conv_buf, m_structHK.WaterQty(index), data_direction, i)
        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 20
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        With dg_table
            For index = 0 To m_intTableTotalRows - 1
                ' Only column 1 is written, and the values are shown unscaled.
                .Item(index, 1) = m_structHK.WaterQty(index)
            Next
        End With
    End Sub

    Private Structure HK_WaterMeters_Struct
        Public WaterQty() As Integer

        Public Sub New(ByVal Qty As Integer)
            ReDim WaterQty(Qty - 1)
        End Sub
    End Structure

End Class
