''' <summary>
''' Describes grids for a Windows Forms DataGridView: GridProperties gives row and column counts,
''' column alignments, per-cell type and read-only flags, the backing DataTable and the edited cell.
''' </summary>
Public Enum GridCellType As Integer
    TextBox
    ComboBox
    CheckBox
End Enum

Public Structure GridCellDefinition
    Dim CellRow As Integer
    Dim CellColumn As Integer
    Dim CellType As GridCellType
    Dim IsReadOnly As Boolean
End Structure

Public Structure GridProperties
    Dim TotalRows As Integer
    Dim TotalColumns As Integer
    Dim ColumnsAlignment As List(Of System.Windows.Forms.DataGridViewContentAlignment)
    Dim GridCellsDefinition As List(Of GridCellDefinition)
    Dim Data As DataTable
    Dim IsReadOnly As Boolean
    Dim EditedCellRow As Integer
    Dim EditedCellColumn As Integer
    Dim ShowColumnsHeaders As Boolean
    Dim ShowCaption As Boolean  '2107F45
    ''' <summary>
    ''' Holds further grids of this same structure; a Structure can contain this only because List
    ''' is a reference type.
    ''' </summary>
    Dim MoreGridData As List(Of GridProperties) '2107F45
End Structure
