' Edits feed stock for command 54 as one Single, using a two-row grid: row 0 is a supply amount to
' add and row 1 is the inventory. Only the inventory is transferred. The supply row starts at 0
' and serves as input that CheckValidation adds into the inventory cell, which UpdateStruct then
' stores. All the work happens only in Table_Version 1.
Imports DalnoMex
Imports DalnoMex.Utilities
Imports SolnoLio

Public Class ManagementFeedInventory
    Inherits cTable

    Public Structure FeedInventory
        Dim f As Single
    End Structure

    Public m_structFeed As FeedInventory

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 54
        ' Caption keys are in row order: row 0 is the supply and row 1 is the inventory.
        m_listStrColumnsCaptionsKeys = New List(Of String)(New String() {"Feed Supply", "Feed Inventory"})

        ' Marks the table for upload conversion starting at column 1 and row 0, which is the value
        ' column of both rows.
        m_boolConvertDataForUpload = True
        m_intStartColumnIndexForConvertDataForUpload = 1
        m_intStartRowIndexForConvertDataForUpload = 0
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(data_direction As DataDirection)
        ElementConverter(conv_buf, m_structFeed.f, data_direction, 1, IsBigEndian)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' The supply is never stored, so this row starts again at 0 on each refresh.
        dg_table(0, 1) = 0
        dg_table(1, 1) = m_structFeed.f
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Table_Version = 1 Then
            UpdateStructVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateStructVer1(dg_table As datagridTable)
        ' Sends the inventory row, which validation has already raised by the supply. The cell is
        ' first rounded to an integer by Convert.ToInt32. Example: inventory 120 and supply 30 send 150.
        m_structFeed.f = Convert.ToInt32(dg_table(1, 1))
    End Sub

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        m_objCheckValidationResult.Reset(TableDataBeforeChange)
        Dim minVal As Object = 0
        Dim maxVal As Object = 0

        ' Non-numeric text, or a value for which CheckMinus returns 0, returns the reset result
        ' with no changes.
        If CheckMinus(value) = 0 Or IsNumeric(value) = False Then Return m_objCheckValidationResult

        Select Case row_num
            Case 0, 1
                minVal = 0
                maxVal = 99999
            Case Else
        End Select

        ' An in-range supply entry writes both rows, in the result changes and in help_array. Row
        ' 1 becomes the old row-1 value plus the entry, formatted with "0". Only the entered
        ' supply is range-checked, so an inventory of 99990 plus a supply of 50 puts 100040 in row
        ' 1.
        If (row_num = 0 AndAlso CheckMinMaxValue(value, minVal, maxVal) = True) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num) = Format(Val(value + Val(TableDataBeforeChange.Rows(row_num + 1).Item(col_num))), "0")

            help_array(row_num, col_num) = value
            help_array(row_num + 1, col_num) = Format(Val(value + Val(TableDataBeforeChange.Rows(row_num + 1).Item(col_num))), "0")
        ElseIf (1 = row_num AndAlso CheckMinMaxValue(value, minVal, maxVal) = True) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
            help_array(row_num, col_num) = value
        End If

        Return m_objCheckValidationResult
    End Function

End Class
