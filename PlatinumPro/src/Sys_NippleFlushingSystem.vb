' Edits four scalar nipple-flush settings (water temperature, flushing time, flushing delay and
' the before-sunrise value), shown as rows 0 to 3 of a single value column. InitializeTable must
' run first to size the structure by memory version, because CopyData moves the full layout
' through conv_buf: the four scalars, seven day bytes and NumOfLine + 1 order bytes. The day and
' order bytes never appear in the grid and are written back as they were read. Temperature passes
' through TempToView for display and TempToTransmit for saving, and help_array keeps each cell's
' last accepted value for CheckValidation to restore.
Imports DalnoMex

Public Class Sys_NippleFlushingSystem
    Inherits cPlatinumProTable

    Public m_structNippleFlush As Sys_NippleFlushing_Struct

    Private m_columnName As String
    Private m_objWaterLinesInstalled As List(Of Short)
    ''' <summary>
    ''' Highest Order index: 11 from memory version 27 on, otherwise 9, giving 12 or 10 order bytes
    ''' in the buffer.
    ''' </summary>
    Private NumOfLine As Byte

    Public Sub New()
        ' Shares command ID 140 with Sys_NippleFlushing and sets no table name.
        m_intTableCommandID = 140
        _ShowColumnsHeader = False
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
        ' Offset i is shared by every call, so the order of the calls below fixes the buffer
        ' layout, whatever the Table_Version.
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
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("SystemParameters", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 4
        m_intTableTotalColumns = 2
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim min_value, max_value As Object
        min_value = 0
        max_value = 0
        m_objCheckValidationResult.Reset(TableDataBeforeChange)
        ' A nonzero result from the default check ends validation at once, returning the result
        ' object as that check left it.
        If (CheckDefaultValidation(value) <> 0) Then
            Return m_objCheckValidationResult
        End If

        ' Ranges: temperature 20 to 70 in display units, flushing time 0 to 250, delay 1 to 999.
        ' Row 3 (before sunrise) is checked only against the Short range it is stored in. Any other
        ' row is checked against 0 to 0.
        Select Case row_num
            Case 0
                min_value = TempToView(20)
                max_value = TempToView(70)
            Case 1
                min_value = 0
                max_value = 250
            Case 2
                min_value = 1
                max_value = 999
            Case 3
                min_value = Short.MinValue
                max_value = Short.MaxValue
        End Select


        ' On failure the cell goes back to help_array's last accepted value; on success that value
        ' is replaced, so a later failure restores the new one.
        If (Not Utilities.CheckMinMaxValue(value, min_value, max_value)) Then
            m_objCheckValidationResult.SetError(min_value, max_value, CheckValidErrorCodes.C_CHECK_VALID_OUT_OF_MINMAX, "LangKey_CheckValidMsg")
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            help_array(row_num, col_num) = value
        End If
        Return m_objCheckValidationResult
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        dg_table.Item(0, 1) = TempToView(m_structNippleFlush.WaterTemp)
        dg_table.Item(1, 1) = m_structNippleFlush.FlushingTimeDuration
        dg_table.Item(2, 1) = m_structNippleFlush.FlushingDelay
        dg_table.Item(3, 1) = m_structNippleFlush.FlushBeforeSunrise
        ' Seeds help_array with the values just shown, which CheckValidation restores on a range
        ' error.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' The displayed temperature passes through TempToTransmit before it is stored, while the
        ' Short fields take the cell values by implicit conversion, which throws if a value does
        ' not fit.
        m_structNippleFlush.WaterTemp = TempToTransmit(dg_table.Item(0, 1))
        m_structNippleFlush.FlushingTimeDuration = dg_table.Item(1, 1)
        m_structNippleFlush.FlushingDelay = dg_table.Item(2, 1)
        m_structNippleFlush.FlushBeforeSunrise = dg_table.Item(3, 1)
    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim min_value, max_value As Object
        min_value = 0
        max_value = 0
        ' Rows whose name matches no case below, such as the before-sunrise row, get a range of 0
        ' to 0.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        ' Also overwrites the shared validation result's changes and error fields.
        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""
        ' The range is chosen by the column-0 text up to its first '.'; for example,
        ' 'Sys_NippleFlush_FlushingDelay.x' selects 1 to 999.
        Dim MinMaxName As String = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)).Split(".")(0)
        Select Case MinMaxName
            Case "Sys_NippleFlush_WaterTemp"
                m_objNumricMinMaxValue.MaxValue = TempToView(70)
                m_objNumricMinMaxValue.MinValue = TempToView(20)
            Case "Sys_NippleFlush_FlushingTime"
                m_objNumricMinMaxValue.MaxValue = 250
                m_objNumricMinMaxValue.MinValue = 0
            Case "Sys_NippleFlush_FlushingDelay"
                m_objNumricMinMaxValue.MaxValue = 999
                m_objNumricMinMaxValue.MinValue = 1
        End Select

        Return m_objNumricMinMaxValue
    End Function


    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try

            ' No secondary metadata rows are added; the table is only cleared.
            CleanSecondaryMDTTable()
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("SystemParameters", "PrepareSecondaryMDT", 0, 0, ex.Message)
            Return False
        End Try

    End Function

    Public Structure Sys_NippleFlushing_Struct
        Public WaterTemp As Single
        Public FlushingTimeDuration As Short
        Public FlushingDelay As Short
        Public FlushBeforeSunrise As Short
        Public Day As Byte()
        Public Order As Byte()

        ''' <summary>
        ''' Day holds 7 bytes and Order holds NumOfLine + 1, matching the loops in CopyData.
        ''' </summary>
        Public Sub New(NumOfLine As Integer)
            Day = New Byte(6) {}
            Order = New Byte(NumOfLine) {}
        End Sub
    End Structure
End Class
