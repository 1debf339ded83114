' Maps humidity treatment rows between a conversion buffer, a grid table and user edits, using a
' list of reference-type records. CopyDataForReceive rebuilds the list from conv_buf and keeps the
' leading record, and CopyDataForTransmit writes that record and the list back in the same order.
' The grid methods copy rows in and out, with help_array holding the last accepted cell values.
' HumidityTreatment_STD reuses this flow with its own command ID, 10 rows, no leading record and a
' three-value row ending in VentChange. Row count is set in the constructors and column count in
' SetRowsAndColsNum.
Imports DalnoMex

Public Class HumidityTreatment
    Inherits cPlatinumProTable

    ''' <summary>
    ''' A class, not a structure, so assigning it copies a reference; the list,
    ''' m_structHumidityTreatment and m_structLeadingRecord can point at the same record.
    ''' </summary>
    Protected Class HumidityTreatment_Struct
        Public Day As Short
        Public Target As Short
        Public Duration As Short
        Public _On As Short
    End Class

    Private Const DAY_COL As Byte = 0
    Private Const HUMIDITY_COL As Byte = 1
    Private Const DELAY_COL As Byte = 2
    Private Const DURATION_COL As Byte = 3


    ''' <summary>
    ''' Filled by CopyDataForReceive; the transmit loops and the STD UpdateStruct index it up to
    ''' m_intTableTotalRows - 1, so it must already hold that many rows.
    ''' </summary>
    Protected m_listStructHumidityTreatment As List(Of HumidityTreatment_Struct) = New List(Of HumidityTreatment_Struct)
    ''' <summary>
    ''' Shared scratch reference reused by every method as the current record, so after a call it
    ''' points at whichever row was last touched.
    ''' </summary>
    Protected m_structHumidityTreatment As HumidityTreatment_Struct
    ''' <summary>
    ''' Record received ahead of the rows; it stays Nothing until the first receive.
    ''' </summary>
    Private m_structLeadingRecord As HumidityTreatment_Struct

    Public Sub New()
        m_intTableCommandID = 34
        _ShowColumnsHeader = True
        enable_send_to = True
        ' Default row count; the STD subclass constructor runs after this one and overwrites it.
        m_intTableTotalRows = 20
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        Dim i As Integer
        Dim num_of_elements As Integer = 1
        'receive data here
        m_structHumidityTreatment = New HumidityTreatment_Struct

        ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, num_of_elements)
        ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, num_of_elements)
        ElementConverterA(conv_buf, m_structHumidityTreatment.Duration, m_enumDataDirection, num_of_elements)
        ElementConverterA(conv_buf, m_structHumidityTreatment._On, m_enumDataDirection, num_of_elements)
        ' Keeps the just-read leading record; a fresh instance is created for each row below, so
        ' this reference is not overwritten.
        m_structLeadingRecord = m_structHumidityTreatment
        ' Cleared so a repeated receive replaces the rows instead of appending after them.
        m_listStructHumidityTreatment.Clear()

        For i = 0 To m_intTableTotalRows - 1
            m_structHumidityTreatment = New HumidityTreatment_Struct
            ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, num_of_elements)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, num_of_elements)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Duration, m_enumDataDirection, num_of_elements)
            ElementConverterA(conv_buf, m_structHumidityTreatment._On, m_enumDataDirection, num_of_elements)

            m_listStructHumidityTreatment.Add(m_structHumidityTreatment)
        Next

    End Sub


    Protected Overrides Sub CopyDataForTransmit()
        Dim i As Integer
        Dim num_of_elements As Integer = 1

        ' Writes a leading record ahead of the rows so the layout matches CopyDataForReceive. It
        ' takes the received leading record when there is one, else whatever
        ' m_structHumidityTreatment holds at this point.
        If m_structLeadingRecord IsNot Nothing Then
            m_structHumidityTreatment = m_structLeadingRecord
        End If
        ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, num_of_elements)
        ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, num_of_elements)
        ElementConverterA(conv_buf, m_structHumidityTreatment.Duration, m_enumDataDirection, num_of_elements)
        ElementConverterA(conv_buf, m_structHumidityTreatment._On, m_enumDataDirection, num_of_elements)

        ' Rows go out in list order with the same four fields per row as on receive.
        For i = 0 To m_intTableTotalRows - 1
            m_structHumidityTreatment = m_listStructHumidityTreatment(i)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, num_of_elements)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, num_of_elements)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Duration, m_enumDataDirection, num_of_elements)
            ElementConverterA(conv_buf, m_structHumidityTreatment._On, m_enumDataDirection, num_of_elements)
        Next

    End Sub

    ''' <summary>
    ''' Returns the message key unless THI is off (NoTHI), in which case it returns an empty
    ''' string.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        If m_objProgramSetup.ThiMode <> THI_Mode.NoTHI Then
            Return "Humidity_Treatment_Define_Msg"
        End If
        Return String.Empty
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Only the column count is set here; rows come from the constructors.
        m_intTableTotalColumns = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As Lang)
        Dim i As Integer

        ' The Duration field is shown in column 2 (DELAY_COL) and _On in column 3 (DURATION_COL);
        ' UpdateStruct reads columns 2 and 3 back into the same fields, so the round trip keeps
        ' each value in place.
        For i = 0 To m_listStructHumidityTreatment.Count - 1
            m_structHumidityTreatment = m_listStructHumidityTreatment(i)
            dg_table.AddData(m_structHumidityTreatment.Day, i, DAY_COL)
            dg_table.AddData(m_structHumidityTreatment.Target, i, HUMIDITY_COL)
            dg_table.AddData(m_structHumidityTreatment.Duration, i, DELAY_COL)
            dg_table.AddData(m_structHumidityTreatment._On, i, DURATION_COL)

        Next

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        ' Each row is removed and reinserted at the same index after its fields are updated, so
        ' list order and count stay unchanged. Grid values are assigned to the Short fields by
        ' implicit conversion.
        For i = 0 To m_listStructHumidityTreatment.Count - 1
            m_structHumidityTreatment = m_listStructHumidityTreatment(i)
            m_listStructHumidityTreatment.RemoveAt(i)

            m_structHumidityTreatment.Day = dg_table.Item(i, 0)
            m_structHumidityTreatment.Target = dg_table.Item(i, 1)
            m_structHumidityTreatment.Duration = dg_table.Item(i, 2)
            m_structHumidityTreatment._On = dg_table.Item(i, 3)

            m_listStructHumidityTreatment.Insert(i, m_structHumidityTreatment)
        Next


    End Sub


    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case col_num
            Case DAY_COL
                ' As in CheckValidation, the Day lower bound drops to -7 only when MemoryVersion
                ' is at least 24.
                If MemoryVersion >= 24 Then
                    m_objNumricMinMaxValue.MinValue = -7
                Else
                    m_objNumricMinMaxValue.MinValue = 0
                End If
                m_objNumricMinMaxValue.MaxValue = 999

            Case DELAY_COL
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 999

            Case DURATION_COL
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 9999

            Case HUMIDITY_COL
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 100
        End Select

        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0

        m_objCheckValidationResult.Reset(TableDataBeforeChange)

        If CheckDefaultValidation(value) <> 0 Then
            Return m_objCheckValidationResult
        End If

        ' These ranges repeat GetMinMaxValue case by case and must be kept in step with it; an
        ' unmatched column leaves both limits at 0.
        Select Case col_num
            Case DAY_COL
                If MemoryVersion >= 24 Then
                    MinValue = -7
                Else
                    MinValue = 0
                End If

                MaxValue = 999

            Case DELAY_COL
                MinValue = 0
                MaxValue = 999

            Case DURATION_COL
                MinValue = 0
                MaxValue = 9999

            Case HUMIDITY_COL
                MinValue = 0
                MaxValue = 100
        End Select

        ' A rejected value reverts the cell to help_array; an accepted one updates both the change
        ' table and help_array, which becomes the value a later rejection falls back to.
        If CheckMinMaxValue(value, MinValue, MaxValue) = False Then
            m_objCheckValidationResult.SetError(MinValue, MaxValue, CheckValidErrorCodes.ErrorOutOfRange, "LangKey_CheckValidMsg")
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)

        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
            help_array(row_num, col_num) = value
        End If

        Return m_objCheckValidationResult

    End Function

