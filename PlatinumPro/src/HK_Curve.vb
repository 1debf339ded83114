' Holds one record of a controller's curve settings in one of three in-memory layouts, and moves
' it between the inherited conversion buffer and a two-column display grid. m_intMemoryVersion
' picks the layout: 1 to 15 use the first structure, 16 to 26 use the one that adds
' TunnelAlarmTemp, and every other value uses the one whose precision block adds three THI fields.
' InitializeTable sizes the record from that layout, and CopyData fills or empties it field by
' field through conv_buf. On the display side, SetRowsAndColsNum and PrepareMDT shape the grid,
' and ConvertDataFromStructureToDataTable then writes values into column 1. All of them branch on
' the same inherited state: memory version, vent mode, controller type, natural ventilation and,
' for the newest layout, the program setup's THI mode.
Imports DalnoMex
Imports DalnoMex.Utilities

Public Class HK_Curve
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Layout for memory versions 1 to 15. Its field order is the order CopyData transfers them. In
    ''' versions 1 to 12 the two FloorHeat fields are never transferred, so they keep whatever value
    ''' they already hold.
    ''' </summary>
    Private Structure HK_GeneralCurve_Struct
        Dim TargetTemp As Short
        Dim LowAlarmTemp As Short
        Dim HighAlarmTemp As Short
        Dim TargetPressure As UShort
        Dim Precision As HK_CurvePrecision_Struct
        Dim Standard As HK_CurveStandard_Struct
    End Structure

    ''' <summary>
    ''' Layout for memory versions 16 to 26. It differs from the first layout only by
    ''' TunnelAlarmTemp, which sits between HighAlarmTemp and TargetPressure both here and in the
    ''' transfer order.
    ''' </summary>
    Private Structure HK_GeneralCurve_StructNew
        Dim TargetTemp As Short
        Dim LowAlarmTemp As Short
        Dim HighAlarmTemp As Short
        Dim TunnelAlarmTemp As Short
        Dim TargetPressure As UShort
        Dim Precision As HK_CurvePrecision_Struct
        Dim Standard As HK_CurveStandard_Struct
    End Structure

    ''' <summary>
    ''' Layout for every memory version outside 1 to 26. It equals the 16 to 26 layout except that
    ''' Precision uses the Ver2 block with three extra THI values.
    ''' </summary>
    Private Structure HK_GeneralCurve_StructVer2
        Dim TargetTemp As Short
        Dim LowAlarmTemp As Short
        Dim HighAlarmTemp As Short
        Dim TunnelAlarmTemp As Short
        Dim TargetPressure As UShort
        Dim Precision As HK_CurvePrecision_Struct_Ver2
        Dim Standard As HK_CurveStandard_Struct
    End Structure

    ''' <summary>
    ''' Only the field whose version range matches m_intMemoryVersion is read or written by the
    ''' methods below; the code here never touches the other two for that version.
    ''' </summary>
    Private m_structHK As HK_GeneralCurve_Struct
    Private m_structHK_New As HK_GeneralCurve_StructNew
    Private m_structHK_Ver2 As HK_GeneralCurve_StructVer2

    ''' <summary>
    ''' Temperature members use 10000 as a value that the grid writers show as "----" instead of
    ''' converting it. MinLevel and MaxLevel are bytes and are put into the grid unconverted.
    ''' </summary>
    Private Structure HK_CurvePrecision_Struct
        Dim HeatTemp As Short
        Dim TunnelTemp As Short
        Dim FloorHeat_1 As Short
        Dim FloorHeat_2 As Short
        Dim MinLevel As Byte
        Dim MaxLevel As Byte
    End Structure

    ''' <summary>
    ''' The three BeforeTHI values come after MaxLevel. CopyData transfers them there, ahead of the
    ''' Standard block, whatever the vent mode.
    ''' </summary>
    Private Structure HK_CurvePrecision_Struct_Ver2
        Dim HeatTemp As Short
        Dim TunnelTemp As Short
        Dim FloorHeat_1 As Short
        Dim FloorHeat_2 As Short
        Dim MinLevel As Byte
        Dim MaxLevel As Byte
        Dim CalcTargetBeforeTHI As Short
        Dim HeatBeforeTHI As Short
        Dim LowAlarmBeforeTHI As Short
    End Structure

    ''' <summary>
    ''' Transferred only in Standard vent mode. The grid writers here show MinVentOn, MinVentOff
    ''' and, with natural ventilation, CurtainMin and CurtainMax; CurtainOpen and CurtainClose are
    ''' transferred but never displayed.
    ''' </summary>
    Private Structure HK_CurveStandard_Struct
        Dim MinVentOn As Short
        Dim MinVentOff As Short
        Dim CurtainMin As Short
        Dim CurtainMax As Short
        Dim CurtainOpen As Short
        Dim CurtainClose As Short
    End Structure

    Public Sub New()
        ' The S suffix makes the literal a Short; its value is 82, as the trailing note says.
        m_intTableCommandID = &H52S  '82
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base initialisation runs first, and the switch below then reads m_intMemoryVersion.
        ' Any version the base sets from the preferences is therefore already in place.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The ranges match the layout choice in CopyData. For example, version 20 sizes the record
        ' as the 16 to 26 layout. A version of 0 or below is not in either range, so it falls to
        ' Case Else and gets the newest layout's size.
        Select Case m_intMemoryVersion
            Case 1 To 15
                struct_size = sizeof(m_structHK)
            Case 16 To 26
                struct_size = sizeof(m_structHK_New)
            Case Else
                struct_size = sizeof(m_structHK_Ver2)
        End Select
        ' The record size is the whole structure, Standard block included, and depends only on the
        ' version range. It does not change with vent mode, even though CopyData skips the
        ' Standard block outside Standard vent mode.
        m_intRecordSize = struct_size
    End Sub

    ''' <summary>
    ''' Moves the record for the current version range between conv_buf and the matching structure,
    ''' in the direction given by data_direction. Every branch passes its fields in a fixed sequence
    ''' that shares one index. That sequence must therefore stay in step with the structure order
    ''' above, and inserting or moving a call shifts every field after it.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The shared position starts at 1, not 0, for every branch.
        Dim index As Integer = 1

        Select Case m_intMemoryVersion
            ' Versions 1 to 12 skip FloorHeat_1 and FloorHeat_2. After TunnelTemp the transfer
            ' goes straight to MinLevel.
            Case 1 To 12
                ElementConverterA(conv_buf, m_structHK.TargetTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.LowAlarmTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.HighAlarmTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.TargetPressure, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.Precision.HeatTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.Precision.TunnelTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.Precision.MinLevel, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.Precision.MaxLevel, data_direction, index)
                ' In any other vent mode the six Standard values are neither read nor written, and
                ' the transfer for this branch ends after MaxLevel.
                If m_enumVentMode = DalnoMex.VentMode.Standard Then
                    ElementConverterA(conv_buf, m_structHK.Standard.MinVentOn, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK.Standard.MinVentOff, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK.Standard.CurtainMin, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK.Standard.CurtainMax, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK.Standard.CurtainOpen, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK.Standard.CurtainClose, data_direction, index)
                End If
            ' Same structure as versions 1 to 12, but the two FloorHeat values are now transferred
            ' between TunnelTemp and MinLevel.
            Case 13 To 15
                ElementConverterA(conv_buf, m_structHK.TargetTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.LowAlarmTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.HighAlarmTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.TargetPressure, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.Precision.HeatTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.Precision.TunnelTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.Precision.FloorHeat_1, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.Precision.FloorHeat_2, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.Precision.MinLevel, data_direction, index)
                ElementConverterA(conv_buf, m_structHK.Precision.MaxLevel, data_direction, index)
                If m_enumVentMode = DalnoMex.VentMode.Standard Then
                    ElementConverterA(conv_buf, m_structHK.Standard.MinVentOn, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK.Standard.MinVentOff, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK.Standard.CurtainMin, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK.Standard.CurtainMax, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK.Standard.CurtainOpen, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK.Standard.CurtainClose, data_direction, index)
                End If
            ' The first range that uses the second layout. TunnelAlarmTemp is transferred right
            ' after HighAlarmTemp and ahead of TargetPressure.
            Case 16 To 26
                ElementConverterA(conv_buf, m_structHK_New.TargetTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_New.LowAlarmTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_New.HighAlarmTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_New.TunnelAlarmTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_New.TargetPressure, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_New.Precision.HeatTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_New.Precision.TunnelTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_New.Precision.FloorHeat_1, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_New.Precision.FloorHeat_2, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_New.Precision.MinLevel, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_New.Precision.MaxLevel, data_direction, index)
                If m_enumVentMode = DalnoMex.VentMode.Standard Then
                    ElementConverterA(conv_buf, m_structHK_New.Standard.MinVentOn, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK_New.Standard.MinVentOff, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK_New.Standard.CurtainMin, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK_New.Standard.CurtainMax, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK_New.Standard.CurtainOpen, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK_New.Standard.CurtainClose, data_direction, index)
                End If
            ' Covers every version above 26, and also any version below 1, because those match no
            ' other Case.
            Case Else
                ElementConverterA(conv_buf, m_structHK_Ver2.TargetTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.LowAlarmTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.HighAlarmTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.TunnelAlarmTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.TargetPressure, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.Precision.HeatTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.Precision.TunnelTemp, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.Precision.FloorHeat_1, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.Precision.FloorHeat_2, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.Precision.MinLevel, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.Precision.MaxLevel, data_direction, index)

                ' The THI values follow MaxLevel and precede the optional Standard block. Because
                ' they sit outside the vent-mode check, they are transferred in every vent mode.
                ElementConverterA(conv_buf, m_structHK_Ver2.Precision.CalcTargetBeforeTHI, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.Precision.HeatBeforeTHI, data_direction, index)
                ElementConverterA(conv_buf, m_structHK_Ver2.Precision.LowAlarmBeforeTHI, data_direction, index)

                If m_enumVentMode = DalnoMex.VentMode.Standard Then
                    ElementConverterA(conv_buf, m_structHK_Ver2.Standard.MinVentOn, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK_Ver2.Standard.MinVentOff, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK_Ver2.Standard.CurtainMin, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK_Ver2.Standard.CurtainMax, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK_Ver2.Standard.CurtainOpen, data_direction, index)
                    ElementConverterA(conv_buf, m_structHK_Ver2.Standard.CurtainClose, data_direction, index)
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Sets the grid shape the ConvertFor writers fill. The highest row index any writer uses for a
    ''' case stays below the count chosen here; for example, the pig writer for versions 13 to 15
    ''' reaches row 11 with 12 rows.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If m_enumVentMode = DalnoMex.VentMode.Standard Then
            ' In Standard vent mode the count depends only on natural ventilation: 10 rows with
            ' it, 8 without, for every memory version.
            m_intTableTotalRows = IIf(m_enumNaturalVentilation = YES_NO.Yes, 10, 8)
        Else
            ' Outside Standard vent mode the count grows with the layout. Versions 1 to 12 give 10
            ' rows for every controller type. Later ranges give two more rows to Pig_VB and
            ' Sinuc2000, which matches the two FloorHeat rows only the pig writer fills.
            Select Case m_intMemoryVersion
                Case 1 To 12
                    m_intTableTotalRows = 10
                Case 13 To 15
                    Select Case m_enumPlatinumType
                        Case ControllerType.Pig_VB, ControllerType.Sinuc2000                 'pig
                            m_intTableTotalRows = 12
                        Case Else
                            m_intTableTotalRows = 10
                    End Select
                Case 16 To 26
                    Select Case m_enumPlatinumType
                        Case ControllerType.Pig_VB, ControllerType.Sinuc2000                 'pig
                            m_intTableTotalRows = 13
                        Case Else
                            m_intTableTotalRows = 11
                    End Select
                Case Else
                    Select Case m_enumPlatinumType
                        Case ControllerType.Pig_VB, ControllerType.Sinuc2000                 'pig
                            m_intTableTotalRows = 13
                        Case Else
                            ' Only the newest layout depends on THI mode. Anything other than
                            ' NoTHI adds three rows (11 to 14), one for each BeforeTHI value.
                            If m_objProgramSetup.ThiMode = THI_Mode.NoTHI Then
                                m_intTableTotalRows = 11
                            Else
                                m_intTableTotalRows = 14
                            End If
                    End Select
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Drops grid rows by field name so the row set fits the controller type, memory version,
    ''' natural ventilation and THI mode. It returns True when every removal finished. On any
    ''' exception it logs the method name and message and returns False.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            ' Floor-heat rows are kept only for Pig_VB and Sinuc2000, the two types whose writer
            ' fills them.
            If m_enumPlatinumType <> ControllerType.Pig_VB And m_enumPlatinumType <> ControllerType.Sinuc2000 Then
                RemoveRowMDTByFieldName("HK_Curve_FloorHeat1")
                RemoveRowMDTByFieldName("HK_Curve_FloorHeat2")
            End If
            ' Curtain rows are dropped only from version 23 on, and only without natural
            ' ventilation. Versions up to 22 keep them in every case.
            If m_intMemoryVersion > 22 Then
                If m_enumNaturalVentilation = YES_NO.No Then
                    RemoveRowMDTByFieldName("HK_Curve_CurtainMinimum")
                    RemoveRowMDTByFieldName("HK_Curve_CurtainMaximum")
                End If
                ' This check is nested inside the version-above-22 test, so the THI rows are
                ' dropped only for version 27 and up. A version below 1, which also uses the
                ' newest layout, never reaches it.
                If m_intMemoryVersion >= 27 Then
                    If m_objProgramSetup.ThiMode = THI_Mode.NoTHI Then
                        RemoveRowMDTByFieldName("HK_Curve_TargetTempTHI")
                        RemoveRowMDTByFieldName("HK_Curve_HeatTempTHI")
                        RemoveRowMDTByFieldName("HK_Curve_LowAlarmTenpTHI")
                    End If
                End If
            End If
            Return True
        Catch ex As Exception
            WriteErrorToFile("HK_Curve", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, 0, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Picks one writer for the grid. Standard vent mode uses the same writer for every controller
    ''' type. Otherwise Pig_VB and Sinuc2000 get the pig writer and all other types get the
    ''' precision writer.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As Lang)
        If m_enumVentMode = DalnoMex.VentMode.Standard Then
            Call ConvertForStandard(dg_table)
        Else
            Select Case m_enumPlatinumType
                Case ControllerType.Pig_VB, ControllerType.Sinuc2000              'Pig
                    Call ConvertForPig(dg_table)
                Case Else
                    Call ConvertForPrecision(dg_table)
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Writes column 1 for Pig_VB and Sinuc2000 outside Standard vent mode, using fixed row indices
    ''' per version range. Each temperature except TargetTemp is tested for 10000 and shown as
    ''' "----", and all other temperatures go through TempToView_Int.
    ''' </summary>
    Private Sub ConvertForPig(ByRef dg_table As DalnoMex.datagridTable)
        Select Case m_intMemoryVersion
            Case 1 To 12
                ' TargetTemp is converted without the 10000 test in every branch of this writer.
                dg_table.Item(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If (m_structHK.Precision.HeatTemp = 10000) Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK.Precision.HeatTemp)
                End If
                If (m_structHK.Precision.TunnelTemp = 10000) Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK.Precision.TunnelTemp)
                End If

                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table.Item(3, 1) = "----"
                Else
                    dg_table.Item(3, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table.Item(4, 1) = "----"
                Else
                    dg_table.Item(4, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                ' TargetPressure is a UShort, so <= 0 holds only for 0. Any other value is divided
                ' by 1000 as a Double, so 2500 becomes 2.5 before PressureToView. IIf evaluates
                ' both arguments, so PressureToView also runs when the value is 0; only the chosen
                ' result is stored.
                dg_table.Item(6, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                ' In this range rows 5 and 7 are not written by this method. The levels go to rows
                ' 8 and 9, the last of the 10 rows.
                dg_table.Item(8, 1) = m_structHK.Precision.MinLevel
                dg_table.Item(9, 1) = m_structHK.Precision.MaxLevel
            ' The FloorHeat values take rows 2 and 3, pushing TunnelTemp to row 4 and the alarms
            ' to rows 5 and 6. Rows 7 and 9 are left unwritten, and MaxLevel lands on row 11 of
            ' 12.
            Case 13 To 15
                dg_table.Item(0, 1) = TempToView_Int(m_structHK.TargetTemp)

                If m_structHK.Precision.HeatTemp = 10000 Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK.Precision.HeatTemp)
                End If
                If m_structHK.Precision.FloorHeat_1 = 10000 Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK.Precision.FloorHeat_1)
                End If
                If m_structHK.Precision.FloorHeat_2 = 10000 Then
                    dg_table.Item(3, 1) = "----"
                Else
                    dg_table.Item(3, 1) = TempToView_Int(m_structHK.Precision.FloorHeat_2)
                End If
                If m_structHK.Precision.TunnelTemp = 10000 Then
                    dg_table.Item(4, 1) = "----"
                Else
                    dg_table.Item(4, 1) = TempToView_Int(m_structHK.Precision.TunnelTemp)
                End If
                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table.Item(5, 1) = "----"
                Else
                    dg_table.Item(5, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table.Item(6, 1) = "----"
                Else
                    dg_table.Item(6, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                dg_table.Item(8, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                dg_table.Item(10, 1) = m_structHK.Precision.MinLevel
                dg_table.Item(11, 1) = m_structHK.Precision.MaxLevel
            ' TunnelAlarmTemp adds row 7, shifting pressure to row 9 and the levels to rows 11 and
            ' 12. That fills 13 rows, with rows 8 and 10 left unwritten.
            Case 16 To 26
                dg_table.Item(0, 1) = TempToView_Int(m_structHK_New.TargetTemp)
                If m_structHK_New.Precision.HeatTemp = 10000 Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK_New.Precision.HeatTemp)
                End If
                If m_structHK_New.Precision.FloorHeat_1 = 10000 Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK_New.Precision.FloorHeat_1)
                End If
                If m_structHK_New.Precision.FloorHeat_2 = 10000 Then
                    dg_table.Item(3, 1) = "----"
                Else
                    dg_table.Item(3, 1) = TempToView_Int(m_structHK_New.Precision.FloorHeat_2)
                End If
                If m_structHK_New.Precision.TunnelTemp = 10000 Then
                    dg_table.Item(4, 1) = "----"
                Else
                    dg_table.Item(4, 1) = TempToView_Int(m_structHK_New.Precision.TunnelTemp)
                End If
                If m_structHK_New.LowAlarmTemp = 10000 Then
                    dg_table.Item(5, 1) = "----"
                Else
                    dg_table.Item(5, 1) = TempToView_Int(m_structHK_New.LowAlarmTemp)
                End If
                If m_structHK_New.HighAlarmTemp = 10000 Then
                    dg_table.Item(6, 1) = "----"
                Else
                    dg_table.Item(6, 1) = TempToView_Int(m_structHK_New.HighAlarmTemp)
                End If
                If m_structHK_New.TunnelAlarmTemp = 10000 Then
                    dg_table.Item(7, 1) = "----"
                Else
                    dg_table.Item(7, 1) = TempToView_Int(m_structHK_New.TunnelAlarmTemp)
                End If
                dg_table.Item(9, 1) = IIf(m_structHK_New.TargetPressure <= 0, "----", PressureToView(m_structHK_New.TargetPressure / 1000))
                dg_table.Item(11, 1) = m_structHK_New.Precision.MinLevel
                dg_table.Item(12, 1) = m_structHK_New.Precision.MaxLevel
            ' The newest layout uses exactly the 16 to 26 row positions. Its three BeforeTHI
            ' values are not shown for these controller types, which is why their row count does
            ' not depend on THI mode.
            Case Else
                dg_table.Item(0, 1) = TempToView_Int(m_structHK_Ver2.TargetTemp)
                If m_structHK_Ver2.Precision.HeatTemp = 10000 Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK_Ver2.Precision.HeatTemp)
                End If
                If m_structHK_Ver2.Precision.FloorHeat_1 = 10000 Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK_Ver2.Precision.FloorHeat_1)
                End If
                If m_structHK_Ver2.Precision.FloorHeat_2 = 10000 Then
                    dg_table.Item(3, 1) = "----"
                Else
                    dg_table.Item(3, 1) = TempToView_Int(m_structHK_Ver2.Precision.FloorHeat_2)
                End If
                If m_structHK_Ver2.Precision.TunnelTemp = 10000 Then
                    dg_table.Item(4, 1) = "----"
                Else
                    dg_table.Item(4, 1) = TempToView_Int(m_structHK_Ver2.Precision.TunnelTemp)
                End If
                If m_structHK_Ver2.LowAlarmTemp = 10000 Then
                    dg_table.Item(5, 1) = "----"
                Else
                    dg_table.Item(5, 1) = TempToView_Int(m_structHK_Ver2.LowAlarmTemp)
                End If
                If m_structHK_Ver2.HighAlarmTemp = 10000 Then
                    dg_table.Item(6, 1) = "----"
                Else
                    dg_table.Item(6, 1) = TempToView_Int(m_structHK_Ver2.HighAlarmTemp)
                End If
                If m_structHK_Ver2.TunnelAlarmTemp = 10000 Then
                    dg_table.Item(7, 1) = "----"
                Else
                    dg_table.Item(7, 1) = TempToView_Int(m_structHK_Ver2.TunnelAlarmTemp)
                End If
                dg_table.Item(9, 1) = IIf(m_structHK_Ver2.TargetPressure <= 0, "----", PressureToView(m_structHK_Ver2.TargetPressure / 1000))
                dg_table.Item(11, 1) = m_structHK_Ver2.Precision.MinLevel
                dg_table.Item(12, 1) = m_structHK_Ver2.Precision.MaxLevel
        End Select
    End Sub

    ''' <summary>
    ''' Writes column 1 for controller types other than Pig_VB and Sinuc2000 outside Standard vent
    ''' mode. It never shows the FloorHeat values, and it applies the same 10000 and zero-pressure
    ''' rules as the pig writer.
    ''' </summary>
    Private Sub ConvertForPrecision(ByRef dg_table As DalnoMex.datagridTable)
        Select Case m_intMemoryVersion
            ' Versions 1 to 12 and 13 to 15 write identical rows: 0 to 4, then pressure at 6 and
            ' the levels at 8 and 9. Rows 5 and 7 are not written, and the FloorHeat values read
            ' in 13 to 15 are not displayed.
            Case 1 To 12
                dg_table.Item(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If (m_structHK.Precision.HeatTemp = 10000) Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK.Precision.HeatTemp)
                End If
                If (m_structHK.Precision.TunnelTemp = 10000) Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK.Precision.TunnelTemp)
                End If

                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table.Item(3, 1) = "----"
                Else
                    dg_table.Item(3, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table.Item(4, 1) = "----"
                Else
                    dg_table.Item(4, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                dg_table.Item(6, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                dg_table.Item(8, 1) = m_structHK.Precision.MinLevel
                dg_table.Item(9, 1) = m_structHK.Precision.MaxLevel
            Case 13 To 15
                dg_table.Item(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If (m_structHK.Precision.HeatTemp = 10000) Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK.Precision.HeatTemp)
                End If
                If (m_structHK.Precision.TunnelTemp = 10000) Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK.Precision.TunnelTemp)
                End If
                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table.Item(3, 1) = "----"
                Else
                    dg_table.Item(3, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table.Item(4, 1) = "----"
                Else
                    dg_table.Item(4, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                dg_table.Item(6, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                dg_table.Item(8, 1) = m_structHK.Precision.MinLevel
                dg_table.Item(9, 1) = m_structHK.Precision.MaxLevel
            ' TunnelAlarmTemp takes row 5, so pressure moves to row 7 and the levels to rows 9 and
            ' 10, the last of 11 rows.
            Case 16 To 26
                dg_table.Item(0, 1) = TempToView_Int(m_structHK_New.TargetTemp)
                If m_structHK_New.Precision.HeatTemp = 10000 Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK_New.Precision.HeatTemp)
                End If
                If (m_structHK_New.Precision.TunnelTemp = 10000) Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK_New.Precision.TunnelTemp)
                End If
                If m_structHK_New.LowAlarmTemp = 10000 Then
                    dg_table.Item(3, 1) = "----"
                Else
                    dg_table.Item(3, 1) = TempToView_Int(m_structHK_New.LowAlarmTemp)
                End If
                If m_structHK_New.HighAlarmTemp = 10000 Then
                    dg_table.Item(4, 1) = "----"
                Else
                    dg_table.Item(4, 1) = TempToView_Int(m_structHK_New.HighAlarmTemp)
                End If
                If m_structHK_New.TunnelAlarmTemp = 10000 Then
                    dg_table.Item(5, 1) = "----"
                Else
                    dg_table.Item(5, 1) = TempToView_Int(m_structHK_New.TunnelAlarmTemp)
                End If
                dg_table.Item(7, 1) = IIf(m_structHK_New.TargetPressure <= 0, "----", PressureToView(m_structHK_New.TargetPressure / 1000))
                dg_table.Item(9, 1) = m_structHK_New.Precision.MinLevel
                dg_table.Item(10, 1) = m_structHK_New.Precision.MaxLevel
            Case Else
                ' A running counter replaces fixed indices so that the three THI values can be
                ' slotted in without shifting every later index by hand. With THI1000 the rows
                ' are: target 0, CalcTargetBeforeTHI 1, HeatBeforeTHI 2, heat 3, tunnel 4,
                ' LowAlarmBeforeTHI 5, low alarm 6, high alarm 7, tunnel alarm 8, pressure 9,
                ' MinLevel 10, MaxLevel 11. Without it the rows are 0 to 8 with no gaps.
                Dim row As Byte = 0
                dg_table.Item(row, 1) = TempToView_Int(m_structHK_Ver2.TargetTemp)
                row = row + 1
                ' Only THI1000 inserts the extra rows here. SetRowsAndColsNum and PrepareMDT
                ' instead test against NoTHI.
                If m_objProgramSetup.ThiMode = THI_Mode.THI1000 Then
                    ' Like TargetTemp, this value is converted without the 10000 test.
                    dg_table.Item(row, 1) = TempToView_Int(m_structHK_Ver2.Precision.CalcTargetBeforeTHI)
                    row = row + 1
                End If

                ' HeatBeforeTHI goes directly before HeatTemp and is tested for 10000 like the
                ' other heating values.
                If m_objProgramSetup.ThiMode = THI_Mode.THI1000 Then
                    If m_structHK_Ver2.Precision.HeatBeforeTHI = 10000 Then
                        dg_table.Item(row, 1) = "----"
                    Else
                        dg_table.Item(row, 1) = TempToView_Int(m_structHK_Ver2.Precision.HeatBeforeTHI)
                    End If
                    row = row + 1
                End If

                If m_structHK_Ver2.Precision.HeatTemp = 10000 Then
                    dg_table.Item(row, 1) = "----"
                Else
                    dg_table.Item(row, 1) = TempToView_Int(m_structHK_Ver2.Precision.HeatTemp)
                End If
                row = row + 1

                If (m_structHK_Ver2.Precision.TunnelTemp = 10000) Then
                    dg_table.Item(row, 1) = "----"
                Else
                    dg_table.Item(row, 1) = TempToView_Int(m_structHK_Ver2.Precision.TunnelTemp)
                End If
                row = row + 1

                ' LowAlarmBeforeTHI goes directly before LowAlarmTemp, after both tunnel and
                ' heating rows.
                If m_objProgramSetup.ThiMode = THI_Mode.THI1000 Then
                    If m_structHK_Ver2.Precision.LowAlarmBeforeTHI = 10000 Then
                        dg_table.Item(row, 1) = "----"
                    Else
                        dg_table.Item(row, 1) = TempToView_Int(m_structHK_Ver2.Precision.LowAlarmBeforeTHI)
                    End If
                    row = row + 1
                End If

                If m_structHK_Ver2.LowAlarmTemp = 10000 Then
                    dg_table.Item(row, 1) = "----"
                Else
                    dg_table.Item(row, 1) = TempToView_Int(m_structHK_Ver2.LowAlarmTemp)
                End If
                row = row + 1

                If m_structHK_Ver2.HighAlarmTemp = 10000 Then
                    dg_table.Item(row, 1) = "----"
                Else
                    dg_table.Item(row, 1) = TempToView_Int(m_structHK_Ver2.HighAlarmTemp)
                End If
                row = row + 1

                If m_structHK_Ver2.TunnelAlarmTemp = 10000 Then
                    dg_table.Item(row, 1) = "----"
                Else
                    dg_table.Item(row, 1) = TempToView_Int(m_structHK_Ver2.TunnelAlarmTemp)
                End If
                row = row + 1

                ' The pressure row follows the tunnel alarm in both THI cases, at row 9 with
                ' THI1000 and row 6 without.
                dg_table.Item(row, 1) = IIf(m_structHK_Ver2.TargetPressure <= 0, "----", PressureToView(m_structHK_Ver2.TargetPressure / 1000))
                row = row + 1
                dg_table.Item(row, 1) = m_structHK_Ver2.Precision.MinLevel
                row = row + 1
                ' MaxLevel is the last value, at row 11 with THI1000 or row 8 without. The counter
                ' is not advanced after it.
                dg_table.Item(row, 1) = m_structHK_Ver2.Precision.MaxLevel
        End Select
    End Sub

    ''' <summary>
    ''' Writes column 1 in Standard vent mode for every controller type. MinVentOn, MinVentOff,
    ''' CurtainMin and CurtainMax are Shorts placed in the grid unconverted. None of the Precision
    ''' values are shown in this mode.
    ''' </summary>
    Private Sub ConvertForStandard(ByRef dg_table As DalnoMex.datagridTable)
        Select Case m_intMemoryVersion
            ' Versions 1 to 12 write rows 0, 1, 2, 4, 6 and 7, leaving rows 3 and 5 unwritten.
            ' CurtainMin and CurtainMax are read by CopyData for this range but are not displayed
            ' here.
            Case 1 To 12
                dg_table.Item(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If m_structHK.LowAlarmTemp = 10000 Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If m_structHK.HighAlarmTemp = 10000 Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                dg_table.Item(4, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                dg_table.Item(6, 1) = m_structHK.Standard.MinVentOn
                dg_table.Item(7, 1) = m_structHK.Standard.MinVentOff
            ' From version 13 the rows are contiguous: pressure at 3, vent times at 4 and 5. The
            ' curtain values are written to rows 6 and 7 only with natural ventilation.
            Case 13 To 15
                dg_table.Item(0, 1) = TempToView_Int(m_structHK.TargetTemp)
                If (m_structHK.LowAlarmTemp = 10000) Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK.LowAlarmTemp)
                End If
                If (m_structHK.HighAlarmTemp = 10000) Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK.HighAlarmTemp)
                End If
                dg_table.Item(3, 1) = IIf(m_structHK.TargetPressure <= 0, "----", PressureToView(m_structHK.TargetPressure / 1000))
                dg_table.Item(4, 1) = m_structHK.Standard.MinVentOn
                dg_table.Item(5, 1) = m_structHK.Standard.MinVentOff
                If m_enumNaturalVentilation = YES_NO.Yes Then
                    dg_table.Item(6, 1) = m_structHK.Standard.CurtainMin
                    dg_table.Item(7, 1) = m_structHK.Standard.CurtainMax
                End If
            ' TunnelAlarmTemp takes row 3, moving pressure to row 4, the vent times to rows 5 and
            ' 6, and the curtain values to rows 7 and 8.
            Case 16 To 26
                dg_table.Item(0, 1) = TempToView_Int(m_structHK_New.TargetTemp)
                If (m_structHK_New.LowAlarmTemp = 10000) Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK_New.LowAlarmTemp)
                End If
                If m_structHK_New.HighAlarmTemp = 10000 Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK_New.HighAlarmTemp)
                End If
                If m_structHK_New.TunnelAlarmTemp = 10000 Then
                    dg_table.Item(3, 1) = "----"
                Else
                    dg_table.Item(3, 1) = TempToView_Int(m_structHK_New.TunnelAlarmTemp)
                End If
                dg_table.Item(4, 1) = IIf(m_structHK_New.TargetPressure <= 0, "----", PressureToView(m_structHK_New.TargetPressure / 1000))
                dg_table.Item(5, 1) = m_structHK_New.Standard.MinVentOn
                dg_table.Item(6, 1) = m_structHK_New.Standard.MinVentOff
                If m_enumNaturalVentilation = YES_NO.Yes Then
                    dg_table.Item(7, 1) = m_structHK_New.Standard.CurtainMin
                    dg_table.Item(8, 1) = m_structHK_New.Standard.CurtainMax
                End If
            ' The newest layout uses the 16 to 26 row positions unchanged. Its BeforeTHI values
            ' are not shown in Standard vent mode.
            Case Else
                dg_table.Item(0, 1) = TempToView_Int(m_structHK_Ver2.TargetTemp)
                If m_structHK_Ver2.LowAlarmTemp = 10000 Then
                    dg_table.Item(1, 1) = "----"
                Else
                    dg_table.Item(1, 1) = TempToView_Int(m_structHK_Ver2.LowAlarmTemp)
                End If
                If m_structHK_Ver2.HighAlarmTemp = 10000 Then
                    dg_table.Item(2, 1) = "----"
                Else
                    dg_table.Item(2, 1) = TempToView_Int(m_structHK_Ver2.HighAlarmTemp)
                End If
                If m_structHK_Ver2.TunnelAlarmTemp = 10000 Then
                    dg_table.Item(3, 1) = "----"
                Else
                    dg_table.Item(3, 1) = TempToView_Int(m_structHK_Ver2.TunnelAlarmTemp)
                End If
                dg_table.Item(4, 1) = IIf(m_structHK_Ver2.TargetPressure <= 0, "----", PressureToView(m_structHK_Ver2.TargetPressure / 1000))
                dg_table.Item(5, 1) = m_structHK_Ver2.Standard.MinVentOn
                dg_table.Item(6, 1) = m_structHK_Ver2.Standard.MinVentOff
                If m_enumNaturalVentilation = YES_NO.Yes Then
                    dg_table.Item(7, 1) = m_structHK_Ver2.Standard.CurtainMin
                    dg_table.Item(8, 1) = m_structHK_Ver2.Standard.CurtainMax
                End If
        End Select
    End Sub
End Class
