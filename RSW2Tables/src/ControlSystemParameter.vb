' Moves a single record of system settings between conv_buf and a two-column, eight-row grid with
' no column headers. CopyData sets the buffer order of nine values. The grid uses a different row
' order and leaves out Midnight, so Midnight keeps the value from the last buffer read when the
' structure is written back. GetMinMaxValue links one row's upper bound to another row's value,
' and PrepareMDT trims the send-to table based on the feed-by-quantity flag. All data paths act
' only for Table_Version 3.
Imports DalnoMex

Public Class ControlSystemParameter
    Inherits SolnoLio.cRSW2Table


    Structure SystemParameter_Struct
        Dim Resume_time As Byte
        Dim Midnight As Byte
        Dim kg_lb As Byte
        Dim Feed_By_Qty As Byte
        Dim Feed_Cycle As Byte
        Dim Min_Fill As Single
        ''' <summary>
        ''' Two-element array; VBFixedArray only declares the size, so the array exists only after
        ''' Initialize runs.
        ''' </summary>
        <VBFixedArray(1)> Dim Low_Limit As Single()
        Dim Fill_Detection As Single

        Public Sub Initialize()
            ReDim Low_Limit(1)
        End Sub

    End Structure

    Dim m_structParameter_Struct As New SystemParameter_Struct
    Public ReadOnly Property FeedByQty As Byte
        Get
            Return m_structParameter_Struct.Feed_By_Qty
        End Get
    End Property
    Public ReadOnly Property FeedCycle As Byte
        Get
            Return m_structParameter_Struct.Feed_Cycle
        End Get
    End Property

    Sub New()
        MyBase.new()
        ' Must run before CopyData or the grid methods index Low_Limit(0) and Low_Limit(1).
        m_structParameter_Struct.Initialize()
        m_intTableCommandID = 13 '&HD Read parameter setting
        Me._ShowColumnsHeader = False
        Me.enable_send_to = True
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

        If Me.Table_Version = 3 Then
            CopyDataVer3(data_direction)
        End If

    End Sub
    Private Sub CopyDataVer3(ByVal data_direction As DalnoMex.DataDirection)

        ' The field order here is the buffer layout: five Byte values, then Min_Fill, the two
        ' Low_Limit entries and Fill_Detection, all passed through one shared index that starts at
        ' 1.
        Dim index As Integer = 1

        ElementConverter(conv_buf, m_structParameter_Struct.Resume_time, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, m_structParameter_Struct.Midnight, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, m_structParameter_Struct.kg_lb, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, m_structParameter_Struct.Feed_By_Qty, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, m_structParameter_Struct.Feed_Cycle, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, m_structParameter_Struct.Min_Fill, data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, m_structParameter_Struct.Low_Limit(0), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, m_structParameter_Struct.Low_Limit(1), data_direction, index, Me.IsBigEndian)
        ElementConverter(conv_buf, m_structParameter_Struct.Fill_Detection, data_direction, index, Me.IsBigEndian)


    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        Me.m_intTableTotalRows = 8
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        If Me.Table_Version = 3 Then
            UpdateDataGridVer3(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer3(ByRef dg_table As DalnoMex.datagridTable)
        ' Rows are placed by fixed number in column 1. Their order differs from the buffer order,
        ' so UpdateStructVer3 must use the same row numbers to read each value back into the right
        ' field.
        Dim col_num As Integer = 1

        dg_table.AddData(m_structParameter_Struct.Min_Fill, 0, col_num)
        dg_table.AddData(m_structParameter_Struct.Resume_time, 1, col_num)
        dg_table.AddData(m_structParameter_Struct.Low_Limit(0), 2, col_num)
        dg_table.AddData(m_structParameter_Struct.Low_Limit(1), 3, col_num)
        dg_table.AddData(m_structParameter_Struct.Fill_Detection, 4, col_num)
        dg_table.AddData(m_structParameter_Struct.kg_lb, 5, col_num)
        dg_table.AddData(m_structParameter_Struct.Feed_By_Qty, 6, col_num)
        dg_table.AddData(m_structParameter_Struct.Feed_Cycle, 7, col_num)

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If Me.Table_Version = 3 Then
            UpdateStructVer3(dg_table, dg_table)
        End If
    End Sub
    Private Sub UpdateStructVer3(ByVal dg_table As DalnoMex.datagridTable, ByVal dg_display As DalnoMex.datagridTable)

        Dim col_num As Integer = 1
        ' Rows 0 to 4 are read from dg_table and rows 5 to 7 from dg_display. UpdateStruct passes
        ' the same table for both, so all eight values come from one grid.
        m_structParameter_Struct.Min_Fill = dg_table(0, col_num)
        m_structParameter_Struct.Resume_time = dg_table(1, col_num)
        m_structParameter_Struct.Low_Limit(0) = dg_table(2, col_num)
        m_structParameter_Struct.Low_Limit(1) = dg_table(3, col_num)
        m_structParameter_Struct.Fill_Detection = dg_table(4, col_num)
        m_structParameter_Struct.kg_lb = dg_display(5, col_num)
        m_structParameter_Struct.Feed_By_Qty = dg_display(6, col_num)
        m_structParameter_Struct.Feed_Cycle = dg_display(7, col_num)
    End Sub
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        ' Appends these three settings in this fixed order; the list is added to, not cleared.
        VariablesList.Add(Me.m_structParameter_Struct.kg_lb)
        VariablesList.Add(Me.m_structParameter_Struct.Feed_By_Qty)
        VariablesList.Add(Me.m_structParameter_Struct.Feed_Cycle)

    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As System.Data.DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.Message = ""
        ' Only row 4, Fill_Detection, gets bounds here. Its maximum is the current Min_Fill in row
        ' 0, column 1 of the table, so with Min_Fill at 12.5, Fill_Detection may range from 0 to
        ' 12.5. Other rows keep whatever bounds the shared object last held.
        Select Case row_num
            Case 4
                m_objNumricMinMaxValue.MinValue = "0" '' Not Change
                m_objNumricMinMaxValue.MaxValue = dt_table(0)(1)
        End Select

        Return m_objNumricMinMaxValue
    End Function

    '' Add SendTo support - send part of the table.
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        Dim retval As Boolean = True

        ' The flag is read from the structure, so it reflects the last CopyData or UpdateStruct
        ' rather than grid edits not yet applied. Any exception is logged and makes the method
        ' return False.
        Try
            '' Hide the feed cycle line when not feeding by quantity.
            If (m_structParameter_Struct.Feed_By_Qty = 0) Then
                RemoveRowMDTByFieldName("SystemParameter_FeedCycle")
            End If

        Catch ex As Exception
            WriteErrorToFile("SystemParameters", "PrepareMDT", 0, 0, ex.Message)
            retval = False
        End Try

        Return retval

    End Function
    '' END Add SendTo support - send part of the table.
End Class