End Class

''' <summary>
''' Inherits the range checks by column index, so VentChange, shown in column 2, is held to the
''' DELAY_COL range of 0 to 999.
''' </summary>
Public Class HumidityTreatment_STD
    Inherits HumidityTreatment

    ''' <summary>
    ''' Adds VentChange to the base record; the CType casts below need every list item to be this
    ''' type, which this class's CopyDataForReceive creates, and a base instance would raise
    ''' InvalidCastException.
    ''' </summary>
    Private Class HumidityTreatment_StructSTD
        Inherits HumidityTreatment_Struct

        Public VentChange As Short

    End Class

    ''' <summary>
    ''' The base constructor runs first, so these values replace its command ID 34 and row count 20.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 20
        m_intTableTotalRows = 10
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        Dim i As Integer
        Dim num_of_elements As Integer = 1
        'receive data here
        m_listStructHumidityTreatment.Clear()
        ' Each row reads Day, Target and VentChange only; Duration and _On stay at 0 on these
        ' records.
        For i = 0 To m_intTableTotalRows - 1

            m_structHumidityTreatment = New HumidityTreatment_STD.HumidityTreatment_StructSTD

            ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, num_of_elements)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, num_of_elements)
            ElementConverterA(conv_buf, CType(m_structHumidityTreatment, HumidityTreatment_STD.HumidityTreatment_StructSTD).VentChange, m_enumDataDirection, num_of_elements)

            m_listStructHumidityTreatment.Add(m_structHumidityTreatment)
        Next

    End Sub


    Protected Overrides Sub CopyDataForTransmit()
        Dim i As Integer
        Dim num_of_elements As Integer = 1

        For i = 0 To m_intTableTotalRows - 1
            m_structHumidityTreatment = m_listStructHumidityTreatment(i)

            ElementConverterA(conv_buf, m_structHumidityTreatment.Day, m_enumDataDirection, num_of_elements)
            ElementConverterA(conv_buf, m_structHumidityTreatment.Target, m_enumDataDirection, num_of_elements)
            ElementConverterA(conv_buf, CType(m_structHumidityTreatment, HumidityTreatment_STD.HumidityTreatment_StructSTD).VentChange, m_enumDataDirection, num_of_elements)
        Next

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As Lang)
        Dim i As Integer

        For i = 0 To m_listStructHumidityTreatment.Count - 1
            m_structHumidityTreatment = m_listStructHumidityTreatment(i)
            dg_table.AddData(m_structHumidityTreatment.Day, i, 0)
            dg_table.AddData(m_structHumidityTreatment.Target, i, 1)
            dg_table.AddData(CType(m_structHumidityTreatment, HumidityTreatment_STD.HumidityTreatment_StructSTD).VentChange, i, 2)

        Next

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim i As Integer

        ' Loops over m_intTableTotalRows rather than the list count, so the list must hold 10
        ' rows, as a prior receive leaves it.
        For i = 0 To m_intTableTotalRows - 1
            m_structHumidityTreatment = m_listStructHumidityTreatment(i)
            m_listStructHumidityTreatment.RemoveAt(i)

            m_structHumidityTreatment.Day = dg_table.Item(i, 0)
            m_structHumidityTreatment.Target = dg_table.Item(i, 1)
            CType(m_structHumidityTreatment, HumidityTreatment_STD.HumidityTreatment_StructSTD).VentChange = dg_table.Item(i, 2)

            m_listStructHumidityTreatment.Insert(i, m_structHumidityTreatment)
        Next

    End Sub

End Class
