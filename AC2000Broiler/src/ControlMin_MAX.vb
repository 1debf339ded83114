Imports SolnoLio
Imports DalnoMex

Public Class ControlMin_MAX
    Inherits cAC2000Table

    Structure Min_MAx
        Dim Day As Short
        Dim Min As Byte
        Dim Max As Byte
    End Structure

    Structure Min_Max_Time
        Dim From As Short
        Dim min As Byte
        Dim max As Byte
    End Structure

    ''' <summary>
    ''' Both arrays hold ten records to match the ten grid rows.
    ''' </summary>
    Public m_structMin_MAx(9) As Min_MAx
    Public m_structMin_MAx_Time(9) As Min_Max_Time
    Private my_dt As datagridTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 11
        m_strTableName = "Min/Max Level"
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' This method handle convert the byte array to struct and visa versa.
    ''' </summary>
    ''' <param name="data_direction">Indicate about the flow of convert. Struct to convert buffer or buffer to struct.</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        CopyDataVer1(data_direction)
    End Sub

    ''' <summary>
    ''' This method handle convert the byte array to struct and visa versa.
    ''' </summary>
    ''' <param name="data_direction">Indicate about the flow of convert. Struct to convert buffer or buffer to struct.</param>
    ''' <remarks></remarks>
    Private Sub CopyDataVer1(data_direction As DataDirection)
        Dim _step As Integer = 1

        ' MinMaxMode picks which array is read or written, and the other array is left as it was.
        ' MinMaxMode must therefore be the same when the data is read and when it is sent.
        If MinMaxMode = 1 Then
            For int As Integer = 0 To m_structMin_MAx.Length - 1
                Utilities.ElementConverter(conv_buf, m_structMin_MAx(int).Day, data_direction, _step, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_structMin_MAx(int).Min, data_direction, _step, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_structMin_MAx(int).Max, data_direction, _step, IsBigEndian)
            Next
        Else
            For int As Integer = 0 To m_structMin_MAx_Time.Length - 1
                Utilities.ElementConverter(conv_buf, m_structMin_MAx_Time(int).From, data_direction, _step, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_structMin_MAx_Time(int).min, data_direction, _step, IsBigEndian)
                Utilities.ElementConverter(conv_buf, m_structMin_MAx_Time(int).max, data_direction, _step, IsBigEndian)
            Next
        End If
    End Sub

    ''' <summary>
    ''' This method handle the rows and cols number of the current table.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3
        m_intTableTotalRows = 10
    End Sub

    ''' <summary>
    ''' This method handle the conversion between the structure property to the suitable table.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <param name="SelectedLang">Represent the user language.</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        UpdateDataGridVer1(dg_table)
    End Sub

    ''' <summary>
    ''' This method handle the conversion between the structure property to the suitable table.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <remarks></remarks>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim int As Integer
        If MinMaxMode = 1 Then
            For int = 0 To m_intTableTotalRows - 1
                dg_table(int, 0) = m_structMin_MAx(int).Day
                dg_table(int, 1) = m_structMin_MAx(int).Min
                dg_table(int, 2) = m_structMin_MAx(int).Max
            Next
        Else
            For int = 0 To m_intTableTotalRows - 1
                ' In time mode, column 0 shows From converted by Utilities.FromNumToTime.
                ' UpdateStructVer1 converts it back with FromTimeToNum.
                dg_table(int, 0) = Utilities.FromNumToTime(m_structMin_MAx_Time(int).From)
                dg_table(int, 1) = m_structMin_MAx_Time(int).min
                dg_table(int, 2) = m_structMin_MAx_Time(int).max
            Next
        End If

        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' This method handle the conversion of table values into structure fields.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <param name="AbortTransmit">Represent the abort communication flag.</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer1(dg_table)
    End Sub

    ''' <summary>
    ''' This method handle the conversion of table values into structure fields.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <remarks></remarks>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        Dim int As Integer

        If MinMaxMode = 1 Then
            For int = 0 To m_intTableTotalRows - 1
                ' Min and Max are Byte, so a cell value outside 0..255 fails the conversion.
                m_structMin_MAx(int).Day = dg_table(int, 0)
                m_structMin_MAx(int).Min = dg_table(int, 1)
                m_structMin_MAx(int).Max = dg_table(int, 2)
            Next
        Else
            For int = 0 To m_intTableTotalRows - 1
                m_structMin_MAx_Time(int).From = Utilities.FromTimeToNum(dg_table(int, 0))
                m_structMin_MAx_Time(int).min = dg_table(int, 1)
                m_structMin_MAx_Time(int).max = dg_table(int, 2)
            Next
        End If

    End Sub

    ''' <summary>
    ''' This method handle the value that is entered by the user in order to calculate and return the min, max value.
    ''' </summary>
    ''' <param name="row_num">Represent the row number.</param>
    ''' <param name="col_num">Represent the column number.</param>
    ''' <param name="dt_table">Represent the datatable.</param>
    ''' <returns>Min and max value.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject

        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Select Case col_num
            Case 0
                ' In time mode, column 0 gets no range and keeps 0 for both limits.
                If MinMaxMode = 1 Then
                    m_objNumricMinMaxValue.MinValue = 0
                    ' These are the same version limits as the temperature day column: 500, 360
                    ' and 299.
                    Select Case Table_Version   'Controled by version as well (FW supports in this table different values per version)   #Temp
                        Case 1
                            m_objNumricMinMaxValue.MaxValue = 500
                        Case 2
                            m_objNumricMinMaxValue.MaxValue = 360
                        Case Else
                            m_objNumricMinMaxValue.MaxValue = 299
                    End Select
                End If
            Case 1
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = VentLevel
            Case 2
                ' Column 2 runs from the row's column 1 value up to VentLevel. Val turns a
                ' non-numeric cell into 0. For example, with 3 in column 1 and VentLevel 10, the
                ' range is 3..10.
                m_objNumricMinMaxValue.MinValue = Val(dt_table.Rows(row_num).Item(col_num - 1))
                m_objNumricMinMaxValue.MaxValue = VentLevel
        End Select
        ' return data to the ui
        Return m_objNumricMinMaxValue
    End Function

End Class
