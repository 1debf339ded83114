''' <summary>
''' Row counters in the table classes call counter.increase: each returns the old value and
''' increments the caller's variable, as Utilities.increase does.
''' </summary>
Public Module Extensions

    <Extension()>
    Public Function increase(ByRef value As Short) As Short
        increase = value
        value += 1S
    End Function

    <Extension()>
    Public Function increase(ByRef value As Integer) As Integer
        increase = value
        value += 1
    End Function

    ''' <summary>The grid-side forms of Utilities.GetValueFromGridByName/GetRowNumFromGridByName that the table classes call.</summary>
    <Extension()>
    Public Function GetValueFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByRef param_row_number As Integer = 0, Optional ByVal DefaultValue As Object = Nothing) As Object
        Return Utilities.GetValueFromGridByName(dg_table, param_name, param_index, param_row_number, DefaultValue)
    End Function

    <Extension()>
    Public Function GetRowNumFromGridByName(ByVal dg_table As datagridTable, ByVal param_name As String, Optional ByVal param_index As Integer = 0, Optional ByVal DefaultValue As Object = Nothing) As Object
        Return Utilities.GetRowNumFromGridByName(dg_table, param_name, param_index, DefaultValue)
    End Function

    ''' <summary>The setter of datagridTable.Item(rownum, colnum, InsertPos), called by its accessor name.</summary>
    <Extension()>
    Public Sub set_Item(ByVal dg_table As datagridTable, ByVal rownum As Integer, ByVal colnum As Integer, ByVal InsertPos As Integer, ByVal value As Object)
        dg_table.Item(rownum, colnum, InsertPos) = value
    End Sub

End Module
