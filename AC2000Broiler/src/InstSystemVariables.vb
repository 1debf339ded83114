' Holds the system variables table, command ID 23, as an array of Single values whose length
' InitializeTable sets from the table version, AC type and controller minor version. CopyData
' moves each value through conv_buf for version 2 and later. SetRowsAndColsNum sizes the grid to
' the array, so row i shows Vars(i). UpdateStruct reads the grid back row by row and forces a few
' rows to whole byte values. Both grid directions keep PressureUnit in step with Vars(27).
Imports DalnoMex.Utilities

Public Class InstSystemVariables

    Inherits SolnoLio.cAC2000Table

    ''' <summary>
    ''' Upper bound 55 gives 56 values, the size kept for versions 1 and 3.
    ''' </summary>
    Private Vars(55) As Single

    Private m_listRowsToIgnore As List(Of Integer)

    Public ReadOnly Property PressureUnitValue As Byte
        Get
            ' The implicit Single to Byte conversion rounds, so 1.6 reads as 2.
            Return Me.Vars(27)
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        m_intTableCommandID = 23

        Me.m_strTableName = "System Variables"
        MyBase.enable_send_to = True
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Created anew on each call, so repeated initialization does not pile up rows.
        m_listRowsToIgnore = New List(Of Integer)
        ' Versions 1 and 3 keep the current array, version 2 gets 55 values and version 4 gets 57.
        ' Later versions get 58 once the controller minor version reaches 11 for a brooder or 10
        ' otherwise; below that the array stays as it was. Each ReDim discards earlier contents.
        Select Case Me.Table_Version
            Case 1, 3
            Case 2
                ReDim Vars(54)
            Case 4
                ReDim Vars(56)
            Case Else
                Select Case Me.ACType
                    Case DalnoMex.AC2000Type.AC2000_BROODER
                        If Me.ControllerVersionMinor >= 11 Then
                            ReDim Vars(57)
                        End If
                    Case Else
                        If Me.ControllerVersionMinor >= 10 Then
                            ReDim Vars(57)
                        End If
                End Select

        End Select
        ' Collects grid rows to hide: row 51 for a dosing controller before version 4, and rows
        ' 28, 35, 36, 47, 48 and 51 for version 5 or later on anything but a brooder.
        If Me.ControllerType = DalnoMex.enumControllerType.DosingController And Me.Table_Version < 4 Then
            m_listRowsToIgnore.Add(51)

        End If

        If Me.Table_Version >= 5 And Me.ACType <> DalnoMex.AC2000Type.AC2000_BROODER Then
            m_listRowsToIgnore.Add(28)
            m_listRowsToIgnore.Add(35)
            m_listRowsToIgnore.Add(36)
            m_listRowsToIgnore.Add(47)
            m_listRowsToIgnore.Add(48)
            m_listRowsToIgnore.Add(51)

        End If

    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        ' Version 1 copies nothing.
        If Me.Table_Version >= 2 Then
            CopyDataVer3(data_direction)
        End If
    End Sub

    Private Sub CopyDataVer3(data_direction As DalnoMex.DataDirection)
        Dim count As Integer = 1
        Dim i As Integer = 0
        For i = 0 To Vars.Length - 1

            ' A failure on one value is swallowed, so the remaining values still copy.
            Try
                ElementConverter(conv_buf, Me.Vars(i), data_direction, count, MyBase.IsBigEndian)
            Catch ex As Exception

            End Try

        Next
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalColumns = 2
        ' Rows track the array, so 58 values give 58 rows.
        Me.m_intTableTotalRows = Me.Vars.Length
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLang As DalnoMex.Lang)
        If Me.Table_Version >= 2 Then
            UpdateDataGridVer3(dg_table)
        End If


    End Sub

    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean

        ' Only breeders change metadata. The captions for variables 49 and 50 are swapped for
        ' their Animals variants in both the list-of-values and caption columns, matched on their
        ' current text. Other AC types return True without changes.
        If Me.ACType = DalnoMex.AC2000Type.AC2000_BREEDER Then
            ' Cleared first, so repeated calls do not queue duplicate updates.
            m_listObjMTDPropertiesUpdate.Clear()
            Try

                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.ListOfValue, "<HeaderText>;<CaptionText>Ac2_Inst_VariableAnimals49;<GroupName>;<ListOfValue>;", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.ListOfValue).ColumnName & "='<HeaderText>;<CaptionText>Ac2_Inst_Variable49;<GroupName>;<ListOfValue>;'"))
                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.ListOfValue, "<HeaderText>;<CaptionText>Ac2_Inst_VariableAnimals50;<GroupName>;<ListOfValue>;", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.ListOfValue).ColumnName & "='<HeaderText>;<CaptionText>Ac2_Inst_Variable50;<GroupName>;<ListOfValue>;'"))

                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.CaptionText, "<HeaderText>;<CaptionText>Ac2_Inst_VariableAnimals49;<GroupName>;<ListOfValue>;", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.CaptionText).ColumnName & "='<HeaderText>;<CaptionText>Ac2_Inst_Variable49;<GroupName>;<ListOfValue>;'"))
                m_listObjMTDPropertiesUpdate.Add(New SolnoLio.cTable.clsMDTUpdatePropertyCriteria(DalnoMex.MDT_COLUMNS.CaptionText, "<HeaderText>;<CaptionText>Ac2_Inst_VariableAnimals50;<GroupName>;<ListOfValue>;", m_dtMDTTable.Columns(DalnoMex.MDT_COLUMNS.CaptionText).ColumnName & "='<HeaderText>;<CaptionText>Ac2_Inst_Variable50;<GroupName>;<ListOfValue>;'"))
                UpdateMetadataTableProperty()

                Return True
            Catch ex As Exception
                Return False
            End Try

        End If
        Return True
    End Function

    Private Sub UpdateDataGridVer3(ByRef dg_table As DalnoMex.datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 0) = i + 1
        Next


        ' Every value is first written as text; the rows set below then hold the raw Single
        ' instead.
        For i As Integer = 0 To m_intTableTotalRows - 1
            dg_table(i, 1) = Me.Vars(i).ToString()
        Next
        dg_table(0, 1) = Me.Vars(0)

        dg_table(4, 1) = Me.Vars(4)
        dg_table(5, 1) = Me.Vars(5)
        dg_table(6, 1) = Me.Vars(6)
        dg_table(7, 1) = Me.Vars(7)
        dg_table(8, 1) = Me.Vars(8)
        dg_table(10, 1) = Me.Vars(10)
        dg_table(11, 1) = Me.Vars(11)
        dg_table(13, 1) = Me.Vars(13)
        dg_table(35, 1) = Me.Vars(35)
        dg_table(37, 1) = Me.Vars(37)
        dg_table(39, 1) = Me.Vars(39)
        dg_table(44, 1) = Me.Vars(44)
        dg_table(52, 1) = Me.Vars(52)
        dg_table(53, 1) = Me.Vars(53)

        If Me.Vars.Length >= 57 Then
            dg_table(56, 1) = Me.Vars(56)
        End If

        ' Keeps the pressure unit in step with the value just shown; CByte rounds half to even, so
        ' 2.5 becomes 2.
        Me.PressureUnit = CByte(Me.Vars(27))


        If Me.Vars.Length >= 57 Then
            dg_table(56, 1) = Me.Vars(56)
        End If

        MyBase.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        ' Version 1 leaves the array unchanged.
        If Me.Table_Version >= 2 Then
            UpdateStructVer1(dg_table)
        End If

    End Sub
    Private Sub UpdateStructVer1(ByVal dg_table As DalnoMex.datagridTable)

        ' Rows 23, 27, 28 and 42 are skipped by these loops and set below through CByte, so they
        ' end up as whole numbers from 0 to 255. A grid value of 3.6 stores 4, and 300 throws.
        For i As Integer = 0 To 22
            Me.Vars(i) = dg_table(i, 1)
        Next

        For j As Integer = 24 To 26
            Me.Vars(j) = dg_table(j, 1)
        Next

        For k As Integer = 29 To 41
            Me.Vars(k) = dg_table(k, 1)
        Next

        ' For version 5 or later on a non-brooder with 58 values, the loop stops at row 56 and row
        ' 57 is taken below through CByte. Otherwise it runs to the last row, which is row 55 when
        ' there are 56 values.
        If Me.Table_Version >= 5 And Me.ACType <> DalnoMex.AC2000Type.AC2000_BROODER And Me.Vars.Length >= 58 Then
            For l As Integer = 43 To m_intTableTotalRows - 2
                Me.Vars(l) = dg_table(l, 1)
            Next
        Else
            For l As Integer = 43 To m_intTableTotalRows - 1
                Me.Vars(l) = dg_table(l, 1)
            Next
        End If
        Me.Vars(23) = CByte(dg_table(23, 1))
        Me.Vars(0) = dg_table(0, 1)
        Me.Vars(4) = dg_table(4, 1)
        Me.Vars(5) = dg_table(5, 1)
        Me.Vars(6) = dg_table(6, 1)
        Me.Vars(7) = dg_table(7, 1)
        Me.Vars(8) = dg_table(8, 1)
        Me.Vars(10) = dg_table(10, 1)
        Me.Vars(11) = dg_table(11, 1)
        Me.Vars(13) = dg_table(13, 1)
        Me.Vars(35) = dg_table(35, 1)
        Me.Vars(37) = dg_table(37, 1)
        Me.Vars(39) = dg_table(39, 1)
        Me.Vars(44) = dg_table(44, 1)
        Me.Vars(45) = dg_table(45, 1)
        Me.Vars(52) = dg_table(52, 1)
        Me.Vars(53) = dg_table(53, 1)

        If Me.Vars.Length >= 57 Then
            Me.Vars(56) = dg_table(56, 1)
        End If

        Me.Vars(27) = CByte(dg_table(27, 1))
        ' PressureUnit follows the byte value just stored.
        Me.PressureUnit = CByte(Me.Vars(27))

        Me.Vars(28) = CByte(dg_table(28, 1))

        Me.Vars(42) = CByte(dg_table(42, 1))

        If Me.Vars.Length >= 57 Then
            Me.Vars(56) = dg_table(56, 1)
        End If

        If Me.Vars.Length >= 58 Then
            Me.Vars(57) = CByte(dg_table(57, 1))
        End If

    End Sub


    Public Overrides Sub UpdateVariables(ByRef paramsList() As Object)

        Dim temp As Integer = 0

        ' Places Vars(27), the pressure unit, into paramsList at the slot increase yields for temp
        ' starting at 0.
        paramsList(increase(temp)) = Me.Vars(27)

    End Sub

End Class
