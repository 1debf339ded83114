' Keeps the controller's 20 ventilation levels and moves them between the raw table buffer, an
' editing grid and the controller, in one of three record formats chosen by Table_Version.
' InitializeTable must run first, because it fixes the record size and the fan count (8, or 12
' from version 2) that later methods use for column positions and bit masks. CopyData reads the
' buffer into m_objVentLevelData or writes the list back out. UpdateDataGridVer1 spreads each
' record's fan bit mask over one column per fan, followed by On, Off, speed, speed2 (version 3
' only), Diff and five curtain values held by the linked InstCurtainLevel table, and
' UpdateStructVer1 folds an edited grid back the same way. CheckValidation checks each edited cell
' against its column's range and tidies a row's fan numbers, and TransmitData sends the curtain
' table before this one.
Imports SolnoLio
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class InstVentLevels
    Inherits cAC2000Table

#Region "4.1"

    ''' <summary>
    ''' Version 1 record, converted in field order: a Byte fan mask, three Singles and a speed Byte,
    ''' 1 + 12 + 1 = 14 bytes, the record size InitializeTable sets for version 1.
    ''' </summary>
    Public Class Vent_Level_Version1
        ''' <summary>
        ''' One bit per fan, bit 0 for fan 1, so a Byte covers the 8 fans of version 1.
        ''' </summary>
        Public Vent_Group As Byte
        Public Vent_On As Single
        Public Vent_Off As Single
        Public Vent_Diff As Single
        Public Vent_speed As Byte
    End Class
#End Region

#Region "4.2"

    ''' <summary>
    ''' Version 2 record: the same fields with a 2-byte fan mask, 2 + 12 + 1 = 15 bytes, the version
    ''' 2 record size.
    ''' </summary>
    Public Class Vent_Level_Version2
        ''' <summary>
        ''' Int16 so the mask has room for the 12 fans of version 2; the grid code uses bits 0 to
        ''' 11.
        ''' </summary>
        Public Vent_Group As System.Int16
        Public Vent_On As Single
        Public Vent_Off As Single
        Public Vent_Diff As Single
        Public Vent_speed As Byte
    End Class
#End Region

#Region "4.3"

    ''' <summary>
    ''' Version 3 record: version 2 plus a second speed Byte, 16 bytes, the version 3 record size.
    ''' </summary>
    Public Class Vent_Level_Version3
        Public Vent_Group As System.Int16
        Public Vent_On As Single
        Public Vent_Off As Single
        Public Vent_Diff As Single
        Public Vent_speed As Byte
        Public Vent_speed2 As Byte
    End Class
#End Region

    '‫ דרגות מאוורר 20
    Private Const MAX_LEVEL As Int32 = 20

    ''' <summary>
    ''' Starts at 8 and InitializeTable adds 4 for versions 2 and 3; it sets how many fan columns
    ''' the grid has and how many mask bits are read or written.
    ''' </summary>
    Private m_intTotaFans As Int32 = 8
    '‫טבלת 4.2 הפעלת מאווררים (4.3)v1‫
    Private m_objVentLevelData As New List(Of Object)

    ''' <summary>
    ''' Linked curtain table whose Curt(level, 0..4) values appear as the last five grid columns and
    ''' are transmitted along with this table.
    ''' </summary>
    Private m_objInstCurtainLevel As InstCurtainLevel
    Private m_intArraySelectedFans As New List(Of Integer)

    Public Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 19
        Me.m_strTableName = "Vent levels"

        Me.enable_send_to = True
        Me._ShowColumnsHeader = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Obtained before the version checks, because the grid, UpdateStructVer1 and TransmitData
        ' all use this reference.
        Me.m_objInstCurtainLevel = CreateObjectReference("InstCurtainLevel", True, True)

        ' Versions other than 1, 2 and 3 leave the record size unset and the fan count at 8.
        If MyBase.Table_Version = 1 Then
            Me.m_intRecordSize = 14
        ElseIf MyBase.Table_Version = 2 Then
            Me.m_intRecordSize = 15
            ' 8 + 4 = 12 fans, matching the 12 bits used in the Int16 mask.
            Me.m_intTotaFans += 4
        ElseIf MyBase.Table_Version = 3 Then
            Me.m_intRecordSize = 16
            Me.m_intTotaFans += 4
        End If
    End Sub

    ''' <summary>
    ''' Selects the converter for the record format of Table_Version; any other version copies
    ''' nothing.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        If MyBase.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        ElseIf MyBase.Table_Version = 2 Then
            CopyDataVer2(data_direction)
        ElseIf MyBase.Table_Version = 3 Then
            CopyDataVer3(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i, index As Int32

        ' Reading replaces the list, so it holds exactly the records converted in this pass;
        ' writing keeps it because its elements are the source.
        If data_direction <> DataDirection.SetData Then
            m_objVentLevelData.Clear()
        End If

        ' index is set once, before the loop, and passed to every ElementConverter call for all 20
        ' records, so the records are handled as one run through conv_buf.
        index = 1
        For i = 0 To MAX_LEVEL - 1
            Try

                Dim objVentLevelElement As New Vent_Level_Version1()

                If data_direction = DataDirection.SetData Then
                    ' When writing, the stored element takes the place of the new one, so its
                    ' fields are what go out; the list must then hold at least MAX_LEVEL elements
                    ' of this version's class.
                    objVentLevelElement = CType(m_objVentLevelData(i), Vent_Level_Version1)
                End If


                ' The order here, Group, On, Off, Diff, speed, is the byte order of a record; it
                ' differs from the grid column order, where Diff follows the speeds.
                ElementConverter(conv_buf, objVentLevelElement.Vent_Group, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_On, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_Off, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_Diff, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_speed, data_direction, index, IsBigEndian)


                ' On a read the element filled by the converter calls is appended, giving one list
                ' entry per level in buffer order.
                If data_direction <> DataDirection.SetData Then
                    m_objVentLevelData.Add(objVentLevelElement)
                End If

            Catch ex As Exception
                ' A failure in one record is only logged; the loop moves on to the next level and
                ' index is not reset.
                Debug.WriteLine(ex.ToString())
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Same flow as CopyDataVer1, but Vent_Group is converted as a 2-byte Int16, giving the 15-byte
    ''' record.
    ''' </summary>
    Private Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim i, index As Int32

        If data_direction <> DataDirection.SetData Then
            m_objVentLevelData.Clear()
        End If

        index = 1
        For i = 0 To MAX_LEVEL - 1
            Try

                Dim objVentLevelElement As New Vent_Level_Version2()

                If data_direction = DataDirection.SetData Then
                    objVentLevelElement = CType(m_objVentLevelData(i), Vent_Level_Version2)
                End If

                ElementConverter(conv_buf, objVentLevelElement.Vent_Group, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_On, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_Off, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_Diff, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_speed, data_direction, index, IsBigEndian)


                If data_direction <> DataDirection.SetData Then
                    m_objVentLevelData.Add(objVentLevelElement)
                End If

            Catch ex As Exception
                Debug.WriteLine(ex.ToString())
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Same flow with Vent_speed2 converted right after Vent_speed, giving the 16-byte record.
    ''' </summary>
    Private Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim i, index As Int32

        If data_direction <> DataDirection.SetData Then
            m_objVentLevelData.Clear()
        End If

        index = 1
        For i = 0 To MAX_LEVEL - 1
            Try

                Dim objVentLevelElement As New Vent_Level_Version3()

                If data_direction = DataDirection.SetData Then
                    objVentLevelElement = CType(m_objVentLevelData(i), Vent_Level_Version3)
                End If

                ElementConverter(conv_buf, objVentLevelElement.Vent_Group, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_On, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_Off, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_Diff, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_speed, data_direction, index, IsBigEndian)
                ElementConverter(conv_buf, objVentLevelElement.Vent_speed2, data_direction, index, IsBigEndian)

                If data_direction <> DataDirection.SetData Then
                    m_objVentLevelData.Add(objVentLevelElement)
                End If

            Catch ex As Exception
                Debug.WriteLine(ex.ToString())
            End Try

        Next

    End Sub


    ' Summary:
    '     this function Initialize internal variable after change table version
    Public Overrides Sub SetRowsAndColsNum()

        ' Version 1 layout: column 0, 8 fan columns, On, Off, speed, Diff and 5 curtains, 1 + 8 +
        ' 4 + 5 = 18.
        m_intTableTotalColumns = 18

        If MyBase.Table_Version = 2 Then
            ' Version 2 adds four fan columns: 22.
            m_intTableTotalColumns += 4
        End If

        If MyBase.Table_Version = 3 Then
            ' Version 3 has the four extra fans and the speed2 column: 18 + 5 = 23.
            m_intTableTotalColumns += 5 ' 3 + 2
        End If

        ' One grid row per ventilation level.
        m_intTableTotalRows = MAX_LEVEL

    End Sub

    ''' <summary>
    ''' Every version uses the same filler, which adapts through m_intTotaFans and
    ''' CheckVentSpeedTwoCompatible.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLang As Lang)
        If MyBase.Table_Version >= 1 Then

            UpdateDataGridVer1(dg_table)

        End If

    End Sub

    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        ' uint_fans holds one 0/1 flag per fan bit and uint_linear the fan numbers that are on,
        ' packed to the front.
        Dim uint_fans(m_intTotaFans - 1) As Byte
        Dim uint_linear(m_intTotaFans - 1) As Byte

        Dim i As Int32
        Dim j As Int32
        Dim k As Int32
        Dim ii As Int32
        Dim s As Int32

        Dim startbit As Int32


        s = 1
        ' Runs over the records CopyData loaded; the list is List(Of Object), so the field names
        ' are resolved late and work for each version's class.
        For i = 0 To m_objVentLevelData.Count - 1

            startbit = 1

            Debug.WriteLine("m_objVentLevelData(" & i & ").Vent_Group = " & m_objVentLevelData(i).Vent_Group)

            '/* change dats to group of 8 bit transform the data to group of 1 */
            For ii = 0 To uint_fans.Length - 1
                ' Masks one bit and divides by it to get 0 or 1; for Vent_Group = 5 (binary 101)
                ' the flags start 1, 0, 1, 0.
                uint_fans(ii) = (m_objVentLevelData(i).Vent_Group And startbit) / startbit
                startbit = startbit << 1
            Next

            s = 1

            k = 0
            Array.Clear(uint_linear, 0, uint_linear.Length)
            For j = 0 To uint_linear.Length - 1
                ' Each set flag stores its 1-based fan number at the next free slot, so mask 5
                ' yields 1, 3 followed by zeros.
                If uint_fans(j) = 1 Then
                    uint_linear(increase(k)) = s
                End If
                s = s + 1
            Next

            '/* end */


            k = 0
            dg_table.AddData(i + 1, i, 0)
            ' Fan columns 1 to m_intTotaFans show the packed fan numbers, not one on/off flag per
            ' fan.
            For j = 1 To uint_linear.Length
                dg_table(i, j) = uint_linear(increase(k))
            Next

            ' After the fan loop j is m_intTotaFans + 1, so On and Off take the next two columns
            ' and the remaining values follow in order.
            dg_table(i, increase(j)) = m_objVentLevelData(i).Vent_On
            dg_table(i, increase(j)) = m_objVentLevelData(i).Vent_Off
            dg_table(i, increase(j)) = m_objVentLevelData(i).Vent_speed
            If CheckVentSpeedTwoCompatible() Then
                ' Written only for version 3; versions 1 and 2 have no Vent_speed2 member and no
                ' column for it.
                dg_table(i, increase(j)) = m_objVentLevelData(i).Vent_speed2
            End If
            dg_table(i, increase(j)) = m_objVentLevelData(i).Vent_Diff

            ' Curtain values come from row i of the linked table, positions 0 to 4.
            dg_table(i, increase(j)) = m_objInstCurtainLevel.Curt(i, 0)
            dg_table(i, increase(j)) = m_objInstCurtainLevel.Curt(i, 1)
            dg_table(i, increase(j)) = m_objInstCurtainLevel.Curt(i, 2)
            dg_table(i, increase(j)) = m_objInstCurtainLevel.Curt(i, 3)
            dg_table(i, increase(j)) = m_objInstCurtainLevel.Curt(i, 4)

        Next

        ' Refreshed after filling so the validation code can put a rejected cell back to the value
        ' shown here.
        UpdateHelpArray(dg_table)

    End Sub

    ''' <summary>
    ''' The second speed column and field exist only from version 3; the grid, the range lookup and
    ''' the metadata all depend on this test.
    ''' </summary>
    Protected Function CheckVentSpeedTwoCompatible()

        Return MyBase.Table_Version >= 3

    End Function

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If MyBase.Table_Version >= 1 Then

            UpdateStructVer1(dg_table)

        End If
    End Sub

    ''' <summary>
    ''' Reverses the grid fill: each fan column holding fan number n adds 2^(n-1) to the level's
    ''' mask, so columns 1, 3, 0... give 1 + 4 = 5.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        Dim i As Int16
        Dim j As Int16
        Dim s As Int16
        s = 0
        ' Assumes the list already holds m_intTableTotalRows records, as CopyData builds when
        ' reading.
        For j = 0 To m_intTableTotalRows - 1
            i = 0
            ' Cleared first because the mask is built by adding.
            m_objVentLevelData(j).Vent_Group = 0
            For s = 1 To m_intTotaFans
                If Val(dg_table(j, s)) = 0 Then
                    i = 0
                Else
                    ' A fan column holding 12 adds 2^11 = 2048. A fan number entered twice would
                    ' be added twice and set another bit (3 and 3 give 8, fan 4's bit); the
                    ' validation step removes adjacent duplicates before this runs.
                    i = CType(Math.Pow(2, Val(dg_table(j, s)) - 1), Int16)
                End If
                m_objVentLevelData(j).Vent_Group += i
            Next

            ' When the For loop ends s is m_intTotaFans + 1, the On column, and the following
            ' reads take the columns in grid order.
            m_objVentLevelData(j).Vent_On = dg_table(j, increase(s))
            m_objVentLevelData(j).Vent_Off = dg_table(j, increase(s))
            m_objVentLevelData(j).Vent_speed = dg_table(j, increase(s))
            If MyBase.Table_Version >= 3 Then
                ' Read only for version 3, keeping the Diff and curtain columns aligned with the
                ' layout of the other versions.
                m_objVentLevelData(j).Vent_speed2 = dg_table(j, increase(s))
            End If

            m_objVentLevelData(j).Vent_Diff = dg_table(j, increase(s))

            ' Curtain columns are stored back as Bytes into the linked table, which TransmitData
            ' later sends.
            m_objInstCurtainLevel.Curt(j, 0) = CType(dg_table(j, increase(s)), Byte)
            m_objInstCurtainLevel.Curt(j, 1) = CType(dg_table(j, increase(s)), Byte)
            m_objInstCurtainLevel.Curt(j, 2) = CType(dg_table(j, increase(s)), Byte)
            m_objInstCurtainLevel.Curt(j, 3) = CType(dg_table(j, increase(s)), Byte)
            m_objInstCurtainLevel.Curt(j, 4) = CType(dg_table(j, increase(s)), Byte)

        Next
    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' Ranges follow the layout with speed2 at n+4 and Diff at n+5. Without speed2 the columns
        ' after speed are shifted one place so they meet the same ranges. Columns matched by no case
        ' return 0 for both limits.
        If Not CheckVentSpeedTwoCompatible() AndAlso col_num > m_intTotaFans + 3 Then
            ' Version 1, column 12 (Diff): 12 > 11, so it becomes 13 = 8 + 5 and gets the 0 to
            ' MAX_LEVEL range.
            col_num += 1
        End If
        Select Case col_num
            Case 1 To m_intTotaFans
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = (m_intTotaFans)
            Case m_intTotaFans + 1, m_intTotaFans + 2
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 25
            Case m_intTotaFans + 3, m_intTotaFans + 4, m_intTotaFans + 6 To m_intTotaFans + 10
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 100

            Case m_intTotaFans + 5
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = MAX_LEVEL
        End Select

        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Check Validation
    ''' </summary>
    ''' <param name="value">Value</param>
    ''' <param name="row_num">row number</param>
    ''' <param name="col_num">column number</param>
    ''' <param name="TableDataBeforeChange">table before change</param>
    ''' <returns>true or false</returns>
    ''' <remarks>Check Min and Max value
    ''' and All Row in Table in the column MUST BE DIFFRNT FROM OTHER ROW OF COLUMNS
    ''' </remarks>
    Public Function CheckValidation1(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        ' Used for versions 1 and 2, whose grid has no speed2 column, so Diff is at m_intTotaFans
        ' + 4 and curtains follow it.
        Dim min_value As Object
        Dim max_value As Object

        min_value = 0
        max_value = 0

        ' Edits go to a copy of the table, which is returned; the caller's table is left as it
        ' was.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy

        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.SUCCESS
        m_objCheckValidationResult.ErrorMsg = ""

        ' When the default check fails, the copy is returned unchanged.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.SUCCESS Then
            Return m_objCheckValidationResult
        End If

        Dim StbFanGroup(m_intTotaFans - 1) As Byte
        Dim bytTemp As Byte
        Dim j, i As Int32



        Try
            ' Both tests run, since Or does not short-circuit; a failure or an exception from
            ' either puts the last accepted value, from help_array, back into the cell.
            If CheckMinus(value) = False Or IsNumeric(value) = False Then

                '⁠⁠עדכן את ערך המקורי 
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult

            End If

        Catch ex As Exception
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult

        End Try

        Select Case col_num
            ' Fan columns take a fan number from 0 (none) up to the fan count; an accepted entry
            ' then reorders the whole row of fan numbers.
            Case 1 To m_intTotaFans

                min_value = 0
                max_value = m_intTotaFans

                If CheckMinMaxValue(value, min_value, max_value) = False Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                End If

                ' The new value is saved as the accepted one and written into the copy before the
                ' row is read back from it.
                help_array(row_num, col_num) = value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value


                '⁠⁠ ע״י בועה לפי סדר עולה StbFanGroup 1 לוקח את הנתונים לתוך 2
                For j = 0 To m_intTotaFans - 1
                    ' Reads all fan columns of the edited row, the new value included.
                    StbFanGroup(j) = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(j + 1)
                Next

                ' יש גם מספר בין 0 ל 6
                For i = 0 To m_intTotaFans - 1
                    ' Full bubble pass sorting the numbers from largest to smallest, which pushes
                    ' every zero to the end.
                    For j = 0 To m_intTotaFans - 2
                        If StbFanGroup(j) < StbFanGroup(j + 1) Then
                            bytTemp = StbFanGroup(j)
                            StbFanGroup(j) = StbFanGroup(j + 1)
                            StbFanGroup(j + 1) = bytTemp

                        End If
                    Next
                Next

                ' Second pass swaps a pair only when the right one is non-zero, turning the
                ' non-zero part ascending while zeros stay last: 3, 3, 1, 0 becomes 1, 3, 3, 0.
                For i = 0 To m_intTotaFans - 1
                    For j = 0 To m_intTotaFans - 2

                        ' 1 ב StbFanGroup(j) הוא גדול יותר מאשר StbFanGroup(j+1) ⁠⁠

                        ' הוא גדול יותר מאשר StbFanGroup(j+1) אם StbFanGroup(j)
                        ' אז StbFanGroup(j)ו  StbFanGroup(j+1) : הופך
                        If StbFanGroup(j) > StbFanGroup(j + 1) _
                            And StbFanGroup(j + 1) <> 0 Then
                            bytTemp = StbFanGroup(j)
                            StbFanGroup(j) = StbFanGroup(j + 1)
                            StbFanGroup(j + 1) = bytTemp

                        End If
                    Next
                Next
                ' ⁠עכשיו מוחק את המספר הכפול⁠⁠
                For i = 0 To m_intTotaFans - 2
                    ' A number equal to its right neighbour is dropped by shifting the rest left
                    ' one place, so 1, 3, 3, 0 becomes 1, 3, 0, 0.
                    If StbFanGroup(i) = StbFanGroup(i + 1) Then
                        For j = i To m_intTotaFans - 2
                            StbFanGroup(j) = StbFanGroup(j + 1)
                        Next
                    End If
                Next
                ' אם מספר שמינה ריק אז ימלא בר⁠אפס⁠⁠
                If StbFanGroup(m_intTotaFans - 2) = StbFanGroup(m_intTotaFans - 1) Then
                    ' A shift leaves the last slot equal to the one before it, so when the final
                    ' two match the last is cleared; with a full row 1..7, 7 it ends 1..7, 0.
                    StbFanGroup(m_intTotaFans - 1) = 0
                End If

                'לדגרם7 בתים תחזיר אותו StbFanGroup(j) אם ב
                'אם לא תשים ⁠⁠ 0בו 
                For i = 0 To m_intTotaFans - 1
                    ' The tidied numbers are written back over every fan column of the row.
                    If StbFanGroup(i) = 0 Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i + 1) = 0
                    Else
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i + 1) = StbFanGroup(i)

                    End If

                Next
                Return m_objCheckValidationResult
            ' On and Off columns accept 0 to 25.
            Case m_intTotaFans + 1, m_intTotaFans + 2

                min_value = 0
                max_value = 25

            ' Speed and the five curtain columns accept 0 to 100 in this layout.
            Case m_intTotaFans + 3, m_intTotaFans + 5 To m_intTotaFans + 9 ' Fans speed %, curtains

                min_value = 0
                max_value = 100

            ' Diff column, one past speed here, accepts 0 to MAX_LEVEL.
            Case m_intTotaFans + 4

                min_value = 0
                max_value = MAX_LEVEL

            Case Else
        End Select

        ' Columns with no case keep limits 0 and 0 for this check; a rejected value is replaced by
        ' the one in help_array.
        If CheckMinMaxValue(value, min_value, max_value) = False Then

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)

        Else

            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

        End If

        Return m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Version 3 form, laid out with speed2 at m_intTotaFans + 4 and Diff at m_intTotaFans + 5; the
    ''' fixed 12-slot array matches the 12 fans of that version.
    ''' </summary>
    Public Function CheckValidation2(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim min_value As Object
        Dim max_value As Object

        min_value = 0
        max_value = 0

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy

        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.SUCCESS
        m_objCheckValidationResult.ErrorMsg = ""

        If CheckDefaultValidation(value) <> CheckValidErrorCodes.SUCCESS Then
            Return m_objCheckValidationResult
        End If

        Dim StbFanGroup(11) As Byte
        Dim bytTemp As Byte
        Dim j, i As Int32



        Try
            If CheckMinus(value) = False Or IsNumeric(value) = False Then

                '⁠⁠עדכן את ערך המקורי 
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                Return m_objCheckValidationResult

            End If

        Catch ex As Exception
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult

        End Try

        Select Case col_num
            Case 1 To m_intTotaFans

                min_value = 0
                max_value = m_intTotaFans

                If CheckMinMaxValue(value, min_value, max_value) = False Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                End If

                help_array(row_num, col_num) = value

                ' ⁠ 10 תעלה עד col_num שנשלח ב value הגדר משתנה של 12 תעלה ושים את ה
                ' sender ברגע שכותבים המשתנה וה
                ' למערך הכול value הוא המשתנה וגם sender למערך אבל ב value גם צריך לכתוב
                ' 1 תטופל שוב CreatChangeOfCurrentTable הרי בערך

                For j = 0 To 11
                    ' The row is rebuilt from the table as it was before the edit, with the new
                    ' value put in at its own fan slot.
                    If j = (col_num - 1) Then
                        StbFanGroup(j) = value
                    Else
                        StbFanGroup(j) = TableDataBeforeChange.Rows(row_num).Item(j + 1)
                    End If
                Next

                ' יש גם מספר בין 1 ל 10 
                ' ⁠⁠אם מספר גדול מ0 ונמוך ממספר הבא אחריו אז תופך⁠
                For i = 0 To 11
                    ' The same three steps as in CheckValidation1 follow: sort descending, order
                    ' the non-zero numbers ascending, then drop an adjacent duplicate.
                    For j = 0 To 10
                        If StbFanGroup(j) < StbFanGroup(j + 1) Then
                            bytTemp = StbFanGroup(j)
                            StbFanGroup(j) = StbFanGroup(j + 1)
                            StbFanGroup(j + 1) = bytTemp

                        End If
                    Next
                Next

                For i = 0 To 11
                    For j = 0 To 10

                        ' 1 ב StbFanGroup(j) הוא גדול יותר מאשר StbFanGroup(j+1) ⁠⁠

                        ' הוא גדול יותר מאשר StbFanGroup(j+1) אם StbFanGroup(j)
                        ' אז StbFanGroup(j)ו  StbFanGroup(j+1) : הופך
                        If StbFanGroup(j) > StbFanGroup(j + 1) _
                            And StbFanGroup(j + 1) <> 0 Then
                            bytTemp = StbFanGroup(j)
                            StbFanGroup(j) = StbFanGroup(j + 1)
                            StbFanGroup(j + 1) = bytTemp

                        End If
                    Next
                Next
                ' ⁠עכשיו מוחק את המספר הכפול⁠⁠
                For i = 0 To 10
                    If StbFanGroup(i) = StbFanGroup(i + 1) Then
                        For j = i To 10
                            StbFanGroup(j) = StbFanGroup(j + 1)
                        Next
                    End If
                Next
                ' אם מספר שמינה ריק אז ימלא בר⁠אפס⁠⁠
                If StbFanGroup(10) = StbFanGroup(11) Then
                    ' Clears the last slot when the shift left it equal to its neighbour.
                    StbFanGroup(11) = 0
                End If

                'לדגרם7 בתים תחזיר אותו StbFanGroup(j) אם ב
                'אם לא תשים ⁠⁠ 0בו 
                For i = 0 To 11
                    If StbFanGroup(i) = 0 Then
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i + 1) = 0
                    Else
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(i + 1) = StbFanGroup(i)

                    End If

                Next
                Return m_objCheckValidationResult
            Case m_intTotaFans + 1, m_intTotaFans + 2

                min_value = 0
                max_value = 25

            ' Speed, speed2 and the five curtain columns accept 0 to 100.
            Case m_intTotaFans + 3, m_intTotaFans + 4, m_intTotaFans + 6 To m_intTotaFans + 10

                min_value = 0
                max_value = 100

            ' Diff column accepts 0 to MAX_LEVEL.
            Case m_intTotaFans + 5
                min_value = 0
                max_value = MAX_LEVEL
            Case Else
        End Select

        If CheckMinMaxValue(value, min_value, max_value) = False Then

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)

        Else
            help_array(row_num, col_num) = value

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)

        End If

        Return m_objCheckValidationResult

    End Function


    ''' <summary>
    ''' Versions 1 and 2 share the layout without speed2; every other version uses the speed2
    ''' layout.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Select Case Table_Version
            Case 1, 2
                Return CheckValidation1(value, row_num, col_num, TableDataBeforeChange)
            Case Else

                Return CheckValidation2(value, row_num, col_num, TableDataBeforeChange)
        End Select

    End Function

    ''' <summary>
    '''  TransmitData from PC to Controller
    ''' </summary>
    ''' <param name="Primery">controller id </param>
    ''' <returns>True or False</returns>
    ''' <remarks>
    ''' </remarks>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As System.UInt16) As Boolean
        TransmitData = False

        ' Stored so the error log written by AddFanDevicesRowsToMDT can name the controller.
        m_intControllerID = Primery

        If Not m_objInstCurtainLevel Is Nothing Then

            ' The curtain table first copies its values, including those set by UpdateStructVer1,
            ' into its buffer, then sends them to the same controller and offset.
            m_objInstCurtainLevel.CopyData(DataDirection.SetData)
            m_objInstCurtainLevel.TransmitData(Primery, offset)
        End If

        ' The value returned is the result of this table's own transmission only.
        TransmitData = MyBase.TransmitData(Primery, offset)

    End Function
#Region "Metadata"

    ''' <summary>
    ''' Removes the speed2 column's metadata row for versions before 3, then expands the fan
    ''' template row into one row per fan.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean

        If Not CheckVentSpeedTwoCompatible() Then
            Me.RemoveRowMDTByFieldName("LevelCompleteInfo_VentSpeed_2")
        End If
        Return AddFanDevicesRowsToMDT(m_intTotaFans)

    End Function


    Protected Function AddFanDevicesRowsToMDT(numberOfFans As Integer) As Boolean

        Dim offset As Object = 0

        ' Picks the first metadata row whose FieldName contains the template name; with none, the
        ' next line fails on Nothing and the Catch returns False.
        Dim templateRow As Object = Me.MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "LevelCompleteInfo_FanDevice_Template")).FirstOrDefault()

        Try

            ' offset is still 0 here, so the first fan takes the template's FromCol.
            Dim actualColumn As Integer = templateRow("FromCol") + If(offset > 0, offset, 0)

            Dim templateIndex As Object = Me.MetadataTable.Rows.IndexOf(templateRow)
            Dim templateName As Object = templateRow("FieldName")
            Dim templateHeader As Object = templateName.Split("_")(1).Replace("Device", "")

            Dim counter As Integer = 0

            ' Each pass clones the template into one fan's row, e.g. template at column 1 with 12
            ' fans gives rows for columns 1 to 12.
            For i As Integer = 1 To numberOfFans

                Dim currentColumn As Object = increase(actualColumn)

                Dim currentRow As Object = Me.MetadataTable.NewRow()

                currentRow.ItemArray = Me.MetadataTable.Rows(templateIndex).ItemArray.Clone()

                ' Field names get the fan number as a suffix, _1 to _n.
                currentRow("FieldName") = String.Concat(templateName, "_", i)
                ' A header of "0" is replaced by the fan number alone; any other header gets the
                ' number appended.
                currentRow("HeaderText") = If(currentRow("HeaderText") = "0", i.ToString(), String.Format("{0}{1}", currentRow("HeaderText"), i))
                currentRow("MobileHeaderText") = If(currentRow("MobileHeaderText") = "0", i.ToString(), String.Format("{0}{1}", currentRow("MobileHeaderText"), i))

                currentRow("FromCol") = currentColumn
                currentRow("ToCol") = currentColumn

                ' Each new row is inserted after the one before it, keeping fan order directly
                ' below the template.
                Me.MetadataTable.Rows.InsertAt(currentRow, templateIndex + 1 + increase(counter))

                offset += 1

            Next

            offset -= 1

            ' The template row is removed once its copies exist, so the fan rows take its place in
            ' the list.
            Me.MetadataTable.Rows.RemoveAt(templateIndex)

            ' Rebuilds the metadata with the changed row set for the vent levels screen.
            Me.ReorganiseMDT(MDT_ScreenTemplate.VentLevels)

        Catch ex As Exception
            ' Any failure while expanding is logged with the controller and command IDs and
            ' reported as False.
            WriteErrorToFile("cPlatinumProTable", "AddDevicesRowsToMDT", m_intControllerID, m_intTableCommandID, ex.ToString())
            Return False
        End Try

        Return True

    End Function

#End Region

End Class
