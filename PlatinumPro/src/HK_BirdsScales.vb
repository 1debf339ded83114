' Keeps an in-memory copy of a controller table of bird-scale readings and moves it between a byte
' buffer and a display grid. InitializeTable must run first: it fixes the scale count from the
' table version and controller type, sizes the structure's arrays and sets the record size.
' CopyData then reads or writes the buffer in a fixed field order chosen by version.
' ConvertDataFromStructureToDataTable lays the same values out as grid rows, choosing labels and
' array slots by scale mode. Every per-scale array except BirdRef has one more slot than there are
' scales, and the grid uses that last slot.
Imports DalnoMex

Public Class HK_BirdsScales
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Its arrays stay Nothing until InitializeTable builds it, so neither CopyData nor the grid
    ''' conversion can run before initialization.
    ''' </summary>
    Private m_structHK As HK_Scales_Struct
    ''' <summary>
    ''' Set only by InitializeTable: 2 for version 1 and non-PRO controllers, 4 for the PRO family.
    ''' It sizes the arrays, bounds the copy loops and sets the ADULT row count.
    ''' </summary>
    Private m_intTotalBirdScales As Byte
    ''' <summary>
    ''' Assigned only on the non-version-1 path, so in version 1 it keeps the Boolean default of
    ''' False and no row remapping applies.
    ''' </summary>
    Private PRO_Controllers As Boolean

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 293
        ' Asks the base class to take the table size from the controller rather than from a fixed
        ' value.
        m_boolReadTableSizeFromController = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Version 1 always uses two scales, whatever the controller type.
        Select Case Table_Version
            Case 1
                m_intTotalBirdScales = 2
            Case Else
                Select Case m_enumPlatinumType
                    Case ControllerType.All_PRO_3, ControllerType.All_PRO_5, ControllerType.TNB_8, ControllerType.TNB_16, ControllerType.TNB_32, ControllerType.TNB_64, ControllerType.Turkey_8, ControllerType.Turkey_16
                        PRO_Controllers = True
                        m_intTotalBirdScales = 4
                    Case Else
                        PRO_Controllers = False
                        m_intTotalBirdScales = 2
                End Select
        End Select
        ' The structure can only be built once the count is known. Its measured size becomes the
        ' record size, so changing the count changes the expected record length.
        m_structHK = New HK_Scales_Struct(m_intTotalBirdScales)
        struct_size = DalnoMex.Utilities.sizeof(m_structHK)
        m_intRecordSize = struct_size
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)
        ' The two layouts differ only in how many reference values follow the header.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case Else
                CopyDataVer2(data_direction)
        End Select
    End Sub


    Public Sub CopyDataVer1(ByVal data_direction As DalnoMex.DataDirection)
        ' All ElementConverterA calls share one running index, so their order sets the byte
        ' layout. Reordering them would shift every later field in the buffer.
        Dim index As Integer = 1
        Dim i As Integer
        Dim Spare As Byte
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.AllowFeed, data_direction, index)
        ' The padding byte is read or written through a local and then discarded, so it never
        ' reaches the structure.
        DalnoMex.Utilities.ElementConverterA(conv_buf, Spare, data_direction, index)
        ' Version 1 always carries exactly two reference values. This matches BirdRef's length,
        ' because version 1 builds the structure for two scales.
        For i = 0 To 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.BirdRef(i), data_direction, index)
        Next
        ' The loop runs from 0 to the count inclusive. With two scales it moves three values: one
        ' per scale plus the extra last slot.
        For i = 0 To m_intTotalBirdScales
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.BirdAvg(i), data_direction, index)
        Next i
        For i = 0 To m_intTotalBirdScales
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.LastWeight(i), data_direction, index)
        Next i
        For i = 0 To m_intTotalBirdScales
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.WeighCount(i), data_direction, index)
        Next i
    End Sub

    Public Sub CopyDataVer2(ByVal data_direction As DalnoMex.DataDirection)
        Dim index As Integer = 1
        Dim i As Integer
        Dim Spare As Byte
        DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.AllowFeed, data_direction, index)
        DalnoMex.Utilities.ElementConverterA(conv_buf, Spare, data_direction, index)
        ' Version 2 carries one reference per scale: four on PRO controllers and two otherwise.
        For i = 0 To m_intTotalBirdScales - 1
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.BirdRef(i), data_direction, index)
        Next
        ' Like version 1, these loops include the extra slot, so a PRO record holds five values of
        ' each kind.
        For i = 0 To m_intTotalBirdScales
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.BirdAvg(i), data_direction, index)
        Next i
        For i = 0 To m_intTotalBirdScales
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.LastWeight(i), data_direction, index)
        Next i
        For i = 0 To m_intTotalBirdScales
            DalnoMex.Utilities.ElementConverterA(conv_buf, m_structHK.WeighCount(i), data_direction, index)
        Next i
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' The five columns are label, average, reference, last weight and weigh count, filled as
        ' columns 0 to 4 in the grid conversion.
        m_intTableTotalColumns = 5
        ' ADULT gets one row per scale plus one (5 on PRO, 3 otherwise). A mode not listed here
        ' leaves the row count unchanged.
        Select Case m_enumScaleMode
            Case ScaleMode.ADULT
                m_intTableTotalRows = m_intTotalBirdScales + 1
            Case ScaleMode.HATCHERY_MALE
                m_intTableTotalRows = 3
            Case ScaleMode.BREEDER, ScaleMode.HATCHERY
                m_intTableTotalRows = 2
        End Select
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        Dim i As Integer
        Dim ScaleNumber As Integer
        Select Case Table_Version
            Case 1
                dg_table(0, 0) = "1"
                dg_table(1, 0) = "2"
                If m_enumScaleMode = ScaleMode.HATCHERY_MALE Then
                    dg_table(0, 0) = "LangKey_Female"
                    dg_table(1, 0) = "LangKey_Male"
                End If
                dg_table(2, 0) = "HK_ScalesAndFeedAvg"
                dg_table(2, 0) = "Active"
                For i = 0 To m_intTableTotalRows - 1
                    ' Raw values are divided by 1000 before formatting, so a stored 2450 is passed
                    ' to WeightToView as 2.45.
                    dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                    ' Only the first two rows get a reference, because BirdRef has two entries in
                    ' version 1.
                    If i < 2 Then
                        dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                    End If
                    dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                    dg_table(i, 4) = m_structHK.WeighCount(i)
                Next
            Case Else
                If m_enumScaleMode = ScaleMode.HATCHERY_MALE Then
                    dg_table(0, 0) = "LangKey_Female"
                    dg_table(1, 0) = "LangKey_Male"
                    dg_table(2, 0) = "HK_ScalesAndFeedAvg"
                    dg_table(3, 0) = "Active"
                    ' With the fixed arguments the label becomes
                    ' "LangKey_ParametersOnly_3||$LangKey_Active||-||$Ac2_Yes_No0" when AllowFeed
                    ' is 1, and ends in No1 for any other value.
                    If m_structHK.AllowFeed = 1 Then
                        dg_table(3, 0) = String.Format("LangKey_ParametersOnly_3{0}$LangKey_Active{1}{2}{3}$Ac2_Yes_No0", "||", "||", "-", "||")
                    Else
                        dg_table(3, 0) = String.Format("LangKey_ParametersOnly_3{0}$LangKey_Active{1}{2}{3}$Ac2_Yes_No1", "||", "||", "-", "||")
                    End If
                    ' The loop runs to m_intTableTotalRows - 1, so with 3 rows the female, male
                    ' and averages rows get weights.
                    For i = 0 To m_intTableTotalRows - 1
                        ScaleNumber = i
                        ' On PRO controllers the third row jumps past scales 2 and 3 to slot 4,
                        ' the extra last slot. Without PRO, i = 2 already is the last slot of a
                        ' two-scale structure.
                        If i > 1 And PRO_Controllers Then
                            ScaleNumber = i + 2
                        End If
                        dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(ScaleNumber) / 1000, False)
                        If i < 2 Then
                            dg_table(i, 2) = WeightToView(m_structHK.BirdRef(ScaleNumber) / 1000, False)
                        End If
                        dg_table(i, 3) = WeightToView(m_structHK.LastWeight(ScaleNumber) / 1000, False)
                        dg_table(i, 4) = m_structHK.WeighCount(ScaleNumber)
                    Next
                ElseIf m_enumScaleMode = ScaleMode.ADULT Then
                    ' PRO adult layout: four scale rows, then the averages row at 4 and the status
                    ' row at 5.
                    If PRO_Controllers Then
                        dg_table(0, 0) = "1"
                        dg_table(1, 0) = "2"
                        dg_table(2, 0) = "3"
                        dg_table(3, 0) = "4"
                        dg_table(4, 0) = "HK_ScalesAndFeedAvg"
                        If m_structHK.AllowFeed = 1 Then
                            dg_table(5, 0) = String.Format("LangKey_ParametersOnly_3{0}$LangKey_Active{1}{2}{3}$Ac2_Yes_No0", "||", "||", "-", "||")
                        Else
                            dg_table(5, 0) = String.Format("LangKey_ParametersOnly_3{0}$LangKey_Active{1}{2}{3}$Ac2_Yes_No1", "||", "||", "-", "||")
                        End If
                        ' With five rows, i runs from 0 to 4 and BirdAvg(4) fills the averages
                        ' row. The guard i < m_intTotalBirdScales keeps the reference reads inside
                        ' BirdRef's four entries.
                        For i = 0 To m_intTableTotalRows - 1
                            dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                            If i < m_intTotalBirdScales Then
                                dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                            End If
                            dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                            dg_table(i, 4) = m_structHK.WeighCount(i)
                        Next
                    Else
                        ' Non-PRO adult has three rows, so the loop covers scales 0 and 1 plus
                        ' slot 2.
                        dg_table(0, 0) = "1"
                        dg_table(1, 0) = "2"
                        If m_enumScaleMode = ScaleMode.HATCHERY_MALE Then
                            dg_table(0, 0) = "LangKey_Female"
                            dg_table(1, 0) = "LangKey_Male"
                        End If
                        dg_table(2, 0) = "HK_ScalesAndFeedAvg"
                        dg_table(2, 0) = "Active"
                        For i = 0 To m_intTableTotalRows - 1
                            dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(i) / 1000, False)
                            If i < 2 Then
                                dg_table(i, 2) = WeightToView(m_structHK.BirdRef(i) / 1000, False)
                            End If
                            dg_table(i, 3) = WeightToView(m_structHK.LastWeight(i) / 1000, False)
                            dg_table(i, 4) = m_structHK.WeighCount(i)
                        Next
                    End If
                ElseIf m_enumScaleMode = ScaleMode.BREEDER Then
                    dg_table(0, 0) = "LangKey_Female"
                    dg_table(1, 0) = "HK_ScalesAndFeedAvg"
                    dg_table(2, 0) = "Active"
                    If m_structHK.AllowFeed = 1 Then
                        dg_table(2, 0) = String.Format("LangKey_ParametersOnly_3{0}$LangKey_Active{1}{2}{3}$Ac2_Yes_No0", "||", "||", "-", "||")
                    Else
                        dg_table(2, 0) = String.Format("LangKey_ParametersOnly_3{0}$LangKey_Active{1}{2}{3}$Ac2_Yes_No1", "||", "||", "-", "||")
                    End If
                    ' With two rows i never goes above 1, so the PRO remap never fires and the
                    ' rows read slots 0 and 1.
                    For i = 0 To m_intTableTotalRows - 1
                        ScaleNumber = i
                        If i > 1 And PRO_Controllers Then
                            ScaleNumber = i + 2
                        End If
                        dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(ScaleNumber) / 1000, False)
                        ' Only the first row shows a reference value.
                        If i < 1 Then
                            dg_table(i, 2) = WeightToView(m_structHK.BirdRef(ScaleNumber) / 1000, False)
                        End If
                        dg_table(i, 3) = WeightToView(m_structHK.LastWeight(ScaleNumber) / 1000, False)
                        dg_table(i, 4) = m_structHK.WeighCount(ScaleNumber)
                    Next
                Else
                    ' Reached for HATCHERY and for any mode not tested above, with a single male
                    ' label row.
                    dg_table(0, 0) = "LangKey_Male"
                    dg_table(1, 0) = "HK_ScalesAndFeedAvg"
                    dg_table(2, 0) = "Active"
                    If m_structHK.AllowFeed = 1 Then
                        dg_table(2, 0) = String.Format("LangKey_ParametersOnly_3{0}$LangKey_Active{1}{2}{3}$Ac2_Yes_No0", "||", "||", "-", "||")
                    Else
                        dg_table(2, 0) = String.Format("LangKey_ParametersOnly_3{0}$LangKey_Active{1}{2}{3}$Ac2_Yes_No1", "||", "||", "-", "||")
                    End If
                    For i = 0 To m_intTableTotalRows - 1
                        ScaleNumber = i
                        If i > 1 And PRO_Controllers Then
                            ScaleNumber = i + 2
                        End If
                        dg_table(i, 1) = WeightToView(m_structHK.BirdAvg(ScaleNumber) / 1000, False)
                        If i < 1 Then
                            dg_table(i, 2) = WeightToView(m_structHK.BirdRef(ScaleNumber + 1) / 1000, False)
                        End If
                        dg_table(i, 3) = WeightToView(m_structHK.LastWeight(ScaleNumber) / 1000, False)
                        dg_table(i, 4) = m_structHK.WeighCount(ScaleNumber)
                    Next
                End If
        End Select
        ' Runs after every branch, so the help array is always updated from the filled grid.
        MyBase.UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Has no work to do and always returns True. The catch only matters if code is added inside
    ''' the Try.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Return True
        Catch ex As Exception
            DalnoMex.Utilities.WriteErrorToFile("FeedInventoryNew", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' BirdRef has one entry per scale. The other three arrays have one more, because VB's New
    ''' UInt16(n) {} makes n + 1 elements.
    ''' </summary>
    Private Structure HK_Scales_Struct
        Public AllowFeed As Byte
        Public BirdRef() As UInt16
        Public BirdAvg() As UInt16
        Public LastWeight() As UInt16
        Public WeighCount() As UInt16
        Public Sub New(ByVal Scales As Integer)
            BirdRef = New UInt16(Scales - 1) {}
            BirdAvg = New UInt16(Scales) {}
            LastWeight = New UInt16(Scales) {}
            WeighCount = New UInt16(Scales) {}
        End Sub
    End Structure
End Class
