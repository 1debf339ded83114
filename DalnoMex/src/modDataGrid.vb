Imports System.Drawing
Imports System.Windows.Forms

Public Class DateTimePickerCell
    Private datagrid As DataGridView
    Private datatable As DataTable

    Public Sub New() ': uses c'tor for initialization only 
        combo = New DateTimePicker
    End Sub

    Public Sub u()
        datagrid = New DataGridView
        datatable = New DataTable
    End Sub
    Public Sub initialize(ByVal datagrid As DataGridView, ByVal datatable As DataTable)
        '
        ' Run This first each time a new datagrid is passed
        '
        Me.datagrid = datagrid

        Me.datatable = datatable
        ' ReDim takes an upper bound, so each array gets Count + 1 slots. CreatePicker grows them
        ' once combocount passes that bound.
        ReDim comboCellRow(datatable.Rows.Count)
        ReDim comboCellColumn(datatable.Columns.Count)
    End Sub

    Private combocount As Integer

    Public ReadOnly Property Count() As String
        Get
            'return combobox count (used mainly for deletion of combos)
            Return combocount
        End Get
    End Property
#Region "combobox validation"

    Dim comboCellRow() As Integer
    Dim comboCellColumn() As Integer

    Public Function GetComboCellRow(ByVal number As Integer) As Integer
        'returns the row in datagird which the combo is located in, used
        'when validating before updating the table in database.
        Return comboCellRow(number)
    End Function

    Public Function GetComboCellColumn(ByVal number As Integer) As Integer
        'returns the column in datagird which the combo is located in, used
        'when validating before updating the table in database.
        Return comboCellColumn(number)
    End Function

