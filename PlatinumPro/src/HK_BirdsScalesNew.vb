' Holds bird-scale weight readings for one controller table and maps them between a raw conversion
' buffer, a two-column grid and a row layout (MDT) that is trimmed to fit. InitializeTable must
' run first: it picks the scale count (2 or 4) and the P_Bro_Or_Bre flag from the controller type
' and memory version, allocates both structures and sizes the record. CopyData then moves the
' per-scale fields and the two total entries to or from conv_buf in a fixed order.
' SetRowsAndColsNum, ConvertDataFromStructureToDataTable and PrepareMDT each branch on the same
' three inputs: P_Bro_Or_Bre, SeparateFemaleMale and memory version 26. Row counts, written rows
' and removed MDT rows have to stay in step across these three methods.
Option Explicit On

Imports DalnoMex

''' <summary>
''' Handles HotKey bird scales weight data
''' </summary>
Public Class HK_BirdsScalesNew
    Inherits cPlatinumProTable

#Region "Properties "


    ''' <summary>
    ''' One entry per scale in each array. It is allocated in InitializeTable, and CopyData and the
    ''' grid conversion index it directly.
    ''' </summary>
    Private m_PerScale As HK_Per_Scales_Struct
    ''' <summary>
    ''' Every array holds two entries. The split female/male layout shows index 0 and index 1 as two
    ''' groups. The combined layout shows only index 0.
    ''' </summary>
    Private m_TotalScale As HK_Total_Scales_Struct
    ''' <summary>
    ''' Set to 2 or 4 in InitializeTable. It sizes the per-scale arrays and bounds the first
    ''' CopyData loop.
    ''' </summary>
    Private m_intTotalBirdScales As Byte
    ''' <summary>
    ''' Set from the controller type in InitializeTable. When True, the grid layout depends on
    ''' SeparateFemaleMale. When False, the split layout is always used.
    ''' </summary>
    Private P_Bro_Or_Bre As Boolean

#End Region

#Region "Variables "


    ''' <summary>
    ''' Protected, so derived classes can see it. InitializeTable sets it to True on every call.
    ''' </summary>
    Protected Refresh_Grid As Boolean

#End Region

