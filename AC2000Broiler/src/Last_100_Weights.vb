' Shows up to the last 100 weight readings of two scales side by side in a four-column grid.
' ReadData first reads the WeightPointer table that InitializeTable supplies, and skips this table
' when both scale pointers are zero. CopyData then unpacks 100 readings per scale into
' weights_reads. UpdateDataGridVer1 turns each pointer into a newest-first walk over that scale's
' 100 slots and numbers the rows from 1 for the newest. SetRowsAndColsNum must run before
' ConvertDataFromStructureToDataTable, because the row count it sets is both the early-exit test
' and the bound of the grid-filling loop.
Imports DalnoMex
Imports SolnoLio


Public Class Last_100_Weights
    Inherits cAC2000Table

    ''' <summary>
    ''' Raw readings per scale, indexed as [scale, slot]. The shown value is the reading divided by
    ''' 1000.
    ''' </summary>
    Private weights_reads(SCALE_2, NOF_READ - 1) As Single
    ''' <summary>
    ''' Per-scale value set by UpdateDataGridVer1. It is nonzero when the pointer has passed 100,
    ''' which means the slots have wrapped and older readings sit above the newest slot.
    ''' </summary>
    Private new_weight_pointer(SCALE_2) As Integer

    Const SCALE_1 As Byte = 0
    Const SCALE_2 As Byte = 1

    Const NOF_READ As Byte = 100

    Private m_objWeightPointer As WeightPointer


    Sub New()
        MyBase.New()
        m_intTableCommandID = &H4CS


        struct_size = 18
        m_intRecordSize = struct_size
        m_strTableName = "AC_Menu_3_10"

    End Sub

    ''' <summary>
    ''' Picks the WeightPointer out of the related objects by type name. ReadData, CopyData and
    ''' SetRowsAndColsNum all dereference it, so it must be supplied here.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        For i = 0 To Me._RelatedObjects.Count - 1
            Select Case _RelatedObjects(i).GetType.Name
                Case "WeightPointer"
                    m_objWeightPointer = CType(_RelatedObjects(i), WeightPointer)
            End Select
        Next
    End Sub
    Public Overrides Function ReadData(Primary As Byte, offset As UInt16) As Boolean

        Dim blnTempSucc As Boolean = False

        ' Any exception, including a missing WeightPointer, falls into the empty handler, and the
        ' function then returns its default False.
        Try
            blnTempSucc = m_objWeightPointer.ReadData(Primary, offset)
            If blnTempSucc = False Then
                Return False
            Else
                m_objWeightPointer.CopyData(DataDirection.NET_TO_STRUCTURE)
                ' When both pointers are zero, no readings are stored, so the read counts as
                ' successful without fetching this table.
                If Math.Max(m_objWeightPointer(SCALE_1), m_objWeightPointer(SCALE_2)) = 0 Then
                    Return True
                End If

            End If

            ' ReDim allocates m_intTotalTableDataSize + 1 bytes. CopyDataVer1 starts converting at
            ' index 1.
            ReDim conv_buf(m_intTotalTableDataSize)

            Return MyBase.ReadData(conv_buf, Primary, m_intTableCommandID, m_intTotalTableDataSize, offset, Table_Version)
        Catch ex As Exception

        End Try

    End Function

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Matches the ReadData shortcut: with both pointers zero, conv_buf was never filled, so
        ' nothing is unpacked.
        If Math.Max(m_objWeightPointer(SCALE_1), m_objWeightPointer(SCALE_2)) = 0 Then Exit Sub



        ' Only table version 1 has a layout here; any other version leaves weights_reads
        ' unchanged.
        If Table_Version = 1 Then
            CopyDataVer1(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(data_direction As DataDirection)
        Dim j, buf_ptr As Integer

        buf_ptr = 1

        Try

            ' All 100 scale 1 readings come before the 100 scale 2 readings in the buffer, each in
            ' slot order.
            For j = 0 To 99
                ElementConverter(conv_buf, weights_reads(SCALE_1, j), data_direction, buf_ptr, IsBigEndian)
            Next
            For j = 0 To 99
                ElementConverter(conv_buf, weights_reads(SCALE_2, j), data_direction, buf_ptr, IsBigEndian)
            Next

        Catch ex As Exception

        End Try
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        ' The row count follows the scale with more readings, capped at 100. For example, pointers
        ' 130 and 20 give 100 rows, and scale 2 fills only the first 20.
        m_intTableTotalRows = Math.Max(m_objWeightPointer(SCALE_1), m_objWeightPointer(SCALE_2))
        If m_intTableTotalRows > 100 Then
            m_intTableTotalRows = 100
        End If
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        If m_intTableTotalRows = 0 Then Exit Sub
        If Table_Version = 1 Then
            UpdateDataGridVer1(dg_table)
        End If
    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim scale_index As Integer
        Dim last_index_of_read(3) As Integer
        Dim read_index As Integer
        Dim weight_index As Integer
        Dim weights_read(SCALE_2, NOF_READ - 1) As String
        Dim weight_pointer(SCALE_2, NOF_READ - 1) As String
        Dim blanked_weight As String
        Dim row_groups As Byte = 2
        Dim row_addition(SCALE_2) As Integer

        Try
            ' Reduces each pointer to a slot count. Pointer 130 gives row_addition 30 and
            ' new_weight_pointer 70, and the pointer becomes 30, so slots 29..0 are the newest.
            ' Pointer 200 gives row_addition 0 and new_weight_pointer 100, and the pointer becomes
            ' 100. A pointer of 100 or less is kept and counts as unwrapped.
            For scale_index = SCALE_1 To SCALE_2
                If m_objWeightPointer(scale_index) > 100 Then
                    row_addition(scale_index) = m_objWeightPointer(scale_index) Mod 100
                    new_weight_pointer(scale_index) = 100 - row_addition(scale_index)
                Else
                    new_weight_pointer(scale_index) = 0
                End If
                If m_objWeightPointer(scale_index) Mod 100 <> 0 Then
                    ' This writes back into the shared WeightPointer, so later reads of it see the
                    ' reduced count rather than the device value.
                    m_objWeightPointer(scale_index) = m_objWeightPointer(scale_index) Mod 100
                ElseIf m_objWeightPointer(scale_index) > 100 Then
                    m_objWeightPointer(scale_index) = 100
                End If
                last_index_of_read(scale_index) = m_objWeightPointer(scale_index) - 1
            Next

            For scale_index = SCALE_1 To SCALE_2
                weight_index = 0
                ' Walks from the last written slot, newest to oldest. A pointer of 0 gives -1
                ' here, so that scale gets no rows.
                For read_index = last_index_of_read(scale_index) To 0 Step -1
                    ' Readings are stored in thousandths, so 2150 shows as 2.15 in the default
                    ' unit. LBS values are converted and formatted to three decimals.
                    blanked_weight = CStr(weights_reads(scale_index, read_index) / 1000)
                    If weight_unit = WeightUnits.LBS Then
                        weights_read(scale_index, weight_index) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(blanked_weight)))
                    Else
                        weights_read(scale_index, weight_index) = blanked_weight
                    End If

                    weight_pointer(scale_index, weight_index) = CStr(weight_index + 1)
                    weight_index += 1
                Next

                ' After a wrap, the first loop's output is rewritten in full order: slots
                ' row_addition-1 down to 0, then 99 down to row_addition. With pointer 130, rows
                ' 1-30 come from slots 29..0 and rows 31-100 come from slots 99..30.
                If new_weight_pointer(scale_index) <> 0 Then
                    weight_index = 0
                    For read_index = row_addition(scale_index) - 1 To 0 Step -1
                        blanked_weight = CStr(weights_reads(scale_index, read_index) / 1000)
                        If weight_unit = WeightUnits.LBS Then
                            weights_read(scale_index, weight_index) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(blanked_weight)))
                        Else
                            weights_read(scale_index, weight_index) = blanked_weight
                        End If

                        weight_pointer(scale_index, weight_index) = CStr(weight_index + 1)
                        weight_index += 1
                    Next
                    For read_index = NOF_READ - 1 To row_addition(scale_index) Step -1
                        blanked_weight = CStr(weights_reads(scale_index, read_index) / 1000)
                        If weight_unit = WeightUnits.LBS Then
                            weights_read(scale_index, weight_index) = String.Format("{0:0.000}", WeightToViewNoFormat(CSng(blanked_weight)))
                        Else
                            weights_read(scale_index, weight_index) = blanked_weight
                        End If


                        weight_pointer(scale_index, weight_index) = CStr(weight_index + 1)
                        weight_index += 1
                    Next
                End If
            Next


            ' Language-key annotation that is appended only to the counter cells of row 0, the
            ' newest reading of each scale.
            Dim LastWeightAdd As String = String.Format("LangKey_ParametersOnly_3{0}({1}$LangKey_LastWeight{2})", "||", "||", "||")


            ' For the scale with fewer readings, rows beyond its own count stay empty in both of
            ' its cells.
            For weight_index = 0 To m_intTableTotalRows - 1
                If weight_index > 0 Then
                    LastWeightAdd = ""
                End If
                dg_table(weight_index, 0) = weight_pointer(SCALE_1, weight_index) & LastWeightAdd
                dg_table(weight_index, 1) = weights_read(SCALE_1, weight_index)
                dg_table(weight_index, 2) = weight_pointer(SCALE_2, weight_index) & LastWeightAdd
                dg_table(weight_index, 3) = weights_read(SCALE_2, weight_index)
            Next

        Catch ex As Exception

        End Try
    End Sub

End Class
