' Builds a four-column grid of each scale's most recent readings from a 128-slot buffer plus an
' index one past that scale's newest slot. CopyData unpacks each scale's buffer and index in turn
' and passes the non-empty ones to SortWeightsReads. SortWeightsReads collects the positive
' readings newest first into m_listIntWeightsReads and raises m_intTableTotalRows to the length of
' the longest list. ConvertDataFromStructureToDataTable then writes each scale's list into its own
' pair of columns.
Imports DalnoMex
Imports SolnoLio


Public Class NewLast100Weights
    Inherits cAC2000Table


    ''' <summary>
    ''' Converted readings per scale, newest first. Each scale can be added only once, because
    ''' SortedList.Add rejects a repeated key.
    ''' </summary>
    Private m_listIntWeightsReads As New SortedList(Of SCALES, List(Of Single))

    Private m_intScalesIndexes(1) As Byte

    Const NOF_READ As Byte = 100
    Const READ_BUFFER_SIZE As Byte = 128

    ''' <summary>
    ''' Grid columns for each scale's counter and reading: scale 1 uses columns 0 and 1, and scale 2
    ''' uses columns 2 and 3.
    ''' </summary>
    Private m_intWeightCounterColumn(1) As Byte
    Private m_intWeightReadsColumn(1) As Byte

    Sub New()
        MyBase.New()
        m_intTableCommandID = &H4CS


        struct_size = 2
        m_intRecordSize = struct_size

        m_intWeightCounterColumn(SCALES.SCALE_1) = 0
        m_intWeightReadsColumn(SCALES.SCALE_1) = 1

        m_intWeightCounterColumn(SCALES.SCALE_2) = 2
        m_intWeightReadsColumn(SCALES.SCALE_2) = 3

    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        Dim j, buf_ptr As Integer
        ' One local buffer serves both scales in turn. Scale 1's readings are collected before
        ' scale 2's overwrite them.
        Dim intWeights(READ_BUFFER_SIZE - 1) As Short

        buf_ptr = 1

        Try
            For j = 0 To READ_BUFFER_SIZE - 1
                ElementConverter(conv_buf, intWeights(j), data_direction, buf_ptr, IsBigEndian)
            Next j

            ElementConverter(conv_buf, m_intScalesIndexes(SCALES.SCALE_1), data_direction, buf_ptr, IsBigEndian)

            ' An index of 0 means the scale has no readings, so it gets no list entry.
            If m_intScalesIndexes(SCALES.SCALE_1) > 0 Then
                SortWeightsReads(intWeights, SCALES.SCALE_1)
            End If


            For j = 0 To READ_BUFFER_SIZE - 1
                ElementConverter(conv_buf, intWeights(j), data_direction, buf_ptr, IsBigEndian)
            Next j

            ElementConverter(conv_buf, m_intScalesIndexes(SCALES.SCALE_2), data_direction, buf_ptr, IsBigEndian)

            If m_intScalesIndexes(SCALES.SCALE_2) > 0 Then
                SortWeightsReads(intWeights, SCALES.SCALE_2)
            End If

        Catch ex As Exception
            ' Any failure, including a repeated scale key from SortWeightsReads, is rethrown with
            ' this table's name attached.
            Throw New Exception("Last 100 weight, CopyData:" & vbNewLine & ex.ToString)
        End Try
    End Sub

    Private Sub SortWeightsReads(WeightsReads() As Short, Scale As SCALES)
        Dim listWeightsReads As New List(Of Single)
        ' Starts at the newest slot and walks back at most 100 positions. Masking with 127 folds
        ' positions above 127 into the buffer. With index 200, positions 199 down to 100 read
        ' slots 71..0 and then 127..100. The loop stops at position 0 before the Byte decrement
        ' could overflow.
        Dim index As Byte = CByte(m_intScalesIndexes(Scale) - 1)
        Dim WeightsCounter As Integer = 1

        Do
            ' Slots that are zero or negative are skipped, so a list can hold fewer than 100
            ' readings.
            If WeightsReads(index And (READ_BUFFER_SIZE - 1)) > 0 Then
                listWeightsReads.Add(WeightToViewNoFormat(CSng(WeightsReads(index And (READ_BUFFER_SIZE - 1)) / 1000)))
            End If
            If index = 0 Then Exit Do
            index -= 1
            WeightsCounter += 1
        Loop Until WeightsCounter > NOF_READ
        If listWeightsReads.Count > m_intTableTotalRows Then
            m_intTableTotalRows = listWeightsReads.Count
        End If
        m_listIntWeightsReads.Add(Scale, listWeightsReads)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        LoadScaleWeighsRadToGrid(dg_table, SCALES.SCALE_1)
        LoadScaleWeighsRadToGrid(dg_table, SCALES.SCALE_2)

        UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Function TableMenuCanBeDisplay() As String
        ' Returns this message key when no readings were collected. An empty string lets the menu
        ' show.
        If m_intTableTotalRows = 0 Then
            Return "HistoryView_Msg"
        End If
        Return String.Empty
    End Function

    Private Sub LoadScaleWeighsRadToGrid(ByRef dg_table As datagridTable, scale As SCALES)
        Dim i As Short = 0
        Dim intWeightCounter As Short = NOF_READ
        ' When no scale has data, each call writes a row of zeros at the row index equal to the
        ' scale, so both calls together give two zero rows.
        If m_listIntWeightsReads.Count = 0 Then
            m_intTableTotalRows = 2
            dg_table.AddRow()
            dg_table(scale, 0) = 0
            dg_table(scale, 1) = 0
            dg_table(scale, 2) = 0
            dg_table(scale, 3) = 0
        ElseIf m_listIntWeightsReads.ContainsKey(scale) Then
            ' Counters count down: the newest reading in row 0 gets the list length and the oldest
            ' gets 1. If this scale has no list while the other one does, nothing is written for
            ' it.
            intWeightCounter = CShort(m_listIntWeightsReads(scale).Count)
            For i = 0 To m_listIntWeightsReads(scale).Count - 1
                dg_table(i, m_intWeightCounterColumn(scale)) = intWeightCounter
                dg_table(i, m_intWeightReadsColumn(scale)) = m_listIntWeightsReads(scale)(i)
                intWeightCounter -= 1
            Next
        End If

    End Sub

End Class
