Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class HK_TempAndHumidityNew
    Inherits cPlatinumTable

    Private Class HK_TempAndHumidity_Struct
        ''' <summary>
        ''' ReDim with upper bound 3 gives BroodTemp four elements (indexes 0 to 3), and CopyData
        ''' and ConvertDataFromStructureToDataTable both walk that whole length, so changing the
        ''' bound changes the record layout and the number of displayed rows.
        ''' </summary>
        Sub New(dummy As Integer)
            ReDim BroodTemp(3)
        End Sub
        Public AvgTemp As Short
        Public OutTemp As Short
        Public AtticTemp As Short
        Public TunnelTemp As Short
        Public WindChillTemp As Short
        Public BroodTemp() As Short
        Public CO2Sensor1 As Short
        Public CO2Sensor2 As Short
        Public InsideRH_1 As Short
        Public InsideRH_2 As Short
        Public OutsideRH As Short
        Public AmmoniaLevel As Short

    End Class

    Private m_structHK As HK_TempAndHumidity_Struct
    Private m_boolShowWindChill As Boolean = True

    ''' <summary>
    ''' Sets the controller command ID, builds the record holder, and takes the record size from
    ''' sizeof of that holder.
    ''' </summary>
    Sub New()
        MyBase.m_intTableCommandID = 300
        m_structHK = New HK_TempAndHumidity_Struct(0)
        struct_size = sizeof(m_structHK)
        MyBase.m_intRecordSize = struct_size
        MyBase.m_boolReadTableSizeFromController = True
    End Sub


    ''' <summary>
    ''' Moves each field between conv_buf and m_structHK in declaration order, one Short per call,
    ''' in the direction given. The order of these calls is the record layout, so reordering them
    ''' shifts every later field.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        Dim n As Integer

        ElementConverterA(conv_buf, m_structHK.AvgTemp, data_direction)
        ElementConverterA(conv_buf, m_structHK.OutTemp, data_direction)
        ElementConverterA(conv_buf, m_structHK.AtticTemp, data_direction)
        ElementConverterA(conv_buf, m_structHK.TunnelTemp, data_direction)
        ElementConverterA(conv_buf, m_structHK.WindChillTemp, data_direction)
        For n = 0 To m_structHK.BroodTemp.Length - 1
            ElementConverterA(conv_buf, m_structHK.BroodTemp(n), data_direction)
        Next
        ElementConverterA(conv_buf, m_structHK.CO2Sensor1, data_direction)
        ' CO2Sensor2 is only moved when Table_Version is 2 or higher, so in older versions
        ' InsideRH_1 and the fields after it come one Short earlier in the buffer.
        If Me.Table_Version >= 2 Then
            ElementConverterA(conv_buf, m_structHK.CO2Sensor2, data_direction)
        End If
        ElementConverterA(conv_buf, m_structHK.InsideRH_1, data_direction)
        ElementConverterA(conv_buf, m_structHK.InsideRH_2, data_direction)
        ElementConverterA(conv_buf, m_structHK.OutsideRH, data_direction)
        ElementConverterA(conv_buf, m_structHK.AmmoniaLevel, data_direction)

    End Sub

    ''' <summary>
    ''' Row count starts at 10 for platinum types 1106 and 1117, or 15 otherwise. It drops by one
    ''' when wind chill is hidden and rises by one for table version 2 or higher. For example,
    ''' another type with wind chill hidden at version 2 gives 15 - 1 + 1 = 15.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        MyBase.m_intTableTotalColumns = 2

        If m_enumPlatinumType = 1106 Or m_enumPlatinumType = 1117 Then
            m_intTableTotalRows = 10
        Else
            m_intTableTotalRows = 15
        End If
        If m_boolShowWindChill = False Then m_intTableTotalRows -= 1
        If Me.Table_Version >= 2 Then
            m_intTableTotalRows += 1
        End If
    End Sub

    ''' <summary>
    ''' Fills column 1 row by row in a fixed order, so each value's row depends on which optional
    ''' rows came before it.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As Lang)
        Dim intRowCount As Integer
        Dim n As Integer
        intRowCount = 0

        dg_table(increase(intRowCount), 1) = TempToView_Int(m_structHK.AvgTemp, False)

        ' A raw value of 10000 marks a temperature with no reading and is shown as "----" instead
        ' of being converted.
        If (m_structHK.OutTemp = 10000) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = TempToView_Int(m_structHK.OutTemp, False)
        If (m_structHK.AtticTemp = 10000) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = TempToView_Int(m_structHK.AtticTemp, False)
        If (m_structHK.TunnelTemp = 10000) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = TempToView_Int(m_structHK.TunnelTemp, False)
        If (m_boolShowWindChill) Then
            If (m_structHK.WindChillTemp = 10000) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = TempToView_Int(m_structHK.WindChillTemp, False)
        End If

        ' Brood temperatures, and outside RH further down, are left out for types 1106 and 1117,
        ' which matches their smaller starting row count.
        If 1106 <> m_enumPlatinumType And 1117 <> m_enumPlatinumType Then
            For n = 0 To m_structHK.BroodTemp.Length - 1
                ' Unlike the other temperatures, brood values are divided by 100 before
                ' TempToView. For example, 2550 is passed as 25.5.
                If (m_structHK.BroodTemp(n) = 10000) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = TempToView(m_structHK.BroodTemp(n) / 100, False)
            Next
        End If
        ' CO2 and ammonia use -1 as the no-reading marker. The {0:0} format prints a whole number.
        If (m_structHK.CO2Sensor1 = -1) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = String.Format("{0:0}", m_structHK.CO2Sensor1)
        If Me.Table_Version >= 2 Then
            If (m_structHK.CO2Sensor2 = -1) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = String.Format("{0:0}", m_structHK.CO2Sensor2)
        End If
        ' Humidity uses -100 as the marker and is stored in hundredths. For example, 4567 becomes
        ' 45.67 and prints as "46".
        If (m_structHK.InsideRH_1 = -100) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = String.Format("{0:0}", m_structHK.InsideRH_1 / 100)
        If (m_structHK.InsideRH_2 = -100) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = String.Format("{0:0}", m_structHK.InsideRH_2 / 100)
        If 1106 <> m_enumPlatinumType And 1117 <> m_enumPlatinumType Then
            If (m_structHK.OutsideRH = -100) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = String.Format("{0:0}", m_structHK.OutsideRH / 100)
        End If
        If (m_structHK.AmmoniaLevel = -1) Then dg_table(increase(intRowCount), 1) = "----" : Else dg_table(increase(intRowCount), 1) = String.Format("{0:0}", m_structHK.AmmoniaLevel)

    End Sub

