' Defines two table classes that follow one pattern. A receive clears a private list and rebuilds
' it row by row from conv_buf, and transmit writes the list back in the same field order. The grid
' shows and edits the first m_intTableTotalRows rows, and validation ties each row's stop value to
' its start value through _diff, which is 2 in both classes. AmmoniaTreatment carries 21
' five-field rows and passes a divFactor derived from TableSize to every element call.
' AmmoniaTreatmentStandard carries 10 four-field rows and calls the converter without that factor.
' In both, a receive must run before transmit or a grid fill, because those index the list
' directly.
Imports DalnoMex

Public Class AmmoniaTreatment : Inherits cPlatinumProTable
    ''' <summary>
    ''' All 21 rows flow through receive and transmit, while SetRowsAndColsNum gives the grid only
    ''' 20.
    ''' </summary>
    Private Const NumberOfLines As Integer = 21

    ''' <summary>
    ''' Five Short values, addressed in the grid as columns 0 to 4 in declaration order.
    ''' </summary>
    Private Class AmmoniaTreatmentStruct
        Public Property Day As Short
        Public Property StartVal As Short
        Public Property StopVal As Short
        Public Property Delay As Short
        Public Property Duration As Short
    End Class

    Private _ammoniaTreatmentList As New List(Of AmmoniaTreatmentStruct)
    ''' <summary>
    ''' Scratch reference for receiving; each row gets a fresh instance, so list entries are
    ''' distinct objects.
    ''' </summary>
    Private _ammoniaTreatmentObj As AmmoniaTreatmentStruct
    ''' <summary>
    ''' Start/stop gap; with 2, a start of 30 allows a stop of at most 28.
    ''' </summary>
    Private _diff As Int32 = 2
    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 225
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        ' Derived from TableSize per row: TableSize 210 gives 210 / 21 + 1 = 11, and TableSize 200
        ' gives about 10.52, which CInt rounds to 11. A TableSize of 0 gives 1.
        Dim divFactor As Integer = CInt(((Me.TableSize) / NumberOfLines) + 1)
        ' The list is cleared here and new lines are appended to it. The grid and transmit
        ' read indexes 0 to 20, so the list must be empty before a receive.
        _ammoniaTreatmentList.Clear()
        For i As Integer = 0 To NumberOfLines - 1
            _ammoniaTreatmentObj = New AmmoniaTreatmentStruct
            ' Field order here must match CopyDataForTransmit so each value keeps its place in
            ' conv_buf.
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentObj.Day, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentObj.StartVal, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentObj.StopVal, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentObj.Delay, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentObj.Duration, m_enumDataDirection, divFactor)
            _ammoniaTreatmentList.Add(_ammoniaTreatmentObj)
        Next
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        ' Uses the same formula as CopyDataForReceive, so both directions pass the same factor for
        ' the same TableSize.
        Dim divFactor As Integer = CInt(((Me.TableSize) / NumberOfLines) + 1)

        For i As Integer = 0 To NumberOfLines - 1
            ' Reads indexes 0 to 20, which exist only after a completed receive.
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentList(i).Day, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentList(i).StartVal, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentList(i).StopVal, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentList(i).Delay, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentList(i).Duration, m_enumDataDirection, divFactor)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        ' Twenty grid rows means list index 20 is received and transmitted but never shown or
        ' edited.
        m_intTableTotalRows = 20
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, _
                                                              SelectedLanguage As DalnoMex.Lang)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = _ammoniaTreatmentList(i).Day
            dg_table(i, 1) = _ammoniaTreatmentList(i).StartVal
            dg_table(i, 2) = _ammoniaTreatmentList(i).StopVal
            dg_table(i, 3) = _ammoniaTreatmentList(i).Delay
            dg_table(i, 4) = _ammoniaTreatmentList(i).Duration
        Next
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' update help_array to keep data stored on09/03/2012
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Me.UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
               Optional ByRef AbortTransmit As Boolean = False)
        '''''''''''''''''''''''''''''''''''''''
        ' copy edited data to struct before save
        '''''''''''''''''''''''''''''''''''''''
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Assigning the Double to a Short rounds fractions to the nearest even number and
            ' throws OverflowException outside the Short range.
            _ammoniaTreatmentList(i).Day = CDbl(dg_table(i, 0))
            _ammoniaTreatmentList(i).StartVal = CDbl(dg_table(i, 1))
            _ammoniaTreatmentList(i).StopVal = CDbl(dg_table(i, 2))
            _ammoniaTreatmentList(i).Delay = CDbl(dg_table(i, 3))
            _ammoniaTreatmentList(i).Duration = CDbl(dg_table(i, 4))
        Next
    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, _
                                              ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        ' Limits are reset on each call; only column 0 (from memory version 24) and column 2 get
        ' values other than 0.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Select Case col_num
            Case 0
                If MemoryVersion >= 24 Then
                    m_objNumricMinMaxValue.MinValue = -7
                End If
            Case 2
                ' Example: a start of 30 in this row gives a stop maximum of 28.
                m_objNumricMinMaxValue.MaxValue = (dt_table(row_num)(1) - _diff)
        End Select
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String, _
                                               ByVal row_num As Integer, ByVal col_num As Integer, _
                                               ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        ' The copy leaves TableDataBeforeChange untouched; all edits are returned in
        ' CheckValidationChanges.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.ValidValue
        m_objCheckValidationResult.ErrorMsg = ""

        Select Case col_num
            Case 1
                ' Example with _diff 2: start entered as 10 while stop is 9; 10 < 11, so stop
                ' becomes 8 in the copy and in help_array before the start cell itself is written.
                If value < (m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2) + _diff) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2) = value - _diff
                    help_array(row_num, 2) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2)
                End If
        End Select
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' update help_array to keep data stored on09/03/2012
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function
End Class

