' Holds a ten-row CO2 treatment table as a list of four-field rows and moves it between the shared
' conversion buffer, the edit grid and validation. A receive clears the list and rebuilds it from
' conv_buf, and transmit writes the list back in the same field order. A receive therefore has to
' run before a transmit or a grid fill. UpdateStruct copies grid edits back into the list.
' GetMinMaxValue and CheckValidation tie each row's stop value to its start value through _diff.
Imports DalnoMex

Public Class CO2TreatmentStandard : Inherits cPlatinumProTable

    ''' <summary>
    ''' Both copy loops run over exactly this many rows; the grid's row count is set separately in
    ''' SetRowsAndColsNum.
    ''' </summary>
    Private Const NumberOfLines As Integer = 10

    ''' <summary>
    ''' One table row of four Short values, addressed by the grid and validation as columns 0 to 3
    ''' in declaration order.
    ''' </summary>
    Private Class CO2TreatmentStruct
        Public Property Day As Short
        Public Property StartVal As Short
        Public Property StopVal As Short
        Public Property VentChange As Short

    End Class

    Private _co2TreatmentList As New List(Of CO2TreatmentStruct)
    ''' <summary>
    ''' Scratch reference used only while receiving; a new instance is made for each row, so no two
    ''' list entries share an object.
    ''' </summary>
    Private _co2TreatmentObj As CO2TreatmentStruct
    ''' <summary>
    ''' Gap between start and stop used by both GetMinMaxValue and CheckValidation; with 100, a
    ''' start of 800 allows a stop of at most 700.
    ''' </summary>
    Private _diff As Int32 = 100

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 17
    End Sub

    Protected Overrides Sub CopyDataForReceive()
        Dim divFactor As Integer = 1

        ' The list is cleared and new lines are appended to it, so indexes 0 to 9 hold
        ' this buffer.
        _co2TreatmentList.Clear()
        For i As Integer = 0 To NumberOfLines - 1
            _co2TreatmentObj = New CO2TreatmentStruct
            ' The four calls run in the same order here and in CopyDataForTransmit, so each field
            ' keeps the same place in conv_buf both ways.
            Utilities.ElementConverterA(conv_buf, _co2TreatmentObj.Day, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _co2TreatmentObj.StartVal, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _co2TreatmentObj.StopVal, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _co2TreatmentObj.VentChange, m_enumDataDirection, divFactor)
            _co2TreatmentList.Add(_co2TreatmentObj)
        Next
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        Dim divFactor As Integer = 1

        For i As Integer = 0 To NumberOfLines - 1
            ' Reads list indexes 0 to 9, so a full receive must already have filled the list; on
            ' an empty list the indexer throws ArgumentOutOfRangeException.
            Utilities.ElementConverterA(conv_buf, _co2TreatmentList(i).Day, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _co2TreatmentList(i).StartVal, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _co2TreatmentList(i).StopVal, m_enumDataDirection, divFactor)
            Utilities.ElementConverterA(conv_buf, _co2TreatmentList(i).VentChange, m_enumDataDirection, divFactor)
        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' Nine rows means the grid covers list indexes 0 to 8, so index 9 passes through receive
        ' and transmit but is not shown or edited here.
        m_intTableTotalRows = 9
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, _
                                                                SelectedLanguage As DalnoMex.Lang)
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = _co2TreatmentList(i).Day
            dg_table(i, 1) = _co2TreatmentList(i).StartVal
            dg_table(i, 2) = _co2TreatmentList(i).StopVal
            dg_table(i, 3) = _co2TreatmentList(i).VentChange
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
            ' Assigning the Double to a Short rounds fractions to the nearest even whole number
            ' and throws OverflowException outside -32768 to 32767.
            _co2TreatmentList(i).Day = CDbl(dg_table(i, 0))
            _co2TreatmentList(i).StartVal = CDbl(dg_table(i, 1))
            _co2TreatmentList(i).StopVal = CDbl(dg_table(i, 2))
            _co2TreatmentList(i).VentChange = CDbl(dg_table(i, 3))
        Next
    End Sub


    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, _
                                               ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        ' Both limits are reset to 0 on every call, so any column other than 0 and 2 returns 0 and
        ' 0, and column 0 keeps a minimum of 0 before memory version 24.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Select Case col_num
            Case 0
                If MemoryVersion >= 24 Then
                    m_objNumricMinMaxValue.MinValue = -7
                End If
            Case 2
                ' Example: a start of 450 in this row of dt_table gives a stop maximum of 350.
                m_objNumricMinMaxValue.MaxValue = (dt_table(row_num)(1) - _diff)
        End Select
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(ByVal value As String, _
                                                ByVal row_num As Integer, ByVal col_num As Integer, _
                                                ByVal TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        ' Works on a copy, so TableDataBeforeChange keeps its old values and the caller gets every
        ' change through CheckValidationChanges.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.ValidValue
        m_objCheckValidationResult.ErrorMsg = ""

        Select Case col_num
            Case 1
                ' value is a String that is compared and subtracted as a number. Example: start
                ' entered as 500 while stop is 450; 500 < 550, so stop becomes 400 in the copy and
                ' in help_array.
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
