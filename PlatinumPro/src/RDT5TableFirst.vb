' Presents the first record of a connected RDT5 device as a 10-row, 7-column grid of curve points
' and writes edits to its day and temperature columns back to that record. CopyData moves both
' records (RDT1 then RDT2) between their structures and conv_buf in one fixed field order.
' ConvertDataFromStructureToDataTable fills the grid from RDT1 and refreshes help_array.
' CheckValidation checks each edit against help_array, and UpdateStruct writes the grid back into
' RDT1. PrepareMDT renames the five stage headers from RDT1's stage types, and it reads those
' types, so it needs the record to be loaded first.
Imports System.Data
Imports System.Data.OleDb
Imports DalnoMex
Imports ControllerConfiguration


Public Class RDT5TableFirst
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Number of stages: each Diff, StageType and StageDiff loop in CopyData runs this many times,
    ''' and PrepareMDT names this many stage columns.
    ''' </summary>
    Protected STAGE_DIFF As Byte = 5
    ''' <summary>
    ''' Number of curve points: this sets the grid's row count and the number of
    ''' Curve_Day/Curve_Temp pairs copied per record.
    ''' </summary>
    Protected STAGE_CURVE As Byte = 10
    ''' <summary>
    ''' In this class, RDT2 is read and written only by CopyData; the grid shows and edits RDT1
    ''' alone.
    ''' </summary>
    Protected m_objArrayRdt1 As RDT5_StructRDT1
    Protected m_objArrayRdt2 As RDT5_StructRDT2
    ''' <summary>
    ''' Refilled on every TableMenuCanBeDisplay call with the IDs of connected RDT5 devices.
    ''' </summary>
    Protected m_listIntDevicesID As New List(Of Integer)
    ''' <summary>
    ''' Shown in stage columns 2 to 6 for rows whose day is 0.
    ''' </summary>
    Private Const EMPTY_CELL As String = "---"

    ''' <summary>
    ''' PrepareMDT compares StageType bytes only with HEAT (0); any other byte is labelled Cool.
    ''' </summary>
    Public Enum StageType
        HEAT = 0
        COOL = 1
    End Enum

#Region "Table Structure"
    ''' <summary>
    ''' The field order here must match the read/write order in CopyData, since both directions use
    ''' that single sequence of conversions.
    ''' </summary>
    Protected Structure RDT5_StructRDT1
        Dim Status As Byte
        Dim Diff() As Single
        Dim Curve_Day() As UShort
        Dim Curve_Temp() As Single
        Dim StageType() As Byte
        Dim StageDiff() As Single

        ''' <summary>
        ''' Arrays start as Nothing and must be sized before CopyData indexes them. Upper bounds 4
        ''' and 9 give 5 and 10 elements, matching STAGE_DIFF and STAGE_CURVE.
        ''' </summary>
        Public Sub Initialize()
            ReDim Diff(4)
            ReDim Curve_Day(9)
            ReDim Curve_Temp(9)
            ReDim StageType(4)
            ReDim StageDiff(4)
        End Sub
    End Structure
    Protected Structure RDT5_StructRDT2
        Dim Status As Byte
        Dim Diff() As Single
        Dim Curve_Day() As UShort
        Dim Curve_Temp() As Single
        Dim StageType() As Byte
        Dim StageDiff() As Single

        Public Sub Initialize()
            ReDim Diff(4)
            ReDim Curve_Day(9)
            ReDim Curve_Temp(9)
            ReDim StageType(4)
            ReDim StageDiff(4)
        End Sub
    End Structure

#End Region

    Public ReadOnly Property IsRDTDefined As Boolean
        Get
            Return m_objDevicesGroupsManager.IsDeviceConnected("RDT5", TypeOfIO.NET)
        End Get
    End Property

    ''' <summary>
    ''' Both structures are value-type fields, so Initialize sizes the arrays in the fields
    ''' themselves.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 120
        Me._ShowColumnsHeader = True
        m_objArrayRdt1.Initialize()
        m_objArrayRdt2.Initialize()
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' One record holds both structures back to back, and the table holds exactly that one
        ' record.
        m_intRecordSize = Utilities.sizeof(m_objArrayRdt1) + Utilities.sizeof(m_objArrayRdt2)
        m_intTotalTableDataSize = m_intRecordSize
    End Sub


    ''' <summary>
    ''' Returns an empty string when the table may be shown, else a language key. It needs a
    ''' connected RDT5 device whose DeviceNumber is 1. The loop stops at the first such device;
    ''' otherwise IntDeviceNumber keeps the number of the last device checked, so the test after the
    ''' loop fails.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        Dim IntDeviceNumber As Byte
        Dim Ret As Boolean
        m_listIntDevicesID.Clear()
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("RDT5", TypeOfIO.NET) Then
            m_listIntDevicesID.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("RDT5", TypeOfIO.NET, True))
            For i As Byte = 0 To m_listIntDevicesID.Count - 1
                IntDeviceNumber = m_objDevicesGroupsManager.DeviceNumber(m_listIntDevicesID.Item(i))
                If IntDeviceNumber = 1 Then
                    Exit For
                End If
            Next
            If IntDeviceNumber = 1 Then
                Ret = True
            End If
        End If

        If Ret Then
            Return String.Empty
        Else
            Return "PP_RDTNotIstalled"
        End If
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' One grid row per curve point. Columns: 0 is the day, 1 is the curve temperature, 2 to 6
        ' are the temperature for each of the five stages.
        m_intTableTotalRows = STAGE_CURVE
        m_intTableTotalColumns = 7
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' Conversion starts at offset 1 of conv_buf, and each ElementConverterA call moves
        ' IntLocation past the element it handles. So the same order serves both read and write.
        Dim IntLocation As Integer = 1
        Try

            'RDT Diff 1------------------------------------------------------------------------
            Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.Status, data_direction, IntLocation)

            For i = 0 To STAGE_DIFF - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.Diff(i), data_direction, IntLocation)
            Next

            For i = 0 To STAGE_CURVE - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.Curve_Day(i), data_direction, IntLocation)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.Curve_Temp(i), data_direction, IntLocation)
            Next


            For i = 0 To STAGE_DIFF - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.StageType(i), data_direction, IntLocation)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt1.StageDiff(i), data_direction, IntLocation)
            Next

            'RDT Diff 2-------------------------------------------------------------------------------------------------
            Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.Status, data_direction, IntLocation)

            For i = 0 To STAGE_DIFF - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.Diff(i), data_direction, IntLocation)
            Next

            For i = 0 To STAGE_CURVE - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.Curve_Day(i), data_direction, IntLocation)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.Curve_Temp(i), data_direction, IntLocation)
            Next


            For i = 0 To STAGE_DIFF - 1
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.StageType(i), data_direction, IntLocation)
                Utilities.ElementConverterA(conv_buf, m_objArrayRdt2.StageDiff(i), data_direction, IntLocation)
            Next


        Catch ex As Exception
            Utilities.WriteErrorToFile("RDT", "CopyData", m_intControllerID, 0, ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Only column 1 (curve temperature) gets a range, 0.5 to 50 °C converted to the user's display
    ''' unit. Every other column keeps 0/0 and an empty message.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        'Default
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Select Case col_num
            Case 1
                'Temperature Min-Max in Celsius: 0.5-50
                m_objNumricMinMaxValue.MinValue = TempToView(0.5F, False)
                m_objNumricMinMaxValue.MaxValue = TempToView(50.0F, False)
        End Select

        Return m_objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' On failure, and on empty input, the cell is restored from help_array, which holds the last
    ''' accepted value. A valid value is written both to the copy and to help_array, so later checks
    ''' compare against it.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.OK
        m_objCheckValidationResult.ErrorMsg = ""

        ' When default validation reports true, the edit is dropped and the previous value is put
        ' back.
        If CheckDefaultValidation(value) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        Else

            Try
                If m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num).ToString = "" Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                End If
                Select Case col_num
                    Case 0
                        ' Day range −7 to 300. Negative days are stored as high unsigned values
                        ' (see ConvertDataFromStructureToDataTable).
                        MinValue = -7
                        MaxValue = 300
                    Case 1
                        MinValue = TempToView(0.5F, False)
                        MaxValue = TempToView(50.0F, False)
                End Select

                ' Columns other than 0 and 1 keep MinValue = MaxValue = 0.
                If Utilities.CheckMinMaxValue(value, MinValue, MaxValue) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                    help_array(row_num, col_num) = value
                Else
                    m_objCheckValidationResult.SetError(MinValue, MaxValue, CheckValidErrorCodes.Out_of_range, "LangKey_CheckValidMsg")
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                End If
                Return m_objCheckValidationResult
            Catch ex As Exception
                Utilities.WriteErrorToFile("RDT5", "CheckValidation", m_intControllerID, 0, ex.ToString)
            End Try
        End If

    End Function

    ''' <summary>
    ''' Five metadata rows are looked up by FieldName. In their LangKey text, "LangKey_Stage"
    ''' becomes a stage-specific key: if StageType(0) = 0, RDT1_First_Stage1 gets
    ''' "LangKey_Stage1_Heat". If any row is missing, FirstOrDefault gives Nothing, the member
    ''' access throws, and the method returns False.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional isWeb As Boolean = False) As Boolean
        'Prepare MDTTable for translate
        Try

            Dim first_row1 As DataRow = Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RDT1_First_Stage1")).FirstOrDefault()

            Dim first_row2 As DataRow = Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RDT1_First_Stage2")).FirstOrDefault()

            Dim first_row3 As DataRow = Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RDT1_First_Stage3")).FirstOrDefault()
            Dim first_row4 As DataRow = Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RDT1_First_Stage4")).FirstOrDefault()

            Dim first_row5 As DataRow = Me.MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "RDT1_First_Stage5")).FirstOrDefault()


            ' IIf evaluates both branches; only the string chosen by the StageType test is used.
            Dim StrStageName1 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "1", IIf(m_objArrayRdt1.StageType(0) = StageType.HEAT, "Heat", "Cool"))
            Dim StrStageName2 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "2", IIf(m_objArrayRdt1.StageType(1) = StageType.HEAT, "Heat", "Cool"))
            Dim StrStageName3 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "3", IIf(m_objArrayRdt1.StageType(2) = StageType.HEAT, "Heat", "Cool"))
            Dim StrStageName4 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "4", IIf(m_objArrayRdt1.StageType(3) = StageType.HEAT, "Heat", "Cool"))
            Dim StrStageName5 As String = String.Format("{0}{1}_{2}", "LangKey_Stage", "5", IIf(m_objArrayRdt1.StageType(4) = StageType.HEAT, "Heat", "Cool"))


            Dim new_str As String = first_row1.Item("LangKey").ToString
            new_str = new_str.Replace("LangKey_Stage", StrStageName1)
            first_row1.Item("LangKey") = new_str
            new_str = ""

            new_str = first_row2.Item("LangKey").ToString
            new_str = new_str.Replace("LangKey_Stage", StrStageName2)
            first_row2.Item("LangKey") = new_str
            new_str = ""

            new_str = first_row3.Item("LangKey").ToString
            new_str = new_str.Replace("LangKey_Stage", StrStageName3)
            first_row3.Item("LangKey") = new_str
            new_str = ""

            new_str = first_row4.Item("LangKey").ToString
            new_str = new_str.Replace("LangKey_Stage", StrStageName4)
            first_row4.Item("LangKey") = new_str
            new_str = ""

            new_str = first_row5.Item("LangKey").ToString
            new_str = new_str.Replace("LangKey_Stage", StrStageName5)
            first_row5.Item("LangKey") = new_str

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("RDT5Table1", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString, 0)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Only RDT1 is shown. For each stage, columns 2 to 6 show the curve temperature plus that
    ''' stage's diff, both in view units. For example, 20.0 with a stage diff of 1.5 gives 21.5.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Dim TempView, TempTransmit As Single
        Try


            For r As Integer = 0 To m_intTableTotalRows - 1
                TempTransmit = m_objArrayRdt1.Curve_Day(r)
                ' Curve_Day is unsigned, so days from 65529 up are shown as negative via value −
                ' 65536. For example, 65534 shows as −2 and 65529 as −7, which is the column-0
                ' minimum in CheckValidation.
                If TempTransmit >= 65534 - 5 Then
                    TempTransmit = TempTransmit - 65535 - 1
                End If

                dg_table.AddData(TempTransmit, r, 0)
                dg_table.AddData(TempToView(m_objArrayRdt1.Curve_Temp(r), False), r, 1)

                TempView = TempToView(m_objArrayRdt1.Curve_Temp(r), False)
                ' A day of 0 marks a curve point with no stage values, so its stage cells get
                ' EMPTY_CELL.
                If Not TempTransmit = 0 Then

                    dg_table.AddData(TempView + DiffToView(m_objArrayRdt1.StageDiff(0)), r, 2)
                    dg_table.AddData(TempView + DiffToView(m_objArrayRdt1.StageDiff(1)), r, 3)
                    dg_table.AddData(TempView + DiffToView(m_objArrayRdt1.StageDiff(2)), r, 4)
                    dg_table.AddData(TempView + DiffToView(m_objArrayRdt1.StageDiff(3)), r, 5)
                    dg_table.AddData(TempView + DiffToView(m_objArrayRdt1.StageDiff(4)), r, 6)
                Else

                    dg_table.AddData(EMPTY_CELL, r, 2)
                    dg_table.AddData(EMPTY_CELL, r, 3)
                    dg_table.AddData(EMPTY_CELL, r, 4)
                    dg_table.AddData(EMPTY_CELL, r, 5)
                    dg_table.AddData(EMPTY_CELL, r, 6)
                End If

            Next


            ' help_array must match the grid just built, because CheckValidation restores rejected
            ' cells from it.
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("RDT5", "ConvertDataFromStructureToDataTable", m_intControllerID, 0, ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Writes back only columns 0 and 1 of RDT1. Stage columns are derived values and are not
    ''' written to any structure.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim TempView As Single
        For i = 0 To m_intTableTotalRows - 1
            TempView = CSng(dg_table.Item(i, 0))
            ' Reverses the display mapping: −2 + 65536 = 65534, so the value fits the unsigned
            ' Curve_Day field.
            If TempView < 0 Then
                TempView = TempView + 65536
            End If

            m_objArrayRdt1.Curve_Day(i) = TempView
            m_objArrayRdt1.Curve_Temp(i) = TempToTransmit(dg_table.Item(i, 1))
        Next
    End Sub

End Class
