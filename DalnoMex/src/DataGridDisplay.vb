' Wraps a WinForms DataGridView together with a caption Label and a datagridFormat object, and
' offers indexed properties to size, align, colour and format cells, to swap cells for check box,
' combo, button or image cells, and to fill combo lists. Format strings are stored in the
' datagridFormat and then applied to numeric cell values through String.Format. The presentation
' and combo setters share two per-column lists: m_strArraySpecialColumnsText holds the widest
' sample text for a column, and m_intMaxCellWidthInPixel holds its pixel width, measured with the
' caption Label's Graphics. Initialize clears both lists. The grid, caption and format must be
' assigned before most members are used, and many setters swallow exceptions, so a bad index or
' wrong cell type simply leaves the grid unchanged.
Imports System.Drawing.Text
Imports System.Linq
Imports System.Data.OleDb
Imports Generic = System.Collections.Generic
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports System.Math
''' <summary>
''' Works on the caller's own grid, label and format objects, because these are reference types, so
''' every change made here shows on the caller's form.
''' </summary>
Public Class datagridDisplay
    Private m_objDataGridView As DataGridView
    Private m_lableObjGridHeader As Label
    Private m_objDataFridFormat As datagridFormat
    ''' <summary>
    ''' Maps a column index to sample text for that column: a date string or caller text from
    ''' ColumnSpecialPresentation, an empty placeholder from the combo presentations, and the widest
    ''' combo value from ComboCellList. SortedList.Add throws on a duplicate key, which is why each
    ''' Add is wrapped in Try. Callers see this same list through SpecialColumnsText.
    ''' </summary>
    Protected m_strArraySpecialColumnsText As New Generic.SortedList(Of Int32, String)
    ''' <summary>
    ''' Maps a column index to the largest pixel width measured so far for a value added to that
    ''' column's combo lists; it decides when the sample text above is replaced.
    ''' </summary>
    Private m_intMaxCellWidthInPixel As New Generic.SortedList(Of Int32, Int32)
    ''' <summary>
    ''' Holds the most recent measured width; it is overwritten on every combo fill.
    ''' </summary>
    Private m_intCellValueWidthInPixel As Int32
    ''' <summary>
    ''' Holds the size returned by the last MeasureString call; each GetStringLengthInPixel overload
    ''' overwrites it.
    ''' </summary>
    Private m_objSize As New SizeF
    ''' <summary>
    ''' Leaves the grid, caption and format unset, so TheDataGrid, TheCaption and TheDatagridFormat,
    ''' or Initialize, must supply them before any other member is used.
    ''' </summary>
    Public Sub New()

    End Sub
    Public Sub New(ByRef datagrid As DataGridView, ByRef caption As Label, ByRef gridformat As datagridFormat)
        m_objDataGridView = datagrid
        m_objDataFridFormat = gridformat
        m_lableObjGridHeader = caption
    End Sub
    ''' <summary>
    ''' Gives the caption the requested font and resets all per-column width tracking, so call it
    ''' before filling combos again. If no caption exists yet, a new Label is created, but it is not
    ''' placed on any form.
    ''' </summary>
    Public Sub Initialize(ByVal CaptionFontName As String, ByVal CaptionFontSize As Int32, ByVal CaptionFontStyle As FontStyle)
        If m_lableObjGridHeader IsNot Nothing Then
            ' Font.Size is a Single, so a default 8.25-point font compared with a requested size
            ' of 8 counts as different, and a new Font is built.
            If (TheCaption.Font.Name <> CaptionFontName Or TheCaption.Font.Size <> CaptionFontSize Or TheCaption.Font.Style <> CaptionFontStyle) Then
                TheCaption.Font = New Font(CaptionFontName, CaptionFontSize, CaptionFontStyle)
            End If
        Else
            TheCaption = New Label
            TheCaption.Font = New Font(CaptionFontName, CaptionFontSize, CaptionFontStyle)
        End If
        ' Emptying both per-column lists lets ColumnSpecialPresentation and the combo
        ' presentations add their keys again without a duplicate-key failure.
        m_strArraySpecialColumnsText.Clear()
        m_intMaxCellWidthInPixel.Clear()
        m_intCellValueWidthInPixel = 0
    End Sub
    ''' <summary>
    ''' Only swaps the grid reference; the per-column text and width lists keep their old entries.
    ''' </summary>
    Public Sub Initialize(ByRef datagrid As DataGridView)
        m_objDataGridView = New DataGridView
        m_objDataGridView = datagrid
    End Sub
    ''' <summary>
    ''' Reads and writes the caption Label directly, so it fails when no caption has been assigned.
    ''' </summary>
    Public Property CaptionText As String
        Get
            Return m_lableObjGridHeader.Text
        End Get
        Set(ByVal Value As String)
            m_lableObjGridHeader.Text = Value
        End Set
    End Property
    ''' <summary>
    ''' Default property, so a call such as display(2) = 120 sets column 2 to 120 pixels. A bad
    ''' index is ignored on set but throws on get.
    ''' </summary>
    Default Public Property ColumnWidth(ByVal colnum As Int32) As Int32
        Get
            Return m_objDataGridView.Columns.Item(colnum).Width
        End Get
        Set(ByVal value As Int32)
            Try
                m_objDataGridView.Columns.Item(colnum).Width = value
            Catch ex As Exception
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Sets the column's default cell style. A style set on an individual cell takes precedence
    ''' over it.
    ''' </summary>
    Public Property ColumnAlignment(ByVal colnum As Int32) As DataGridViewContentAlignment
        Get
            Return m_objDataGridView.Columns.Item(colnum).DefaultCellStyle.Alignment
        End Get
        Set(ByVal value As DataGridViewContentAlignment)
            Try
                m_objDataGridView.Columns.Item(colnum).DefaultCellStyle.Alignment = value
            Catch ex As Exception
            End Try

        End Set
    End Property
    Public Property TheDataGrid As DataGridView
        Get
            Return m_objDataGridView
        End Get
        Set(ByVal Value As DataGridView)
            m_objDataGridView = New DataGridView
            m_objDataGridView = Value
        End Set
    End Property
    Public Property TheCaption As Label
        Get
            Return m_lableObjGridHeader
        End Get
        Set(ByVal Value As Label)
            m_lableObjGridHeader = New Label
            m_lableObjGridHeader = Value
        End Set
    End Property

    Public Property TheDatagridFormat As datagridFormat
        Get
            Return m_objDataFridFormat
        End Get
        Set(ByVal Value As datagridFormat)
            m_objDataFridFormat = New datagridFormat
            m_objDataFridFormat = Value
        End Set
    End Property

    ''' <summary>
    ''' The getter delegates to the datagridFormat. The setter records the format there, then
    ''' re-renders the cell at once if its value is numeric.
    ''' </summary>
    Public Property CellFormat(ByVal rownum As Int32, ByVal colnum As Int32) As String
        Get
            Return m_objDataFridFormat.CellFormat(rownum, colnum)
        End Get
        Set(ByVal value As String)
            Dim TheFormat As String
            Dim TheFormatedValueAsSingle As Double
            Try
                ' Matches only the exact type name, so check box cells keep their Boolean values
                ' and are never turned into formatted text.
                If TheDataGrid.Rows(rownum).Cells(colnum).GetType.ToString = "System.Windows.Forms.DataGridViewCheckBoxCell" Then
                    Exit Property
                End If
                TheFormat = value
                ' An empty format falls back to "{0:0}", which rounds to a whole number; for
                ' example 3.6 is shown as "4".
                If TheFormat = "" Then
                    TheFormat = "{0:0}"
                End If
                m_objDataFridFormat.CellFormat(rownum, colnum) = TheFormat
                ' After formatting, the cell holds a String rather than a number; for example 2.5
                ' with "{0:0.00}" becomes "2.50". A later call still works because IsNumeric
                ' accepts that text.
                If IsNumeric(TheDataGrid.Rows(rownum).Cells(colnum).Value) Then
                    ' The value passes through Double, which keeps about fifteen significant digits.
                    TheFormatedValueAsSingle = TheDataGrid.Rows(rownum).Cells(colnum).Value
                    TheDataGrid.Rows(rownum).Cells(colnum).Value = String.Format(TheFormat.ToString, TheFormatedValueAsSingle)
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    ''' <summary>
    ''' The getter reports only the format of row 0. The setter runs CellFormat on every grid row,
    ''' and each row handles its own failures.
    ''' </summary>
    Public Property ColumnFormat(ByVal colnum As Int32) As String
        Get
            Return CellFormat(0, colnum)
        End Get
        Set(ByVal value As String)
            Dim i As Int32
            Try
                For i = 0 To TheDataGrid.Rows.Count - 1
                    CellFormat(i, colnum) = value
                Next i
            Catch ex As Exception
            End Try
        End Set
    End Property
    ''' <summary>
    ''' The getter reads the colour of the first cell. The setter colours each cell's own style,
    ''' which overrides the row and column defaults.
    ''' </summary>
    Public Property RowColor(ByVal rownum As Int32) As Color
        Get
            Return m_objDataGridView.Rows(rownum).Cells(0).Style.BackColor
        End Get
        Set(ByVal value As Color)
            Dim i As Int32
            For i = 0 To m_objDataGridView.Columns.Count - 1
                Try
                    m_objDataGridView.Rows(rownum).Cells(i).Style.BackColor = value
                Catch ex As Exception

                End Try
            Next i
        End Set
    End Property

    ''' <summary>
    ''' Stores sample text for a column, which other code reads through SpecialColumnsText.
    ''' DateColumn stores today's date formatted as day, abbreviated month and four-digit year;
    ''' TextColumn stores the caller's longest expected text. Because of the duplicate-key Try, the
    ''' first registration for a column is kept, and any other enum value does nothing.
    ''' </summary>
    Public WriteOnly Property ColumnSpecialPresentation(ByVal colnum As Int32, ByVal LongestTextShowOnField As String) As Column_Special_Presentation
        Set(ByVal Value As Column_Special_Presentation)
            Dim strColumnCaption As String
            Select Case Value
                Case Column_Special_Presentation.DateColumn
                    Try
                        strColumnCaption = String.Format("{0:dd-MMM-yyyy}", Now.Date)
                        m_strArraySpecialColumnsText.Add(colnum, strColumnCaption)
                    Catch ex As Exception
                    End Try
                Case Column_Special_Presentation.TextColumn
                    Try
                        m_strArraySpecialColumnsText.Add(colnum, LongestTextShowOnField)
                    Catch ex As Exception

                    End Try
            End Select
        End Set
    End Property
    ''' <summary>
    ''' The value passed in is only a template: its runtime type picks which kind of cell replaces
    ''' each cell in the column, and the template itself is never placed in the grid. DataSource is
    ''' read as a DataTable, so any other data source fails the cast and the failure is swallowed.
    ''' The getter returns the cell in row 0.
    ''' </summary>
    Public Property ColumnPresentation(ByVal colnum As Int32) As DataGridViewCell
        Get
            Return m_objDataGridView.Rows(0).Cells(colnum)
        End Get
        Set(ByVal Value As DataGridViewCell)
            Dim i As Int32
            Dim dt As DataTable
            Try
                Select Case Value.GetType.ToString
                    Case "System.Windows.Forms.DataGridViewCheckBoxCell"
                        If Not m_objDataGridView.DataSource Is Nothing Then
                            dt = New DataTable
                            dt = m_objDataGridView.DataSource
                            ' Grid rows are matched to DataTable rows by index, so this expects
                            ' the grid to show the table in its own order; the grid's new row has
                            ' no table row.
                            For i = 0 To dt.Rows.Count - 1
                                ' Converts each column value to a Boolean before check box cells
                                ' are attached. Numeric values become False when they equal zero
                                ' and True otherwise, so "0" gives False while "2" and -1 give
                                ' True. Any other value is True only when its text is exactly
                                ' "True".
                                If IsNumeric(dt.Rows(i).Item(colnum)) Then
                                    If Convert.ToSingle((dt.Rows(i).Item(colnum))) <> 0 Then
                                        dt.Rows(i).Item(colnum) = True
                                    Else
                                        dt.Rows(i).Item(colnum) = False
                                    End If
                                Else
                                    If dt.Rows(i).Item(colnum).ToString = "True" Then
                                        dt.Rows(i).Item(colnum) = True
                                    Else
                                        dt.Rows(i).Item(colnum) = False
                                    End If
                                End If
                            Next i

                            ' The array is sized by the grid's row count, which may include the
                            ' new-row line. Each cell is replaced with a fresh check box cell that
                            ' then shows the Boolean value bound to it.
                            Dim chkCol(m_objDataGridView.Rows.Count - 1) As DataGridViewCheckBoxCell
                            For i = 0 To m_objDataGridView.Rows.Count - 1
                                chkCol(i) = New DataGridViewCheckBoxCell()
                                m_objDataGridView.Rows(i).Cells(colnum) = chkCol(i)
                            Next i
                        End If
                    ' Seeds each combo cell with a single item holding the cell's current value as
                    ' text, so the bound value is valid for the combo. Only rows that exist in the
                    ' DataTable get a new cell.
                    Case "System.Windows.Forms.DataGridViewComboBoxCell"
                        If Not m_objDataGridView.DataSource Is Nothing Then
                            Dim cbCol(m_objDataGridView.Rows.Count - 1) As DataGridViewComboBoxCell
                            dt = New DataTable
                            dt = m_objDataGridView.DataSource
                            'special column combo to show combo text
                            Try
                                m_strArraySpecialColumnsText.Add(colnum, "")
                            Catch ex As Exception
                            End Try
                            For i = 0 To dt.Rows.Count - 1
                                cbCol(i) = New DataGridViewComboBoxCell
                                cbCol(i).Items.Add(dt.Rows(i).Item(colnum).ToString)
                                m_objDataGridView.Rows(i).Cells(colnum) = cbCol(i)
                            Next i
                        End If
                    ' Replaces the column's cell in every grid row with a button cell.
                    Case "System.Windows.Forms.DataGridViewButtonCell"
                        If Not m_objDataGridView.DataSource Is Nothing Then
                            Dim btnCol(m_objDataGridView.Rows.Count - 1) As DataGridViewButtonCell
                            dt = New DataTable
                            dt = m_objDataGridView.DataSource
                            For i = 0 To m_objDataGridView.Rows.Count - 1
                                btnCol(i) = New DataGridViewButtonCell()
                                m_objDataGridView.Rows(i).Cells(colnum) = btnCol(i)
                            Next i
                        End If
                    ' Setting ValueIsIcon makes these cells treat their values as Icons rather
                    ' than Images.
                    Case "System.Windows.Forms.DataGridViewImageCell"
                        If Not m_objDataGridView.DataSource Is Nothing Then
                            Dim imgCol(m_objDataGridView.Rows.Count - 1) As DataGridViewImageCell
                            dt = New DataTable
                            dt = m_objDataGridView.DataSource
                            For i = 0 To m_objDataGridView.Rows.Count - 1
                                imgCol(i) = New DataGridViewImageCell()
                                imgCol(i).ValueIsIcon = True
                                m_objDataGridView.Rows(i).Cells(colnum) = imgCol(i)
                            Next i
                        End If
                End Select
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Changes the presentation of a single cell; the runtime type of the value passed in is
    ''' matched by its full type name. The getter returns the cell object itself, not its value.
    ''' </summary>
    Public Property CellPresentation(ByVal rownum As Int32, ByVal colnum As Int32) As Object
        Get
            Return m_objDataGridView.Rows(rownum).Cells(colnum)
        End Get
        Set(ByVal Value As Object)
            Dim dt As DataTable
            Dim cbCol As DataGridViewComboBoxCell
            Dim dtp As DateTimePickerCell
            Dim chkCol As DataGridViewCheckBoxCell
            Dim dtpValueCell As DateTimePicker
            dtpValueCell = New DateTimePicker
            Try
                Select Case Value.GetType.ToString
                    ' Hands the grid and its DataTable to the picker cell, then shows a short date
                    ' read from table row rownum in that column.
                    Case "PlatiNetBreeder.DateTimePickerCell"
                        dt = m_objDataGridView.DataSource
                        dtp = New DateTimePickerCell
                        dtp.initialize(m_objDataGridView, dt)
                        dtp.CreatePicker(rownum - 1, colnum)
                        dtp.TheDateTimePicker.Format = DateTimePickerFormat.Short
                        dtp.TheDateTimePicker.Value = dt.Rows(rownum).Item(colnum)
                    ' Works like the combo branch of ColumnPresentation for a single cell: it
                    ' registers the column placeholder and seeds one item with the current value.
                    Case "System.Windows.Forms.DataGridViewComboBoxCell"
                        If Not m_objDataGridView.DataSource Is Nothing Then
                            dt = New DataTable
                            dt = m_objDataGridView.DataSource
                            'special column combo to show combo text
                            Try
                                m_strArraySpecialColumnsText.Add(colnum, "")
                            Catch ex As Exception
                            End Try
                            cbCol = New DataGridViewComboBoxCell
                            cbCol.Items.Add(dt.Rows(rownum).Item(colnum).ToString)
                            m_objDataGridView.Rows(rownum).Cells(colnum) = cbCol
                        End If
                    Case "System.Windows.Forms.DataGridViewCheckBoxCell"
                        If Not m_objDataGridView.DataSource Is Nothing Then
                            dt = New DataTable
                            dt = m_objDataGridView.DataSource
                            ' Convert.ToSingle throws on DBNull or on non-numeric text, and the
                            ' outer Try then leaves the cell unchanged. A value of "1" becomes
                            ' True and 0 becomes False.
                            If Convert.ToSingle((dt.Rows(rownum).Item(colnum))) <> 0 Then
                                dt.Rows(rownum).Item(colnum) = True
                            Else
                                dt.Rows(rownum).Item(colnum) = False
                            End If
                            chkCol = New DataGridViewCheckBoxCell()
                            m_objDataGridView.Rows(rownum).Cells(colnum) = chkCol
                        End If
                End Select
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The getter reports only column 0's format. The setter applies the format across all columns,
    ''' and CellFormat still skips check box cells.
    ''' </summary>
    Public Property RowFormat(ByVal rownum As Int32) As String
        Get
            Return CellFormat(rownum, 0)
        End Get
        Set(ByVal value As String)
            Dim i As Int32
            For i = 0 To m_objDataGridView.Columns.Count - 1
                Try
                    CellFormat(rownum, i) = value
                Catch ex As Exception
                End Try
            Next i
        End Set
    End Property
    ''' <summary>
    ''' Adds Value to a combo cell's item list and keeps the column's widest text current. The cell
    ''' must already be a DataGridViewComboBoxCell, and the column must already have a text entry
    ''' from a combo presentation; otherwise the lookup throws, the Try swallows it, and nothing is
    ''' added. For example, "Red" at 20 px creates a width of 20 and fills the empty text entry;
    ''' "Yellow" at 38 px then replaces both; "Blue" at 24 px changes neither.
    ''' </summary>
    Public Property ComboCellList(ByVal rownum As Int32, ByVal colnum As Int32) As Object
        Get
            Return m_objDataGridView.Rows(rownum).Cells(colnum).Value
        End Get
        Set(ByVal Value As Object)
            Dim objGridCellCombo As DataGridViewComboBoxCell
            Dim dtTabl As New DataTable
            Try
                dtTabl = m_objDataGridView.DataSource
                objGridCellCombo = New DataGridViewComboBoxCell
                objGridCellCombo = m_objDataGridView.Rows(rownum).Cells(colnum)
                'find cell length and portion max cell length for displaing field text
                m_intCellValueWidthInPixel = GetStringLengthInPixel(Value, m_objDataGridView.Font)
                If m_intMaxCellWidthInPixel.Keys.Contains(colnum) = False Then
                    m_intMaxCellWidthInPixel.Add(colnum, m_intCellValueWidthInPixel)
                End If
                If (m_intMaxCellWidthInPixel.Item(colnum) < m_intCellValueWidthInPixel) Or (m_strArraySpecialColumnsText.Item(colnum) = "") Then
                    m_strArraySpecialColumnsText.Item(colnum) = Value
                    If (m_intMaxCellWidthInPixel.Item(colnum) < m_intCellValueWidthInPixel) Then
                        m_intMaxCellWidthInPixel.Item(colnum) = m_intCellValueWidthInPixel
                    End If
                End If

                ' A cell with no bound value has no seeded item to replace, so Value is simply
                ' appended.
                If IsDBNull(dtTabl.Rows(rownum).Item(colnum)) Then
                    objGridCellCombo.Items.Add(Value)
                    Exit Property
                End If
                ' When Value equals the bound value, the first item (the one the combo
                ' presentation seeded) is removed and Value is added at the end, so the bound
                ' value is listed once. If the list is empty, nothing is added in this case.
                If Value = dtTabl.Rows(rownum).Item(colnum) Then
                    If objGridCellCombo.Items.Count > 0 Then
                        objGridCellCombo.Items.RemoveAt(0)
                        objGridCellCombo.Items.Add(Value)
                    End If
                Else
                    objGridCellCombo.Items.Add(Value)
                End If
            Catch ex As Exception

            End Try
        End Set
    End Property

    ''' <summary>
    ''' Always appends Value, even when it duplicates an existing item. The column's text entry is
    ''' updated only when Value measures wider than any earlier value. For the first value in a
    ''' column, the new width entry equals its own measurement, so the text entry stays as it was.
    ''' Assigning through Item adds the text key if it is missing.
    ''' </summary>
    Public Property ComboCellListNoRunOver(ByVal rownum As Int32, ByVal colnum As Int32) As Object
        Get
            Return m_objDataGridView.Rows(rownum).Cells(colnum).Value
        End Get
        Set(ByVal Value As Object)
            Dim objGridCellCombo As DataGridViewComboBoxCell
            Dim dtTabl As New DataTable
            Try
                dtTabl = m_objDataGridView.DataSource
                objGridCellCombo = New DataGridViewComboBoxCell
                objGridCellCombo = m_objDataGridView.Rows(rownum).Cells(colnum)
                objGridCellCombo.Items.Add(Value)
                ' A failure while measuring or recording width is contained here, and the item
                ' added above stays in the list.
                Try
                    m_intCellValueWidthInPixel = GetStringLengthInPixel(Value, m_objDataGridView.Font)
                    ' A width entry is created the first time a column is seen. Value has already
                    ' been added to the combo.
                    If m_intMaxCellWidthInPixel.ContainsKey(colnum) = False Then
                        m_intMaxCellWidthInPixel.Add(colnum, m_intCellValueWidthInPixel)
                    End If
                    If m_intMaxCellWidthInPixel.Item(colnum) < m_intCellValueWidthInPixel Then
                        m_strArraySpecialColumnsText.Item(colnum) = Value
                        m_intMaxCellWidthInPixel.Item(colnum) = m_intCellValueWidthInPixel
                    End If
                Catch ex As Exception
                End Try
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' For combo cells the getter returns the position of the current value in the item list, or -1
    ''' if it is absent, rather than the value itself; for example, items "A" and "B" with value "B"
    ''' give 1. Other cells return their raw value, and any failure returns DBNull.Value. The setter
    ''' always writes the raw value.
    ''' </summary>
    Public Property Item(ByVal rownum As Int32, ByVal colnum As Int32) As Object
        Get
            Dim objGridCellCombo As DataGridViewComboBoxCell
            Dim comboCellValue As String
            Try
                If m_objDataGridView.Rows(rownum).Cells(colnum).GetType.ToString = "System.Windows.Forms.DataGridViewComboBoxCell" Then
                    objGridCellCombo = New DataGridViewComboBoxCell
                    objGridCellCombo = m_objDataGridView.Rows(rownum).Cells(colnum)
                    comboCellValue = m_objDataGridView.Rows(rownum).Cells(colnum).Value
                    Return objGridCellCombo.Items.IndexOf(comboCellValue)
                Else
                    Return m_objDataGridView.Rows(rownum).Cells(colnum).Value
                End If

            Catch ex As Exception
                Return DBNull.Value
            End Try
        End Get
        Set(ByVal Value As Object)
            Try
                m_objDataGridView.Rows(rownum).Cells(colnum).Value = Value
            Catch ex As Exception
            End Try
        End Set
    End Property
    ''' <summary>
    ''' Returns the field itself, so changes a caller makes to the list also change the data this
    ''' class uses.
    ''' </summary>
    Public ReadOnly Property SpecialColumnsText As Generic.SortedList(Of Int32, String)
        Get
            Return m_strArraySpecialColumnsText
        End Get
    End Property

    ''' <summary>
    ''' Ignores Value. It empties the combo cell by removing index 0 as many times as there were
    ''' items when the loop began.
    ''' </summary>
    Public Property ComboCellListClear(ByVal rownum As Int32, ByVal colnum As Int32) As Object
        Get
            Return m_objDataGridView.Rows(rownum).Cells(colnum).Value
        End Get
        Set(ByVal Value As Object)

            Try
                Dim objGridCellCombo As New DataGridViewComboBoxCell
                objGridCellCombo = m_objDataGridView.Rows(rownum).Cells(colnum)
                If objGridCellCombo.Items.Count > 0 Then
                    For i As Int16 = 0 To objGridCellCombo.Items.Count - 1
                        objGridCellCombo.Items.RemoveAt(0)
                    Next i
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Sets the caption text and colours (both colours are ARGB integers, as produced by
    ''' Color.ToArgb) and places the caption directly above the grid, matching its width. Grid and
    ''' label locations are relative to their parents, so both should share a container. Example: a
    ''' grid at (10,100), 300 wide, with cap_height 20, gives a 300x20 caption at (10,80). If the
    ''' text needs more than 300 px, the caption becomes 300x40 at (10,60).
    ''' </summary>
    Public Sub ConfigureTheGridCaption(ByVal cap_height As Int32, ByVal CaptionText As String, ByVal CaptionBackColor As Int32, ByVal CaptionForeColor As Int32)
        Dim l_x As Int32
        Dim l_y As Int32
        Dim l_width As Int32
        Dim l_height As Int32
        Try
            Me.CaptionText = CaptionText
            TheCaption.BackColor = Color.FromArgb(CaptionBackColor)
            TheCaption.ForeColor = Color.FromArgb(CaptionForeColor)
            l_height = cap_height
            m_lableObjGridHeader.AutoSize = False
            l_x = m_objDataGridView.Location.X
            l_y = m_objDataGridView.Location.Y
            l_width = m_objDataGridView.Width
            m_lableObjGridHeader.Height = l_height
            m_lableObjGridHeader.Width = l_width
            m_lableObjGridHeader.Location = New Point(l_x, l_y - l_height)
            ' Briefly turning AutoSize on lets the label take the natural width of its text, and
            ' that width decides between one and two caption lines.
            m_lableObjGridHeader.AutoSize = True
            If m_lableObjGridHeader.Width > l_width Then
                m_lableObjGridHeader.AutoSize = False
                m_lableObjGridHeader.Height = cap_height * 2
                m_lableObjGridHeader.Width = l_width
                ' The new height shifts the top upward so the caption's bottom edge stays on the
                ' grid's top edge.
                m_lableObjGridHeader.Location = New Point(l_x, l_y - m_lableObjGridHeader.Height)
            Else
                m_lableObjGridHeader.AutoSize = False
                m_lableObjGridHeader.Height = cap_height
                m_lableObjGridHeader.Width = l_width
                m_lableObjGridHeader.Location = New Point(l_x, l_y - m_lableObjGridHeader.Height)
            End If
            m_lableObjGridHeader.TextAlign = ContentAlignment.MiddleCenter
            m_lableObjGridHeader.Visible = True
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Measures through the caption Label's Graphics, so a caption must be assigned. The Single
    ''' width converts to Int32 with round-half-to-even, so 37.6 gives 38 and 36.5 gives 36.
    ''' </summary>
    Public Function GetStringLengthInPixel(ByVal TheString As String, ByVal TheStringFont As Font) As Int32
        Using Graph As Graphics = m_lableObjGridHeader.CreateGraphics
            m_objSize = Graph.MeasureString(TheString, TheStringFont)
        End Using
        Return m_objSize.Width
    End Function
    ''' <summary>
    ''' Same measurement, but it always uses the grid's font.
    ''' </summary>
    Public Function GetStringLengthInPixel(ByVal TheString As String) As Int32
        Using Graph As Graphics = m_lableObjGridHeader.CreateGraphics
            m_objSize = Graph.MeasureString(TheString, m_objDataGridView.Font)
        End Using
        Return m_objSize.Width
    End Function
    ''' <summary>
    ''' Returns the whole control width, including any borders and scroll bars.
    ''' </summary>
    Public Function ActualGridWidth() As Int32
        Return m_objDataGridView.Width
    End Function
    ''' <summary>
    ''' Uses the same layout steps as the overload above, but leaves the caption's text, colours and
    ''' visibility unchanged.
    ''' </summary>
    Public Sub ConfigureTheGridCaption(ByVal cap_height As Int32)
        Dim l_x As Int32
        Dim l_y As Int32
        Dim l_width As Int32
        Dim l_height As Int32
        Try
            l_height = cap_height
            m_lableObjGridHeader.AutoSize = False
            l_x = m_objDataGridView.Location.X
            l_y = m_objDataGridView.Location.Y
            l_width = m_objDataGridView.Width
            m_lableObjGridHeader.Height = l_height
            m_lableObjGridHeader.Width = l_width
            m_lableObjGridHeader.Location = New Point(l_x, l_y - l_height)
            m_lableObjGridHeader.AutoSize = True
            If m_lableObjGridHeader.Width > l_width Then
                m_lableObjGridHeader.AutoSize = False
                m_lableObjGridHeader.Height = cap_height * 2
                m_lableObjGridHeader.Width = l_width
                m_lableObjGridHeader.Location = New Point(l_x, l_y - m_lableObjGridHeader.Height)
            Else
                m_lableObjGridHeader.AutoSize = False
                m_lableObjGridHeader.Height = cap_height
                m_lableObjGridHeader.Width = l_width
                m_lableObjGridHeader.Location = New Point(l_x, l_y - m_lableObjGridHeader.Height)
            End If
            m_lableObjGridHeader.TextAlign = ContentAlignment.MiddleCenter
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Colours the whole row MediumPurple and makes it read-only, but centres, whitens and bolds
    ''' only the given column's cell, which therefore serves as the title cell. The bold font is
    ''' derived from the grid's font.
    ''' </summary>
    Public Sub SetRowAsHeader(ByVal row As Int32, ByVal column As Int32)
        Try
            RowColor(row) = Color.MediumPurple
            TheDataGrid.Rows(row).ReadOnly = True
            TheDataGrid.Rows(row).Cells(column).Style.Alignment = DataGridViewContentAlignment.MiddleCenter
            TheDataGrid.Rows(row).Cells(column).Style.ForeColor = Color.White
            TheDataGrid.Rows(row).Cells(column).Style.Font = New Font(TheDataGrid.Font, FontStyle.Bold)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Adds the heights of the first num_of_rows rows to the column header height, plus 16 px when
    ''' a horizontal scroll bar is present. Example: five 22-px rows with a 23-px header give 133,
    ''' or 149 with ScrollBars.Both. If num_of_rows exceeds the row count, the partial row sum is
    ''' returned without the header.
    ''' </summary>
    Public Function CalcGridHeight(ByVal num_of_rows As Int32, ByVal scroll_type As ScrollBars) As Int32
        Dim i As Int32
        Dim H As Int32
        H = 0
        Try
            For i = 0 To num_of_rows - 1
                H = H + m_objDataGridView.Rows(i).Height
            Next i
            H = H + m_objDataGridView.ColumnHeadersHeight
            Select Case scroll_type
                Case ScrollBars.Both
                    Return H + 16
                Case ScrollBars.Horizontal
                    Return H + 16
                Case Else
                    Return H
            End Select
        Catch ex As Exception
            Return H
        End Try
    End Function
    ''' <summary>
    ''' Adds the widths of the first num_of_cols columns, plus 18 px when a vertical scroll bar is
    ''' present; row headers are not counted. Example: widths 100, 80 and 60 give 240, or 258 with
    ''' ScrollBars.Vertical. If num_of_cols is too large, the partial sum is returned.
    ''' </summary>
    Public Function CalcGridWidth(ByVal num_of_cols As Int32, ByVal scroll_type As ScrollBars) As Int32
        Dim i As Int32
        Dim W As Int32
        W = 0
        Try
            For i = 0 To num_of_cols - 1
                W = W + m_objDataGridView.Columns(i).Width
            Next i
            Select Case scroll_type
                Case ScrollBars.Both
                    Return W + 18
                Case ScrollBars.Vertical
                    Return W + 18
                Case Else
                    Return W
            End Select
        Catch ex As Exception
            Return W
        End Try
    End Function
    ''' <summary>
    ''' Applies one sort mode to the first num_of_cols columns; a missing column is skipped without
    ''' affecting the others.
    ''' </summary>
    Public Sub Sortable(ByVal num_of_cols As Int32, ByVal allow_sort As DataGridViewColumnSortMode)
        Dim x As Int32
        For x = 0 To num_of_cols - 1
            Try
                m_objDataGridView.Columns(x).SortMode = allow_sort
            Catch ex As Exception
            End Try
        Next
    End Sub
    ''' <summary>
    ''' Ignores indices at or beyond the column count. Unlike most members here, any other failure
    ''' is not caught.
    ''' </summary>
    Public Sub RemoveColumn(ByVal ColumnIndex As Int32)
        If m_objDataGridView.Columns.Count > ColumnIndex Then
            m_objDataGridView.Columns.RemoveAt(ColumnIndex)
        End If
    End Sub
    ''' <summary>
    ''' Matches the column's Name and does nothing when no column has that name.
    ''' </summary>
    Public Sub RemoveColumn(ByVal ColumnName As String)
        If m_objDataGridView.Columns.Contains(ColumnName) = True Then
            m_objDataGridView.Columns.Remove(ColumnName)
        End If
    End Sub

End Class
