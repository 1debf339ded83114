' Holds the humidity-treatment set points (band, below-heat, delay and minimum off time) in one
' structure and moves them between a device buffer and a two-column settings grid. CopyData walks
' conv_buf in a fixed field order for either direction. On the grid side, column 0 holds parameter
' keys and column 1 holds values. InsertDataToTableRows builds the rows,
' ConvertDataFromStructureToDataTable and UpdateStruct address them by fixed row position, and
' UpdateStructFromDataTable finds them by key, so the positional methods must follow the insertion
' order.
Imports System.Runtime.InteropServices
Imports DalnoMex

Public Class Sys_Humidity_STD
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Backing store for the four properties and every conversion method, so grid and buffer code
    ''' read and write the same fields.
    ''' </summary>
    Public Sys_Hum_Treatment_Struct As HumidityTreatmentSetPoint_STD
    Public Sub New()
        m_intTableCommandID = 248
        _ShowColumnsHeader = False
    End Sub

    Public Property HumidityBand() As Byte
        Get
            Return Sys_Hum_Treatment_Struct.Band
        End Get
        Set(ByVal value As Byte)
            Sys_Hum_Treatment_Struct.Band = value
        End Set
    End Property

    Public Property HumidityBelowHeat() As Byte
        Get
            Return Sys_Hum_Treatment_Struct.BelowHeat
        End Get
        Set(ByVal value As Byte)
            Sys_Hum_Treatment_Struct.BelowHeat = value
        End Set
    End Property

    ''' <summary>
    ''' Delay and MinOffTime are Integer while Band and BelowHeat are Byte, so these two properties
    ''' hold wider values than the first two.
    ''' </summary>
    Public Property HumidityDelay() As Integer
        Get
            Return Sys_Hum_Treatment_Struct.Delay
        End Get
        Set(ByVal value As Integer)
            Sys_Hum_Treatment_Struct.Delay = value
        End Set
    End Property

    Public Property HumidityMinOffTime() As Integer
        Get
            Return Sys_Hum_Treatment_Struct.MinOffTime
        End Get
        Set(ByVal value As Integer)
            Sys_Hum_Treatment_Struct.MinOffTime = value
        End Set
    End Property


    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        CopyDataVer1(data_direction)
    End Sub

    ''' <summary>
    ''' All four calls share the index i, which starts at 1, so the call order fixes the buffer
    ''' layout: Delay, MinOffTime, Band, BelowHeat. This differs from the grid order, where Band
    ''' comes first.
    ''' </summary>
    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer = 1
        Utilities.ElementConverterA(conv_buf, Sys_Hum_Treatment_Struct.Delay, data_direction, i)
        Utilities.ElementConverterA(conv_buf, Sys_Hum_Treatment_Struct.MinOffTime, data_direction, i)
        Utilities.ElementConverterA(conv_buf, Sys_Hum_Treatment_Struct.Band, data_direction, i)
        Utilities.ElementConverterA(conv_buf, Sys_Hum_Treatment_Struct.BelowHeat, data_direction, i)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Two columns, key and value, and one row for each of the four structure fields.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Rows are addressed by position and must match the order InsertDataToTableRows adds them:
        ' 0 Band, 1 Delay, 2 MinOffTime, 3 BelowHeat.
        dg_table.Item(0, 1) = Sys_Hum_Treatment_Struct.Band
        dg_table.Item(1, 1) = Sys_Hum_Treatment_Struct.Delay
        dg_table.Item(2, 1) = Sys_Hum_Treatment_Struct.MinOffTime
        dg_table.Item(3, 1) = Sys_Hum_Treatment_Struct.BelowHeat
        MyBase.UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Reverse of ConvertDataFromStructureToDataTable using the same fixed positions. A grid
        ' value outside 0 to 255 cannot be stored in the Byte fields Band and BelowHeat.
        Sys_Hum_Treatment_Struct.Band = dg_table.Item(0, 1)
        Sys_Hum_Treatment_Struct.Delay = dg_table.Item(1, 1)
        Sys_Hum_Treatment_Struct.MinOffTime = dg_table.Item(2, 1)
        Sys_Hum_Treatment_Struct.BelowHeat = dg_table.Item(3, 1)
    End Sub

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)
        Dim row_index As Short
        With dg_table
            .AddRow()
            .Item(row_num, 0) = "SysPar_Hum_Band"
            ' row_index is a Short working copy handed to Utilities.increase. Its value afterwards
            ' is copied back into the ByRef row_num so the caller knows where the next row goes.
            row_index = row_num
            .Item(Utilities.increase(row_index), 1) = HumidityBand
            row_num = row_index

            .AddRow()
            .Item(row_num, 0) = "SysPar_Hum_DelayBeforTreatment"
            row_index = row_num
            .Item(Utilities.increase(row_index), 1) = HumidityDelay
            row_num = row_index

            .AddRow()
            .Item(row_num, 0) = "SysPar_Hum_CycleMinOffTime"
            row_index = row_num
            .Item(Utilities.increase(row_index), 1) = HumidityMinOffTime
            row_num = row_index

            .AddRow()
            .Item(row_num, 0) = "SysPar_Hum_BelowHeat"
            row_index = row_num
            .Item(Utilities.increase(row_index), 1) = HumidityBelowHeat
            row_num = row_index


        End With
    End Sub
    

    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)

        ' Looks each value up by its column 0 key rather than by row position, so this path does
        ' not depend on row order. The keys must match the strings written in
        ' InsertDataToTableRows.
        HumidityBand = Utilities.GetValueFromGridByName(dg_table, "SysPar_Hum_Band", 0, 0, Nothing)

        HumidityBelowHeat = Utilities.GetValueFromGridByName(dg_table, "SysPar_Hum_BelowHeat", 0, 0, Nothing)

        HumidityDelay = Utilities.GetValueFromGridByName(dg_table, "SysPar_Hum_DelayBeforTreatment", 0, 0, Nothing)

        HumidityMinOffTime = Utilities.GetValueFromGridByName(dg_table, "SysPar_Hum_CycleMinOffTime", 0, 0, Nothing)

    End Sub


    ''' <summary>
    ''' Declaration order here differs from the buffer order, because the buffer layout comes from
    ''' the call order in CopyDataVer1.
    ''' </summary>
    Structure HumidityTreatmentSetPoint_STD
        Dim Delay As Integer
        Dim MinOffTime As Integer
        Dim Band As Byte 
        Dim BelowHeat As Byte
    End Structure

End Class
