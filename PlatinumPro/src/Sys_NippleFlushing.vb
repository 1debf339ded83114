' Edits a nipple-flush schedule made of seven weekday bytes and one order byte per water line,
' shown as a line-number row, an order row and a weekday row that is appended during conversion.
' InitializeTable must run first, since it fetches the installed line numbers and sizes the
' structure from the memory version. SetRowsAndColsNum then derives the column count from that
' size, and PrepareMDT expands two metadata templates into that many columns. CopyData moves the
' structure through conv_buf in one of two layouts chosen by table version, while the grid methods
' touch only the slots of installed lines.
Imports DalnoMex

Public Class Sys_NippleFlushing
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Filled by InitializeTable; until then Day and Order are Nothing, so the sizing, copying and
    ''' grid methods depend on that call.
    ''' </summary>
    Public m_structNippleFlush As Sys_NippleFlushing_Struct

    Private m_objDownGridProperties As GridProperties
    Private m_columnName As String
    ''' <summary>
    ''' Line numbers are 1-based: line n maps to grid column n and to Order(n - 1).
    ''' </summary>
    Private m_objWaterLinesInstalled As List(Of Short)
    ''' <summary>
    ''' Highest Order index, not the slot count: 11 gives 12 slots and 9 gives 10.
    ''' </summary>
    Private NumOfLine As Byte
    ''' <summary>
    ''' Sizes and data are rebuilt from m_objDtForDownGrid on every read, so they follow any change
    ''' to that table.
    ''' </summary>
    Public Overrides ReadOnly Property DownGridProperties() As GridProperties
        Get
            m_objDownGridProperties.TotalColumns = m_objDtForDownGrid.Columns.Count
            m_objDownGridProperties.TotalRows = m_objDtForDownGrid.Rows.Count
            m_objDownGridProperties.Data = m_objDtForDownGrid
            m_objDownGridProperties.IsReadOnly = False
            Return m_objDownGridProperties
        End Get
    End Property

    Public Sub New()
        m_intTableCommandID = 140
        _ShowColumnsHeader = False
        m_strTableName = "Menu_Set_Nipple_Flush"
        m_objDtForDownGrid = New DataTable()

    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objWaterLinesInstalled = m_objDevicesGroupsManager.GroupDevicesNumbers("WaterLine", CARD_KIND.C_CARD_KIND_PLATINUM_PRO_BASIC, True)
        If m_intMemoryVersion >= 27 Then
            NumOfLine = 11
        Else
            NumOfLine = 9
        End If

        m_structNippleFlush = New Sys_NippleFlushing_Struct(NumOfLine)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case Else
                CopyDataVer2(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Version 1 layout is 7 day bytes followed by NumOfLine + 1 order bytes, with offset i carried
    ''' across both loops so the order bytes follow the days.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)

        Dim i As Integer = 1

        For cnt = 0 To 6
            Utilities.ElementConverterA(conv_buf, m_structNippleFlush.Day(cnt), data_direction, i)
        Next

        ' The inclusive bound matches the array built with New Byte(NumOfLine), so every order
        ' slot is transferred.
        For cnt = 0 To NumOfLine

            Utilities.ElementConverterA(conv_buf, m_structNippleFlush.Order(cnt), data_direction, i)

        Next

    End Sub

    ''' <summary>
    ''' Later versions place WaterTemp, the two durations and FlushBeforeSunrise ahead of the same
    ''' day and order bytes, so the order of these calls fixes the buffer layout.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)

        Dim i As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_structNippleFlush.WaterTemp, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structNippleFlush.FlushingTimeDuration, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structNippleFlush.FlushingDelay, data_direction, i)
        Utilities.ElementConverterA(conv_buf, m_structNippleFlush.FlushBeforeSunrise, data_direction, i)
        For cnt = 0 To 6
            Utilities.ElementConverterA(conv_buf, m_structNippleFlush.Day(cnt), data_direction, i)
        Next

        For cnt = 0 To NumOfLine

            Utilities.ElementConverterA(conv_buf, m_structNippleFlush.Order(cnt), data_direction, i)

        Next

    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' The first metadata row's FieldName becomes the prefix that AddTemplateRowsToMDT uses
            ' for every expanded column name.
            m_columnName = MetadataTable.Rows(0).Item("FieldName").ToString()
            ' Uses the column count from SetRowsAndColsNum, so that call must come first; with 12
            ' order slots, each template becomes 13 rows.
            AddTemplateRowsToMDT(m_intTableTotalColumns, "Sys_NippleFlush_Template_Line")
            AddTemplateRowsToMDT(m_intTableTotalColumns, "Sys_NippleFlush_Template_Order")
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("SystemParameters", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try

    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 2
        ' One column per order slot plus the label column: 12 slots give 13 columns, and 10 give
        ' 11.
        m_intTableTotalColumns = m_structNippleFlush.Order.Count + 1
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""
        ' Edits to row 2 (the weekday row, appended after UpdateHelpArray runs) go only into the
        ' returned copy, and no row gets a range check here.
        If row_num <> 2 Then
            If help_array IsNot Nothing Then help_array(row_num, col_num) = value
        End If
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Return m_objCheckValidationResult
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        dg_table.Item(0, 0) = "PP_Nipple_Set0"
        dg_table.Item(1, 0) = "PP_Nipple_Set1"
        ' -9999 marks the columns of lines that are not installed; columns of installed lines are
        ' overwritten below.
        For i As Integer = 1 To m_intTableTotalColumns - 1
            dg_table.Item(0, i) = -9999
            dg_table.Item(1, i) = -9999

        Next
        For Each item As Integer In m_objWaterLinesInstalled
            dg_table.Item(0, item) = item
            dg_table.Item(1, item) = m_structNippleFlush.Order(item - 1)

        Next
        ' help_array is filled while the grid still has only the two line rows.
        UpdateHelpArray(dg_table)
        ' The row count grows on every call, so SetRowsAndColsNum must reset it to 2 before the
        ' next conversion; PrepareSecondaryMDT expects it to be 3.
        m_intTableTotalRows += 1
        dg_table.AddRow()

        ' Day(0) to Day(6) fill columns 0 to 6 of the new row, including column 0, which holds
        ' labels in the other rows.
        For i = 1 To 7
            dg_table.Item(m_intTableTotalRows - 1, i - 1) = m_structNippleFlush.Day(i - 1)
        Next

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Only installed lines are read back; other order slots keep their earlier values and
        ' CopyData sends them unchanged.
        For Each item As Integer In m_objWaterLinesInstalled
            m_structNippleFlush.Order(item - 1) = dg_table.Item(1, item)
        Next

        For i = 0 To 6
            ' Convert.ToByte throws on anything that is not a whole number from 0 to 255, and
            ' nothing here catches it.
            m_structNippleFlush.Day(i) = Convert.ToByte(dg_table.Item(2, i))
        Next

    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        ' Every cell gets the same range, from 0 to the slot count (10 or 12).
        m_objNumricMinMaxValue.MaxValue = m_structNippleFlush.Order.Count
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try

            CleanSecondaryMDTTable()
            AddRowToSecondaryMDTTable(0, 0, "Line", String.Empty, "Line")
            ' With the row count at 3 after conversion, this tags row 1 as Order and row 2 as
            ' WeekDays.
            AddRowToSecondaryMDTTable(m_intTableTotalRows - 2, m_intTableTotalRows - 2, "Order", String.Empty, "Order")
            AddRowToSecondaryMDTTable(m_intTableTotalRows - 1, m_intTableTotalRows - 1, "WeekDays", String.Empty, "WeekDays")


            ' Add template for Line (Up To NumberOfLine col)
            AddRowToSecondaryMDTTable(m_intTableTotalRows - 2, m_intTableTotalRows - 2, "Order", String.Empty, "Order", $"{"Sys_NippleFlush_Template_Line"}_1")
            For i As Integer = 1 To NumOfLine + 1
                If Not m_objWaterLinesInstalled.Contains(i) Then
                    AddRowToSecondaryMDTTable(m_intTableTotalRows - 2, m_intTableTotalRows - 2, "Order", String.Empty, "Order", $"{"Sys_NippleFlush_Template_Line"}_{i + 1}")
                End If
            Next

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("SystemParameters", "PrepareSecondaryMDT", 0, 0, ex.Message)
            Return False
        End Try

    End Function

    Protected Function AddTemplateRowsToMDT(ByVal numberOfDevices As Integer, ByVal templateName As String, Optional ByVal headerIndexes As List(Of Integer) = Nothing) As Boolean
        ' The first metadata row whose FieldName contains templateName is the template; it is
        ' cloned numberOfDevices times and then removed.
        Dim templateRow As DataRow = Me.MetadataTable.Select($"{"FieldName"} like '%{templateName}%'").FirstOrDefault()
        Dim fromCol As Integer = templateRow("FromCol")
        Dim i As Integer = Me.MetadataTable.Rows.IndexOf(templateRow)
        Dim count As Integer = 0

        For deviceNumber As Integer = 0 To numberOfDevices - 1
            Try
                Dim columnIndex As Short = Utilities.increase(fromCol)
                Dim newRow As DataRow = MetadataTable.NewRow()
                newRow.ItemArray = templateRow.ItemArray.Clone()
                ' Clones are named with the m_columnName prefix plus a 1-based number, for example
                ' _1 to _13 when there are 13 columns.
                newRow("FieldName") = m_columnName & "_" & (deviceNumber + 1)
                newRow("FromCol") = columnIndex
                newRow("ToCol") = columnIndex

                ' Each clone is inserted after the template's position, offset by count.
                Me.MetadataTable.Rows.InsertAt(newRow, i + 1 + Utilities.increase(count))
            Catch ex As Exception
                Utilities.WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString)
                Return False
            End Try
        Next

        Me.MetadataTable.Rows.Remove(templateRow)
        Return True
    End Function
    Public Structure Sys_NippleFlushing_Struct
        Public WaterTemp As Single
        Public FlushingTimeDuration As Short
        Public FlushingDelay As Short
        Public FlushBeforeSunrise As Short
        Public Day As Byte()
        Public Order As Byte()

        ''' <summary>
        ''' VB array bounds are inclusive, so Day holds 7 bytes and Order holds NumOfLine + 1.
        ''' </summary>
        Public Sub New(NumOfLine As Integer)
            Day = New Byte(6) {}
            Order = New Byte(NumOfLine) {}
        End Sub
    End Structure

End Class