#Region "Structes "

    ''' <summary>
    ''' Four parallel arrays indexed by scale. The field widths add up to 8 bytes per scale: one
    ''' Int16 and three UInt16.
    ''' </summary>
    Private Structure HK_Per_Scales_Struct

        Dim Gender() As Int16
        Dim AverageWeight() As UInt16
        Dim NumberOfWeights() As UInt16
        Dim LastWeight() As UInt16

        ''' <summary>
        ''' Each array gets Scales entries, indexed 0 to Scales-1. For example, 4 gives indexes
        ''' 0..3.
        ''' </summary>
        Sub New(ByVal Scales As Integer)
            ReDim Gender(0 To Scales - 1)
            ReDim AverageWeight(0 To Scales - 1)
            ReDim NumberOfWeights(0 To Scales - 1)
            ReDim LastWeight(0 To Scales - 1)
        End Sub

    End Structure

    ''' <summary>
    ''' Five parallel arrays with two entries each. Their field widths add up to 20 bytes: three
    ''' UInt16 and two Int16, times two.
    ''' </summary>
    Private Structure HK_Total_Scales_Struct

        Dim AverageWeight() As UInt16
        Dim Uniformity() As UInt16
        Dim ReferenceWeight() As UInt16
        Dim DailyGain() As Int16
        Dim CurveOffset() As Int16

        ''' <summary>
        ''' The Total argument is not used: every array is always sized 0 To 1.
        ''' </summary>
        Sub New(ByVal Total As Integer)
            ReDim AverageWeight(0 To 1)
            ReDim Uniformity(0 To 1)
            ReDim ReferenceWeight(0 To 1)
            ReDim DailyGain(0 To 1)
            ReDim CurveOffset(0 To 1)
        End Sub

    End Structure

#End Region

    ''' <summary>
    ''' Sets the base-class fields for this table: command ID 293, the read-size-from-controller
    ''' flag, and the column-header flag turned off.
    ''' </summary>
    Sub New()
        m_intTableCommandID = 293
        m_boolReadTableSizeFromController = True
        _ShowColumnsHeader = False
    End Sub


    ''' <summary>
    ''' Set number of scales and Total and Per-Scale data sizes
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' The base initialization runs before the selects below read m_enumPlatinumType and
        ' m_intMemoryVersion.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        Refresh_Grid = True

        ' The listed types get four scales only from memory version 26, and two before that. Every
        ' other type always gets four. So at version 26 or later the count is always 4, and the
        ' grid conversion relies on that when it reads indexes 2 and 3.
        Select Case (m_enumPlatinumType)

            Case ControllerType.PLATINUM_MINI, ControllerType.PLATINUM_COMPACT, ControllerType.PLATINUM_ECO_12_INPUT, ControllerType.PLATINUM_VISION_E_VENTI_1, ControllerType.PLATINUM_MINI_VISION, ControllerType.PLATINUM_COMPACT_1_USER_BOARDS, ControllerType.PLATINUM_MACHINES_4_RELAYS_BOARD, ControllerType.PLATINUM_MINI_VISION_E_VENTI_1, ControllerType.PLATINUM_VISION_ULTRA
                If m_intMemoryVersion >= 26 Then
                    m_intTotalBirdScales = 4
                Else
                    m_intTotalBirdScales = 2
                End If
            Case Else
                m_intTotalBirdScales = 4
        End Select

        ' Some types appear in both lists, so the two selects are independent. Only the types
        ' listed here get False.
        Select Case m_enumPlatinumType
            Case ControllerType.PLATINUM_COMPACT, ControllerType.PLATINUM_VISION_E_VENTI_1, ControllerType.PLATINUM_COMPACT_1_USER_BOARDS, ControllerType.PLATINUM_VISION_E_HOTKEY_3_RELAYS_BOARD, ControllerType.PLATINUM_8_RELAYS_BOARD, ControllerType.PLATINUM_6_RELAYS_BOARD, ControllerType.PLATINUM_MINI_VISION_E_VENTI_1, ControllerType.PLATINUM_MINI_VISION_E_VENTI_3
                P_Bro_Or_Bre = False
            Case Else
                P_Bro_Or_Bre = True
        End Select

        ' The arrays must exist before CopyData runs, or its indexing fails. The field widths give
        ' 8 bytes per scale plus 20 for totals, for example 4×8+20 = 52. Record size and total
        ' table size are equal, so the table is a single record.
        m_PerScale = New HK_Per_Scales_Struct(m_intTotalBirdScales)
        m_TotalScale = New HK_Total_Scales_Struct(1)
        struct_size = Utilities.sizeof(m_PerScale) + Utilities.sizeof(m_TotalScale)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub


    ''' <summary>
    ''' Copy Per-Scale and Total data to or from the conversion buffer
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' pos starts at 1 and is passed to every ElementConverterA call. The call order therefore
        ' fixes the buffer layout: for each scale, gender, average, count and last weight. Adding,
        ' removing or reordering a call moves every field after it.
        Dim pos As Integer = 1
        For row As Integer = 0 To m_intTotalBirdScales - 1

            Utilities.ElementConverterA(conv_buf, m_PerScale.Gender(row), data_direction, pos)
            Utilities.ElementConverterA(conv_buf, m_PerScale.AverageWeight(row), data_direction, pos)
            Utilities.ElementConverterA(conv_buf, m_PerScale.NumberOfWeights(row), data_direction, pos)
            Utilities.ElementConverterA(conv_buf, m_PerScale.LastWeight(row), data_direction, pos)

        Next row

        ' Totals always follow the per-scale block as two entries, whatever the scale count. Their
        ' five fields are interleaved per entry.
        For row As Integer = 0 To 1

            Utilities.ElementConverterA(conv_buf, m_TotalScale.AverageWeight(row), data_direction, pos)
            Utilities.ElementConverterA(conv_buf, m_TotalScale.Uniformity(row), data_direction, pos)
            Utilities.ElementConverterA(conv_buf, m_TotalScale.ReferenceWeight(row), data_direction, pos)
            Utilities.ElementConverterA(conv_buf, m_TotalScale.DailyGain(row), data_direction, pos)
            Utilities.ElementConverterA(conv_buf, m_TotalScale.CurveOffset(row), data_direction, pos)

        Next row

    End Sub


    ''' <summary>
    ''' Set fixed num. of cols
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        ' FemaleMaleState is always True, so the first Case matches exactly when P_Bro_Or_Bre is
        ' True.
        Dim FemaleMaleState As Boolean = True

        ' Values are written only to column 1 by the grid conversion.
        m_intTableTotalColumns = 2


        Select Case True
            Case P_Bro_Or_Bre = FemaleMaleState

                ' Counts follow the rows the grid conversion fills. The combined layout has 5
                ' total rows plus 3 per scale, for example 5+3×4 = 17 at version 26, or 5+3×2 = 11
                ' before it. The split layout has 6 total rows plus 4 per scale, giving 22.
                If m_intMemoryVersion >= 26 Then
                    If (SolnoLio.cPlatinumTable.SeparateFemaleMale) Then
                        m_intTableTotalRows = 22
                    Else
                        m_intTableTotalRows = 17
                    End If
                Else
                    m_intTableTotalRows = 11
                End If

            ' With P_Bro_Or_Bre False, the split layout is always used. That gives 6+4×2 = 14 rows
            ' for two scales, or 22 for four.
            Case Else
                If m_intMemoryVersion >= 26 Then
                    m_intTableTotalRows = 22
                Else
                    m_intTableTotalRows = 14
                End If

        End Select


    End Sub

    ''' <summary>
    ''' Convert data to grid table accounting for Female/Male option and version num
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        ' Same constant-True pattern as SetRowsAndColsNum: the first Case means P_Bro_Or_Bre is
        ' True.
        Dim FemaleMaleState As Boolean = True

        Select Case True
            Case P_Bro_Or_Bre = FemaleMaleState

                ' Split layout: rows 0–5 hold total entries 0 and 1 (average, uniformity,
                ' reference). Each scale then gets four rows, starting at row 6.
                If (SolnoLio.cPlatinumTable.SeparateFemaleMale) Then

                    ' Weights are divided by 1000 before display, so a stored 2350 shows as 2.35.
                    ' VB's / yields a Double. Uniformity is shown as stored.
                    dg_table(0, 1) = m_TotalScale.AverageWeight(0) / 1000
                    dg_table(1, 1) = m_TotalScale.Uniformity(0)
                    dg_table(2, 1) = m_TotalScale.ReferenceWeight(0) / 1000

                    dg_table(3, 1) = m_TotalScale.AverageWeight(1) / 1000
                    dg_table(4, 1) = m_TotalScale.Uniformity(1)
                    dg_table(5, 1) = m_TotalScale.ReferenceWeight(1) / 1000

                    ' The gender row shows a fixed text prefix with the numeric gender appended.
                    ' For example, Gender 2 gives the prefix followed by "2".
                    dg_table(6, 1) = "HotKeyBirdScaleBreeder" & m_PerScale.Gender(0)
                    dg_table(7, 1) = m_PerScale.AverageWeight(0) / 1000
                    dg_table(8, 1) = m_PerScale.NumberOfWeights(0)
                    dg_table(9, 1) = m_PerScale.LastWeight(0) / 1000

                    dg_table(10, 1) = "HotKeyBirdScaleBreeder" & m_PerScale.Gender(1)
                    dg_table(11, 1) = m_PerScale.AverageWeight(1) / 1000
                    dg_table(12, 1) = m_PerScale.NumberOfWeights(1)
                    dg_table(13, 1) = m_PerScale.LastWeight(1) / 1000

                    ' Scales 3 and 4 are read only at version 26 or later, where InitializeTable
                    ' always allocated four scales.
                    If m_intMemoryVersion >= 26 Then

                        dg_table(14, 1) = "HotKeyBirdScaleBreeder" & m_PerScale.Gender(2)
                        dg_table(15, 1) = m_PerScale.AverageWeight(2) / 1000
                        dg_table(16, 1) = m_PerScale.NumberOfWeights(2)
                        dg_table(17, 1) = m_PerScale.LastWeight(2) / 1000

                        dg_table(18, 1) = "HotKeyBirdScaleBreeder" & m_PerScale.Gender(3)
                        dg_table(19, 1) = m_PerScale.AverageWeight(3) / 1000
                        dg_table(20, 1) = m_PerScale.NumberOfWeights(3)
                        dg_table(21, 1) = m_PerScale.LastWeight(3) / 1000

                    End If
                Else

                    ' Combined layout: only total entry 0 is shown, with daily gain and curve
                    ' offset added. Those two fields are signed, so -150 shows as -0.15.
                    dg_table(0, 1) = m_TotalScale.AverageWeight(0) / 1000
                    dg_table(1, 1) = m_TotalScale.DailyGain(0) / 1000
                    dg_table(2, 1) = m_TotalScale.Uniformity(0)
                    dg_table(3, 1) = m_TotalScale.ReferenceWeight(0) / 1000
                    dg_table(4, 1) = m_TotalScale.CurveOffset(0) / 1000


                    ' Each scale gets three rows here (average, count, last) and no gender row,
                    ' starting at row 5.
                    dg_table(5, 1) = m_PerScale.AverageWeight(0) / 1000
                    dg_table(6, 1) = m_PerScale.NumberOfWeights(0)
                    dg_table(7, 1) = m_PerScale.LastWeight(0) / 1000
                    dg_table(8, 1) = m_PerScale.AverageWeight(1) / 1000
                    dg_table(9, 1) = m_PerScale.NumberOfWeights(1)
                    dg_table(10, 1) = m_PerScale.LastWeight(1) / 1000

                    If m_intMemoryVersion >= 26 Then

                        dg_table(11, 1) = m_PerScale.AverageWeight(2) / 1000
                        dg_table(12, 1) = m_PerScale.NumberOfWeights(2)
                        dg_table(13, 1) = m_PerScale.LastWeight(2) / 1000

                        dg_table(14, 1) = m_PerScale.AverageWeight(3) / 1000
                        dg_table(15, 1) = m_PerScale.NumberOfWeights(3)
                        dg_table(16, 1) = m_PerScale.LastWeight(3) / 1000

                    End If

                End If

            ' P_Bro_Or_Bre False: the split layout is used whatever SeparateFemaleMale holds,
            ' matching the row counts set in SetRowsAndColsNum.
            Case Else
                dg_table(0, 1) = m_TotalScale.AverageWeight(0) / 1000
                dg_table(1, 1) = m_TotalScale.Uniformity(0)
                dg_table(2, 1) = m_TotalScale.ReferenceWeight(0) / 1000
                dg_table(3, 1) = m_TotalScale.AverageWeight(1) / 1000
                dg_table(4, 1) = m_TotalScale.Uniformity(1)
                dg_table(5, 1) = m_TotalScale.ReferenceWeight(1) / 1000

                dg_table(6, 1) = "HotKeyBirdScaleBreeder" & m_PerScale.Gender(0)
                dg_table(7, 1) = m_PerScale.AverageWeight(0) / 1000
                dg_table(8, 1) = m_PerScale.NumberOfWeights(0)
                dg_table(9, 1) = m_PerScale.LastWeight(0) / 1000

                dg_table(10, 1) = "HotKeyBirdScaleBreeder" & m_PerScale.Gender(1)
                dg_table(11, 1) = m_PerScale.AverageWeight(1) / 1000
                dg_table(12, 1) = m_PerScale.NumberOfWeights(1)
                dg_table(13, 1) = m_PerScale.LastWeight(1) / 1000

                If m_intMemoryVersion >= 26 Then

                    dg_table(14, 1) = "HotKeyBirdScaleBreeder" & m_PerScale.Gender(2)
                    dg_table(15, 1) = m_PerScale.AverageWeight(2) / 1000
                    dg_table(16, 1) = m_PerScale.NumberOfWeights(2)
                    dg_table(17, 1) = m_PerScale.LastWeight(2) / 1000

                    dg_table(18, 1) = "HotKeyBirdScaleBreeder" & m_PerScale.Gender(3)
                    dg_table(19, 1) = m_PerScale.AverageWeight(3) / 1000
                    dg_table(20, 1) = m_PerScale.NumberOfWeights(3)
                    dg_table(21, 1) = m_PerScale.LastWeight(3) / 1000

                End If

        End Select

    End Sub

    ''' <summary>
    ''' MDT preparations
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        ' The result stays True unless an exception reaches the Catch.
        PrepareMDT = True
        Dim FemaleMaleState As Boolean = True

        Try

            ' Up to version 25 the grid shows only two scales, so the rows for scales 3 and 4 are
            ' removed here.
            If m_intMemoryVersion <= 25 Then

                Select Case True
                    Case P_Bro_Or_Bre = FemaleMaleState

                        ' With P_Bro_Or_Bre True, the scale 3 and 4 rows of the combined layout
                        ' are removed.
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalAvg3")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalCount3")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalLast3")

                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalAvg4")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalCount4")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalLast4")

                    Case Else
                        ' Otherwise the removal depends on the controller type. The first group
                        ' removes nothing, the second removes the Bre rows for scales 3 and 4, and
                        ' the third removes the Layer rows. Types not listed remove nothing.
                        Select Case m_enumPlatinumType
                            Case ControllerType.PLATINUM_MINI_VISION, ControllerType.PLATINUM_MINI_VISION_E_VENTI_2, ControllerType.PLATINUM_VISION, ControllerType.PLATINUM_VISION_E, ControllerType.PLATINUM_MINI_GT, ControllerType.PLATINUM_MACHINES_4_RELAYS_BOARD

                            Case ControllerType.PLATINUM_COMPACT, ControllerType.PLATINUM_COMPACT_1_USER_BOARDS, ControllerType.PLATINUM_VISION_E_HOTKEY_3_RELAYS_BOARD, ControllerType.PLATINUM_6_RELAYS_BOARD
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreGender3")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreAvg3")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreCount3")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreLast3")

                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreGender4")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreAvg4")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreCount4")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreLast4")

                            Case ControllerType.PLATINUM_VISION_E_VENTI_1, ControllerType.PLATINUM_8_RELAYS_BOARD, ControllerType.PLATINUM_MINI_VISION_E_VENTI_1, ControllerType.PLATINUM_MINI_VISION_E_VENTI_3
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_LayerGender3")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_LayerAvg3")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_LayerCount3")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_LayerLast3")

                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_LayerGender4")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_LayerAvg4")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_LayerCount4")
                                Me.RemoveRowMDTByFieldName("HK_BirdsScales_LayerLast4")

                        End Select
                End Select
            Else

                ' From version 26 rows are removed only when P_Bro_Or_Bre is True. With False, the
                ' full row set is kept.
                If P_Bro_Or_Bre = FemaleMaleState Then

                    If (SolnoLio.cPlatinumTable.SeparateFemaleMale) Then


                        ' The split layout is shown, so the combined-layout fields, every Total
                        ' scale row and the containers ending in M are removed.
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_Avg")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_Gain")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_Unif")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_Ref")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_Offset")

                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalAvg1")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalCount1")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalLast1")

                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalAvg2")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalCount2")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalLast2")

                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalAvg3")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalCount3")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalLast3")

                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalAvg4")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalCount4")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_TotalLast4")

                        Me.RemoveRowMDTByContainerID("Ctrl1M")
                        Me.RemoveRowMDTByContainerID("Ctrl2M")
                        Me.RemoveRowMDTByContainerID("Ctrl3M")
                        Me.RemoveRowMDTByContainerID("Ctrl4M")
                        Me.RemoveRowMDTByContainerID("Ctrl5M")
                    Else

                        ' The combined layout is shown, so the female/male totals, all Bre scale
                        ' rows and the containers ending in S are removed.
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreFemaleAvg")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreFemaleUnif")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreFemaleRef")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreMaleAvg")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreMaleUnif")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreMaleRef")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreGender1")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreAvg1")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreCount1")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreLast1")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreGender2")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreAvg2")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreCount2")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreLast2")


                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreGender3")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreAvg3")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreCount3")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreLast3")

                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreGender4")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreAvg4")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreCount4")
                        Me.RemoveRowMDTByFieldName("HK_BirdsScales_BreLast4")


                        Me.RemoveRowMDTByContainerID("Ctrl1S")
                        Me.RemoveRowMDTByContainerID("Ctrl2S")
                        Me.RemoveRowMDTByContainerID("Ctrl3S")
                        Me.RemoveRowMDTByContainerID("Ctrl4S")
                        Me.RemoveRowMDTByContainerID("Ctrl5S")
                        Me.RemoveRowMDTByContainerID("Ctrl6S")
                    End If

                End If


            End If


        Catch ex As Exception

            ' A failure during removal is logged with class, method, controller ID and command ID,
            ' and the method returns False. Rows removed before the failure stay removed.
            Utilities.WriteErrorToFile("HK_BirdsScalesNew", "PrepareMDT", CByte(m_intControllerID), m_intTableCommandID, ex.ToString, 0, False)
            Return False
        End Try

    End Function

End Class