#End Region

    Dim combo As DateTimePicker

    Public Property TheDateTimePicker() As DateTimePicker
        Get
            Return combo
        End Get
        Set(ByVal value As DateTimePicker)
            combo = value
        End Set
    End Property

    Public Sub CreatePicker(ByVal row As Integer, ByVal column As Integer)

        Dim width As Integer = datagrid.Rows(row).Cells(column).Size.Width
        Dim height As Integer = datagrid.Rows(row).Cells(column).Size.Height

        ' A new picker is made once the current one sits in a grid, so each call places its own
        ' picker with its own tag.
        If combo.Parent IsNot Nothing Then combo = New DateTimePicker
        combo.Tag = "c" + combocount.ToString
        ' comboCellRow and comboCellColumn are indexed by the number in the tag, so initialize
        ' must have run first.
        If combocount > UBound(comboCellRow) Then ReDim Preserve comboCellRow(combocount)
        comboCellRow(combocount) = row
        If combocount > UBound(comboCellColumn) Then ReDim Preserve comboCellColumn(combocount)
        comboCellColumn(combocount) = column
        combocount = combocount + 1

        combo.Size = New Size(width, height)

        datagrid.Controls.Add(combo)
        DrawPicker(combo, row, column)
    End Sub
    Public Sub DrawPicker(ByRef combo As DateTimePicker, ByVal row As Integer, ByVal column As Integer)
        ' A top edge above the header line means the row has scrolled out of view, so the picker
        ' is hidden rather than drawn over the header.
        If CellY(row, column) < datagrid.ColumnHeadersHeight Then
            combo.Hide()
            Exit Sub
        End If
        combo.Refresh()
        combo.Show()

        If CellX(row, column) > 0 Then
            combo.Size = New Size(datagrid.Columns(column).Width, datagrid.Rows(row).Height)
            combo.Location = New Point(CellX(row, column) + datagrid.RowHeadersWidth, CellY(row, column))
        End If

        If CellX(row, column) <= 0 Then
            ' The column is partly scrolled off the left edge, so the width shrinks to where the
            ' next column starts. Width 100 scrolled 30 in: the next column starts at 70, so the
            ' width is 70.
            combo.Size = New Size(datagrid.Columns(column).Width - (datagrid.Columns(column).Width - CellX(row, column + 1)), datagrid.Rows(row).Height)
            ' The picker is pinned just right of the row headers while its column is partly
            ' hidden.
            combo.Location = New Point(datagrid.RowHeadersWidth, CellY(row, column))
        End If
        combo.Refresh()
        combo.Show()
    End Sub
    Private Function CellX(ByVal row As Integer, ByVal column As Integer) As Integer
        'find datagrid horizontal scroll value
        Dim temp As Integer

        Dim i As Integer = 0
        Dim ctrl As String = datagrid.Controls(i).ToString

        ' The text searched is each child control's ToString. A horizontal scrollbar's text ends
        ' with its value, e.g. "..., Value: 40". If no child's text contains "HScr", indexing past
        ' the last control throws.
        While InStr(ctrl, "HScr") = False
            ctrl = datagrid.Controls(i).ToString
            i = i + 1
        End While

        ' InStr is 1-based, so adding 7 skips past "Value: " to the first digit. Mid returns the
        ' rest of the text, which is then converted to Integer; "Value: 40" gives 40.
        i = InStr(ctrl, "Value:") + 7
        Dim hscroll As Integer = Mid(ctrl, i)

        If column > 0 Then
            For i = 0 To column - 1
                temp = temp + datagrid.Columns(i).Width
            Next
        End If

        ' The result is the cell's left edge relative to the data area, without the row header.
        ' Columns 100 and 80 wide, scrolled 30, column 2 gives 180 - 30 = 150. The row argument is
        ' not used.
        temp = temp - hscroll

        Return temp
    End Function

    Private Function CellY(ByVal row As Integer, ByVal column As Integer) As Integer
        Dim temp As Integer

        Dim i As Integer = 0
        Dim ctrl As String = datagrid.Controls(i).ToString

        ' Same scrollbar lookup as CellX, but for the vertical bar.
        While InStr(ctrl, "VScr") = False
            ctrl = datagrid.Controls(i).ToString
            i = i + 1
        End While

        i = InStr(ctrl, "Value:") + 7
        Dim Vscroll As Integer = Mid(ctrl, i)
        temp = datagrid.Columns(0).HeaderCell.Size.Height
        If row > 0 Then
            For i = 0 To row - 1
                temp = temp + datagrid.Rows(i).Height
            Next
        End If

        ' The result is the cell's top edge, including the column header. Header 25, rows 22 high,
        ' row 3, scrolled 22 gives 25 + 66 - 22 = 69.
        temp = temp - Vscroll

        Return temp
    End Function
    Public Function comboInControls(ByVal combotag As String) As DateTimePicker
        Dim i As Integer
        Dim found As Boolean = True
        Dim cmb As DateTimePicker = New DateTimePicker

        ' Loops until a tag matches. An unknown tag runs the index past the last control and
        ' throws.
        While found
            If datagrid.Controls(i).Tag <> Nothing Then
                If datagrid.Controls(i).Tag.ToString = combotag Then
                    found = False
                    cmb = datagrid.Controls(i)
                Else
                    i = i + 1
                End If
            Else
                i = i + 1
            End If
        End While

        Return cmb
    End Function

End Class

Public Class datagridFormat


    ' Holds datagrid string format

    Dim table(,) As String ' Holds the data
    Dim rowcount As Integer
    Dim colcount As Integer

    Public Sub Initialize(ByVal datatable As DataTable) '    


        rowcount = datatable.Rows.Count
        colcount = datatable.Columns.Count

        ' The bounds are inclusive, so the loops below also fill one extra row and column.
        ReDim table(rowcount, colcount)
    End Sub

    Default Public Property ColumnFormat(ByVal colnum As Integer) As String
        Get
            ' Reads only row 0, so a later RowFormat or CellFormat on row 0 changes what this
            ' returns.
            Return table(0, colnum)
        End Get
        Set(ByVal value As String)
            ' An out-of-range column is swallowed, leaving the formats unchanged.
            Try
                Dim i As Integer

                For i = 0 To rowcount
                    table(i, colnum) = value
                Next

            Catch ex As Exception
            End Try
        End Set
    End Property
  
    Public Property RowFormat(ByVal rownum As Integer) As String
        Get
            Return table(rownum, 0)
        End Get
        Set(ByVal value As String)
            Try
                Dim i As Integer

                For i = 0 To colcount
                    table(rownum, i) = value
                Next
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property CellFormat(ByVal rownum As Integer, ByVal colnum As Integer) As String
        Get
            Return table(rownum, colnum)
        End Get
        Set(ByVal value As String)
            table(rownum, colnum) = value
        End Set
    End Property

    Public Sub Reset()
        ' After Reset only cell (0,0) exists until Initialize runs again.
        ReDim table(0, 0)
    End Sub