Public Class AmmoniaTreatmentStandard : Inherits cPlatinumProTable
    Private Const NumberOfLines As Integer = 10

    ''' <summary>
    ''' Public fields instead of properties, in the same layout as columns 0 to 3 of the grid.
    ''' </summary>
    Private Class AmmoniaTreatmentStruct
        Public _day As Short
        Public _startVal As Short
        Public _stopVal As Short
        Public _ventChange As Short
    End Class

    ''' <summary>
    ''' Filled only by CopyDataForReceive; every other method indexes it and needs it populated.
    ''' </summary>
    Private _ammoniaTreatmentList As New List(Of AmmoniaTreatmentStruct)
    Private _ammoniaTreatmentObj As AmmoniaTreatmentStruct
    ''' <summary>
    ''' With _diff 2, a start of 20 allows a stop of at most 18.
    ''' </summary>
    Private _diff As Int32 = 2
    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 24
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        ' Clearing first keeps the ten new rows at indexes 0 to 9.
        _ammoniaTreatmentList.Clear()
        For i As Integer = 0 To NumberOfLines - 1
            _ammoniaTreatmentObj = New AmmoniaTreatmentStruct
            ' No divFactor argument is passed here, unlike AmmoniaTreatment; the field order must
            ' match CopyDataForTransmit.
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentObj._day, m_enumDataDirection)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentObj._startVal, m_enumDataDirection)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentObj._stopVal, m_enumDataDirection)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentObj._ventChange, m_enumDataDirection)
            _ammoniaTreatmentList.Add(_ammoniaTreatmentObj)
        Next
    End Sub

    Protected Overrides Sub CopyDataForTransmit()

        For i As Integer = 0 To NumberOfLines - 1
            ' Indexes 0 to 9 must already exist from a receive, or the indexer throws
            ' ArgumentOutOfRangeException.
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentList(i)._day, m_enumDataDirection)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentList(i)._startVal, m_enumDataDirection)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentList(i)._stopVal, m_enumDataDirection)
            Utilities.ElementConverterA(conv_buf, _ammoniaTreatmentList(i)._ventChange, m_enumDataDirection)
        Next

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' Nine grid rows, so list index 9 is transferred but not shown or edited.
        m_intTableTotalRows = 9
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, _
                                                              SelectedLanguage As DalnoMex.Lang)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = _ammoniaTreatmentList(i)._day
            dg_table(i, 1) = _ammoniaTreatmentList(i)._startVal
            dg_table(i, 2) = _ammoniaTreatmentList(i)._stopVal
            dg_table(i, 3) = _ammoniaTreatmentList(i)._ventChange
        Next
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' update help_array to keep data stored on09/03/2012
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Me.UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, _
               Optional ByRef AbortTransmit As Boolean = False)
        '''''''''''''''''''''''''''''''''''''''
        ' copy edited data to struct before save
        '''''''''''''''''''''''''''''''''''''''
        For i As Integer = 0 To m_intTableTotalRows - 1
            ' Narrowing from Double into a Short field rounds to the nearest even number and
            ' overflows outside the Short range.
            _ammoniaTreatmentList(i)._day = CDbl(dg_table(i, 0))
            _ammoniaTreatmentList(i)._startVal = CDbl(dg_table(i, 1))
            _ammoniaTreatmentList(i)._stopVal = CDbl(dg_table(i, 2))
            _ammoniaTreatmentList(i)._ventChange = CDbl(dg_table(i, 3))
        Next
    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, _
                                              ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        ' Reset on every call; column 0 gets a minimum of -7 only from memory version 24, and
        ' column 2 gets a maximum.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Select Case col_num
            Case 0
                If MemoryVersion >= 24 Then
                    m_objNumricMinMaxValue.MinValue = -7
                End If
            Case 2
                ' Example: a start of 20 in this row gives a stop maximum of 18.
                m_objNumricMinMaxValue.MaxValue = (dt_table(row_num)(1) - _diff)
        End Select
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String, _
                                               ByVal row_num As Integer, ByVal col_num As Integer, _
                                               ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        ' The caller receives all changes through the copied table; the input table stays as it
        ' was.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.ValidValue
        m_objCheckValidationResult.ErrorMsg = ""

        Select Case col_num
            Case 1
                ' Example: start entered as 5 while stop is 4; 5 < 6, so stop becomes 3 in the
                ' copy and in help_array.
                If value < (m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2) + _diff) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2) = value - _diff
                    help_array(row_num, 2) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(2)
                End If
        End Select
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        ' update help_array to keep data stored on09/03/2012
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function
End Class