End Class

''' <summary>
''' A one-row table whose content is produced entirely by the linked HK_LightBase object instead of
''' its own record.
''' </summary>
Public Class HK_LightTouch
    Inherits cPlatinumProTable


    Protected m_objLight_Base As HK_LightBase

    Sub New()
        m_intTableCommandID = 234

    End Sub

    ''' <summary>
    ''' The HK_LightBase reference is only set here, so ConvertDataFromStructureToDataTable and
    ''' PrepareMDT rely on InitializeTable having run first.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objLight_Base = CreateObjectReference("HK_LightBase", True, True)
    End Sub


    ''' <summary>
    ''' Reports success without reading anything, because the displayed data comes from the linked
    ''' HK_LightBase table.
    ''' </summary>
    Public Overrides Function ReadData(ByVal Primary As Byte, offset As UInt16) As Boolean
        Return True

    End Function


    Public Overrides Sub SetRowsAndColsNum()
        ' Memory version 16 and up adds a fourth column.
        If m_intMemoryVersion >= 16 Then
            m_intTableTotalColumns = 4
        Else
            m_intTableTotalColumns = 3
        End If
        m_intTableTotalRows = 1
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As Lang)
        Dim x As Integer
        Dim col_index As Integer
        Dim col_offset As Integer
        Dim padding_cols As Integer

        x = 0
        col_index = 0
        col_offset = 0
        padding_cols = 0
        ' The row, column, offset and padding counters all start at zero, so the light data begins
        ' at the table's first row and column.
        m_objLight_Base.InsertDataToTableRows(dg_table, x, col_index, col_offset, padding_cols)

    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            ' Light-table metadata rows are only removed when the light base table is version 2 or
            ' higher and m_boolFeedCycleInCycle is False.
            If m_objLight_Base.m_intTableVersion >= 2 Then
                If m_boolFeedCycleInCycle = False Then
                    ' DataTable.Select returns an array of matching rows, so removing those rows
                    ' from MetadataTable inside the loop does not disturb the iteration.
                    For Each recordToDelete As DataRow In MetadataTable.Select(String.Format("{0} Like '%{1}%'", "FieldName", "_Light_Table"))
                        MetadataTable.Rows.Remove(recordToDelete)
                    Next
                End If
            End If
            Return True
        Catch ex As Exception
            ' Any failure is written to the error file, and False tells the caller the metadata
            ' was not prepared.
            Utilities.WriteErrorToFile("HK_LightTouch", "PrepareMDT", 0, 0, ex.ToString, 0, False)
            Return False
        End Try
    End Function
End Class