End Class
Public Class datagridTable


    'Holds datagrid table object

    Dim dt As DataTable ' Holds the data


    Public Sub Initialize(ByRef table As DataTable)

        ' Keeps the caller's table object, so every edit here changes that same table.
        dt = table


    End Sub
    Public Sub Copy(ByVal table As DataTable)
        dt.Merge(table)
    End Sub

    Public Property TheDataTable() As DataTable
        Get
            Return (dt)
        End Get
        Set(ByVal Value As DataTable)
            ' Rows are replaced but the existing columns stay. Merging a copy keeps the source
            ' table detached.
            dt.Clear()
            dt.Merge(Value.Copy)
        End Set
    End Property

    Default Public Property Item(ByVal rownum As Integer, ByVal colnum As Integer, Optional ByVal InsertPos As Integer = -1) As Object
        Get
            Return dt.Rows(rownum)(colnum)
        End Get
        Set(ByVal value As Object)
            Try
                Dim row As DataRow

                If InsertPos >= 0 Then ' make sure new row is inserted in the right place 
                    ' and not added. In order for the ID:=Count+1 SQL statement to set the 
                    ' correct value.
                    row = dt.NewRow()
                    ' When InsertPos is given, rownum is ignored and the value goes into the new
                    ' blank row.
                    dt.Rows.InsertAt(row, InsertPos)
                    AddData(value, InsertPos, colnum)
                Else
                    ' Set Cell value
                    Dim celltype As String = dt.Rows(rownum)(colnum).GetType.ToString
                    If celltype = "System.DBNull" Then
                        AddData(value, rownum, colnum)
                    Else
                        AddData(value, rownum, colnum)
                    End If
                End If
            Catch ex As Exception
                Utilities.WriteErrorToFile("cDataGridTable", "Item", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            End Try
        End Set

    End Property

    ' A row's value: the grid's value column 1, which the alarm tables also read as Item(row, 1).
    Default Public Property Item(ByVal rownum As Integer) As Object
        Get
            Return Item(rownum, 1)
        End Get
        Set(ByVal value As Object)
            Item(rownum, 1) = value
        End Set
    End Property

    ''' <summary>
    ''' Which of a grid's tables a cell is in; this grid holds the details table alone.
    ''' </summary>
    Public Enum enDataTableType
        dtDetails
    End Enum

    Default Public Property Item(ByVal rownum As Integer, ByVal colnum As Integer, ByVal TableType As enDataTableType) As Object
        Get
            Return Item(rownum, colnum)
        End Get
        Set(ByVal value As Object)
            Item(rownum, colnum) = value
        End Set
    End Property

    Default Public Property Item(ByVal rownum As Integer, ByVal colname As String, Optional ByVal InsertPos As Integer = -1) As Object
        Get
            Return dt.Rows(rownum)(colname)
        End Get
        Set(ByVal value As Object)
            Try
                Dim row As DataRow

                If InsertPos >= 0 Then ' Insert a new row
                    row = dt.NewRow()
                    dt.Rows.InsertAt(row, InsertPos)
                    AddData(value, InsertPos, colname)
                Else
                    Dim celltype As String = dt.Rows(rownum)(colname).GetType.ToString
                    If celltype = "System.DBNull" Then
                        AddData(value, rownum, colname)
                    Else : AddData(value, rownum, colname)
                    End If
                End If
            Catch ex As Exception
                Utilities.WriteErrorToFile("cDataGridTable", "Item", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            End Try
        End Set
    End Property

    Public Sub AddData(ByVal data As Object, ByVal row As Integer, ByVal column As Integer)
        '
        ' Handles adding data
        '
        ' data - data to be added, pass database null if the need be
        ' row - row location
        ' column - column location


        Try
            If data.GetType Is GetType(Single) Then
                Dim floatnumber As Single

                floatnumber = data

                ' Single values are stored as their "G17" text. Any other value is stored as
                ' given.
                dt.Rows(row)(column) = floatnumber.ToString("G17")
            Else
                dt.Rows(row)(column) = data
            End If

        Catch ex As Exception
            Utilities.WriteErrorToFile("cDataGridTable", "AddData", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try

    End Sub

    Public Sub AddData(ByVal data As Object, ByVal row As Integer, ByVal column As Integer, ByVal SelectedLanguage As Lang)
        ' The cell keeps the value as given (a language key stays a key for the display to translate).
        AddData(data, row, column)
    End Sub

    Public Sub AddData(ByVal data As Object, ByVal row As Integer, ByVal column As Integer, ByRef NextRow As Integer)
        ' Fills one row after the other: NextRow is moved on to the row after this one.
        AddData(data, row, column)
        NextRow = row + 1
    End Sub

    Public Sub AddData(ByVal data As Object, ByVal row As Integer, ByVal columnname As String)

        '
        ' Handles adding data
        '
        ' data - data to be added, pass database null if the need be
        ' row - row location
        ' columnname - column name

        Try
            ' Unlike the index overload, Single values are not converted here.
            dt.Rows(row)(columnname) = data

        Catch ex As Exception
            Utilities.WriteErrorToFile("cDataGridTable", "AddData", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try

    End Sub

    Public Sub RemoveRow(ByVal rowNumber As Integer)
        Try
            ' Delete only marks a row that has been committed as deleted, so row indices do not
            ' shift. A row added since the last accept is removed at once.
            dt.Rows(rowNumber).Delete()
        Catch ex As Exception

        End Try
    End Sub

    Public Sub AddRow()

        Try
            Dim row As DataRow
            row = dt.NewRow
            dt.Rows.Add(row)
        Catch ex As Exception
            Utilities.WriteErrorToFile("cDataGridTable", "AddRow", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try

    End Sub

    Public Sub AddRows(ByVal num_of_rows As Integer)
        Dim i As Integer

        For i = 0 To num_of_rows - 1
            AddRow()
        Next

    End Sub

    Public Sub AddColumn(ByVal caption As String)
        '
        ' Column caption
        '
        Try
            ' A duplicate name throws, which is logged, and the column is not added.
            dt.Columns.Add(caption)
        Catch ex As Exception
            Utilities.WriteErrorToFile("cDataGridTable", "AddColumn", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
        End Try
    End Sub


    Public Sub AddColumns(ByVal num_of_columns As Integer)

        Try
            Dim i As Integer

            ' Default names are generated. If one add fails, the columns added before it remain.
            For i = 0 To num_of_columns - 1
                dt.Columns.Add()
            Next
        Catch ex As Exception

        End Try

    End Sub

    Public Sub Reset()
        ' Removes columns as well as rows.
        dt.Reset()
    End Sub

#Region " device array "
    Public Property ColumnName(ByVal ColumnIndex As Integer) As String
        Get
            Return dt.Columns(ColumnIndex).ColumnName
        End Get
        Set(ByVal value As String)
            dt.Columns(ColumnIndex).ColumnName = value
        End Set
    End Property
    Public Property ColumnName(ByVal NewColumnName As String) As String
        Get
            Return dt.Columns(NewColumnName).ColumnName
        End Get
        Set(ByVal value As String)
            dt.Columns(NewColumnName).ColumnName = value
        End Set
    End Property
    Public Function CopyOverRows(ByVal dtToCopy As DataTable) As Boolean
        ' Copy over cell data rows
        '
        ' Same as clear and merge , used in cellformatter popup form when
        ' user is not satisfied with changes and chooses to revert to original
        ' data
        '
        ' dtToCoPy - the data table which is to be copied over existing table
        '

        Try
            ' Reset drops the schema too, so the merge takes its columns from dtToCopy.
            dt.Reset()  ' reset table dara
            dt.Merge(dtToCopy) ' Copy over original table data
            Return True

        Catch ex As Exception
            Utilities.WriteErrorToFile("cDataGridTable", "CopyOverRows", 0, 0, ex.ToString, 0, False, "", Nothing, RNBL_ERRORS_CODES.ERROR_GENERAL_PROGRAM, Nothing)
            ' After a failure the table may be left empty.
            Return False
        End Try

    End Function


#End Region

End Class
