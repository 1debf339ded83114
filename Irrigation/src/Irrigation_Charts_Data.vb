' Keeps rolling histories of six series (actual and programmed EC, pH and flow), each holding
' exactly ten integers, and renders each one as a bracketed, comma-separated string for charting.
' The constructor fills every list with zeros. Add_Chart_Values then pushes the newest sample to
' index 0 and drops the last item, so index 0 is always the newest. The read-only properties
' convert each stored value through a formatting helper and join the results with StringfyArray.
' The flow properties use the length unit recorded by the latest Add_Chart_Values call, and before
' any call that field holds its default value.
Imports DalnoMex

Public Class Irrigation_Charts_Data
    ''' <summary>
    ''' Number of samples in every series; the constructor and the insert-then-remove pattern
    ''' together keep each list at this count.
    ''' </summary>
    Const EC_PH_ARRAY_LENGTH = 10
    ''' <summary>
    ''' Assigned only in Add_Chart_Values, so both flow series are formatted with the unit passed in
    ''' the most recent sample, even for older values.
    ''' </summary>
    Dim length_unit_type As LengthUnits
    Dim ECActualArray As List(Of Integer) = New List(Of Integer)
    Dim PHActualArray As List(Of Integer) = New List(Of Integer)
    Dim FlowActualArray As List(Of Integer) = New List(Of Integer)
    Dim ECPrgArray As List(Of Integer) = New List(Of Integer)
    Dim PHPrgArray As List(Of Integer) = New List(Of Integer)
    Dim FlowPrgArray As List(Of Integer) = New List(Of Integer)


    ''' <summary>
    ''' Prefilling with zeros lets Add_Chart_Values remove one item without checking the count, and
    ''' makes the charts show zeros until ten samples have arrived.
    ''' </summary>
    Public Sub New()
        For i = 0 To EC_PH_ARRAY_LENGTH - 1
            ECActualArray.Add(0)
            PHActualArray.Add(0)
            FlowActualArray.Add(0)
            ECPrgArray.Add(0)
            PHPrgArray.Add(0)
            FlowPrgArray.Add(0)
        Next
    End Sub


    Public ReadOnly Property EC_Act_Array() As String
        Get
            Dim converted_array As List(Of String) = New List(Of String)
            For Each val As Integer In ECActualArray
                converted_array.Add(ECPHToView_Int(val, True))
            Next

            Return StringfyArray(converted_array)
        End Get
    End Property


    Public ReadOnly Property PH_Act_Array() As String
        Get
            Dim converted_array As List(Of String) = New List(Of String)
            For Each val As Integer In PHActualArray
                converted_array.Add(ECPHToView_Int(val, True))
            Next

            Return StringfyArray(converted_array)
        End Get
    End Property

    Public ReadOnly Property EC_Prg_Array() As String
        Get
            Dim converted_array As List(Of String) = New List(Of String)
            For Each val As Integer In ECPrgArray
                converted_array.Add(ECPHToView_Int(val, True))
            Next

            Return StringfyArray(converted_array)
        End Get
    End Property


    Public ReadOnly Property PH_Prg_Array() As String
        Get
            Dim converted_array As List(Of String) = New List(Of String)
            For Each val As Integer In PHPrgArray
                converted_array.Add(ECPHToView_Int(val, True))
            Next

            Return StringfyArray(converted_array)
        End Get
    End Property

    Public ReadOnly Property Flow_Act_Array() As String
        Get
            Dim converted_array As List(Of String) = New List(Of String)
            For Each val As Integer In FlowActualArray
                converted_array.Add(FormattedWaterToView(val, length_unit_type))
            Next

            Return StringfyArray(converted_array)
        End Get
    End Property

    Public ReadOnly Property Flow_Prg_Array() As String
        Get
            Dim converted_array As List(Of String) = New List(Of String)
            For Each val As Integer In FlowPrgArray
                converted_array.Add(FormattedWaterToView(val, length_unit_type))
            Next

            Return StringfyArray(converted_array)
        End Get
    End Property

    ''' <summary>
    ''' Each call shifts all six series by one position. After three calls, indices 0 to 2 hold the
    ''' three newest samples, newest first, and indices 3 to 9 still hold the initial zeros.
    ''' </summary>
    Public Sub Add_Chart_Values(ec_act_val As Integer, ph_act_val As Integer, ec_prg_val As Integer, ph_prg_val As Integer, _
                                flow_act_val As Integer, flow_prg_val As Integer, _
                                length_unit As LengthUnits)
        length_unit_type = length_unit
        ECActualArray.Insert(0, ec_act_val)
        PHActualArray.Insert(0, ph_act_val)
        FlowActualArray.Insert(0, flow_act_val)
        ECPrgArray.Insert(0, ec_prg_val)
        PHPrgArray.Insert(0, ph_prg_val)
        FlowPrgArray.Insert(0, flow_prg_val)
        ' Removing after inserting brings each list back to ten items, discarding the oldest value
        ' at index 9.
        ECActualArray.RemoveAt(ECActualArray.Count - 1)
        PHActualArray.RemoveAt(PHActualArray.Count - 1)
        FlowActualArray.RemoveAt(FlowActualArray.Count - 1)
        ECPrgArray.RemoveAt(ECPrgArray.Count - 1)
        PHPrgArray.RemoveAt(PHPrgArray.Count - 1)
        FlowPrgArray.RemoveAt(FlowPrgArray.Count - 1)


    End Sub

    ''' <summary>
    ''' Three items 1, 2, 3 give "[1, 2, 3]". With an empty list the loop never runs and only "[" is
    ''' returned, but these lists always hold ten items. The list is read and not changed.
    ''' </summary>
    Private Function StringfyArray(ByRef convertedArray As List(Of String)) As String
        Dim return_value As String = "["
        For i = 0 To convertedArray.Count - 1
            return_value = return_value + convertedArray(i)
            ' A separator follows every item but the last, and the last item closes the bracket
            ' instead.
            If i < convertedArray.Count - 1 Then
                return_value = return_value + ", "
            Else
                return_value = return_value + "]"
            End If
        Next
        Return return_value
    End Function

End Class
