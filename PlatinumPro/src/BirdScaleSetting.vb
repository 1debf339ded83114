' Presents the scale part of the global-settings record as a two-column grid whose rows depend on
' the memory version and the scale mode, and writes grid edits back. It reuses the inherited
' GlobalSetting_Struct and its buffer conversion, but shows begin and end time and the weight
' ranges in place of the base rows. The four reference weights live in a separate ReferenceWeight
' table object. SetRowsAndColsNum sizes the grid, PrepareMDT drops the metadata rows the mode
' doesn't show, ConvertDataFromStructureToDataTable fills values by fixed row index and
' UpdateStruct reads the same indices back, so all four must agree on the layout. Transmission
' sends the base record first and the reference weights after it.
Option Infer Off

Imports DalnoMex
Imports SolnoLio

Public Class BirdScaleSetting
    Inherits GlobalSetting

    ''' <summary>
    ''' Reference weights are read and written by index 1 to 4; this object is only created in
    ''' InitializeTable, so the conversion and transmit methods need that call to have run first.
    ''' </summary>
    Private m_objReferenceWeight As ReferenceWeight
    Private m_dtMDTTableClone As DataTable

    Public Sub New()
        _ShowColumnsHeader = False
    End Sub

    ''' <summary>
    ''' Base initialisation runs first, then the reference-weight table object is created and kept
    ''' for the weight rows.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objReferenceWeight = CreateObjectReference("ReferenceWeight", True, True)
    End Sub

    ''' <summary>
    ''' Removes the metadata rows the current mode doesn't show, choosing by
    ''' m_objProgramSetup.ScaleMode, and returns False only after logging an exception. Example:
    ''' version 30 in MamMaleMode keeps the male range rows and drops the plain ranges, the female
    ''' ranges and all four reference weights.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try

            Dim userUnit As WeightUnits = m_objProgramSetup.WeightUnit
            Select Case m_intMemoryVersion
                ' Versions 1 to 22 know two layouts: sexed mode keeps the plain ranges and
                ' reference weights, and every other mode keeps the male and female ranges.
                Case 1 To 22
                    If m_objProgramSetup.ScaleMode = ScaleMode.SexedMode Then
                        Me.RemoveRowMDTByFieldName("BirdScaleSetting_UpperRange_Male")
                        Me.RemoveRowMDTByFieldName("BirdScaleSetting_LowerRange_Male")
                        Me.RemoveRowMDTByFieldName("BirdScaleSetting_UpperRange_Female")
                        Me.RemoveRowMDTByFieldName("BirdScaleSetting_LowerRange_Female")

                    Else
                        Me.RemoveRowMDTByFieldName("BirdScaleSetting_UpperRange")
                        Me.RemoveRowMDTByFieldName("BirdScaleSetting_LowerRange")
                        Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_1")
                        Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_2")
                        If m_intMemoryVersion >= 23 Then
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_3")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_4")
                        End If
                    End If
                ' Any other version value, including 0, gets a layout chosen per mode, with four
                ' reference weights in sexed mode.
                Case Else
                    Select Case m_objProgramSetup.ScaleMode
                        Case ScaleMode.SexedMode
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_UpperRange_Male")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_LowerRange_Male")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_UpperRange_Female")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_LowerRange_Female")

                        Case ScaleMode.MixedMode
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_UpperRange")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_LowerRange")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_1")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_2")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_3")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_4")

                        ' Single-sex modes keep only the range pair for that sex and no reference
                        ' weights.
                        Case ScaleMode.MamFemaleMode

                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_UpperRange")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_LowerRange")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_UpperRange_Male")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_LowerRange_Male")

                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_1")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_2")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_3")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_4")

                        Case ScaleMode.MamMaleMode

                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_UpperRange")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_LowerRange")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_UpperRange_Female")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_LowerRange_Female")

                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_1")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_2")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_3")
                            Me.RemoveRowMDTByFieldName("BirdScaleSetting_ReferenceWeight_4")

                    End Select
            End Select

            Return True


        Catch ex As Exception
            ' Errors are logged to file and reported as False rather than thrown.
            Call Utilities.WriteErrorToFile("Scale", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Values sit in column 1 of a two-column grid. Versions 1 to 22 give 6 rows, or 8 in mixed
    ''' mode; other versions start from 4 (two times plus one range pair) and add 4 in sexed mode
    ''' (8) or 2 in mixed mode (6), matching the rows ConvertDataFromStructureToDataTable fills. The
    ''' mode here comes from m_enumScaleMode, which the ScaleMode setter stores.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()

        m_intTableTotalColumns = 2
        Select Case m_intMemoryVersion
            Case 1 To 22
                m_intTableTotalRows = 6
                If m_enumScaleMode = ScaleMode.MixedMode Then
                    m_intTableTotalRows += 2
                End If

            Case Else
                m_intTableTotalRows = 4
                Select Case m_enumScaleMode
                    Case ScaleMode.SexedMode
                        m_intTableTotalRows += 4
                    Case ScaleMode.MixedMode
                        m_intTableTotalRows += 2
                End Select

        End Select

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Try


            ' Rows 0 and 1 hold begin and end time in every version and mode, converted from the
            ' stored numbers with FromNumToTime.
            dg_table(0, 1) = Utilities.FromNumToTime(m_structGlobalSetting.BeginTime)
            dg_table(1, 1) = Utilities.FromNumToTime(m_structGlobalSetting.EndTime)

            Select Case m_intMemoryVersion
                Case 1 To 22
                    ' In versions 1 to 22 sexed mode shows one range pair and two reference
                    ' weights, while other modes show the male pair at rows 2 and 3 and the female
                    ' pair at rows 4 and 5.
                    If m_objProgramSetup.ScaleMode = ScaleMode.SexedMode Then
                        dg_table(2, 1) = m_structGlobalSetting.HiRangeForSexed
                        dg_table(3, 1) = m_structGlobalSetting.LowRangeForSexed

                        ' Reference weights pass through WeightToView before display, and
                        ' UpdateStruct converts them back with WeightToTransmit, so the grid holds
                        ' display values, not stored ones.
                        dg_table(4, 1) = WeightToView(m_objReferenceWeight(1), False)
                        dg_table(5, 1) = WeightToView(m_objReferenceWeight(2), False)
                        If m_intMemoryVersion >= 23 Then
                            dg_table(6, 1) = WeightToView(m_objReferenceWeight(3), False)
                            dg_table(7, 1) = WeightToView(m_objReferenceWeight(4), False)
                        End If
                    Else
                        dg_table(2, 1) = m_structGlobalSetting.MaleHiRangeForMixed
                        dg_table(3, 1) = m_structGlobalSetting.MaleLowRangeForMixed

                        dg_table(4, 1) = m_structGlobalSetting.FemaleHiRangeForMixed
                        dg_table(5, 1) = m_structGlobalSetting.FemaleLowRangeForMixed

                    End If
                Case Else
                    ' Newer versions choose by m_enumScaleMode while PrepareMDT reads the program
                    ' setup, so both must hold the same mode for the filled rows to match the kept
                    ' metadata rows.
                    Select Case m_enumScaleMode
                        Case ScaleMode.SexedMode
                            dg_table(2, 1) = m_structGlobalSetting.HiRangeForSexed
                            dg_table(3, 1) = m_structGlobalSetting.LowRangeForSexed

                            dg_table(4, 1) = WeightToView(m_objReferenceWeight(1), False)
                            dg_table(5, 1) = WeightToView(m_objReferenceWeight(2), False)

                            dg_table(6, 1) = WeightToView(m_objReferenceWeight(3), False)
                            dg_table(7, 1) = WeightToView(m_objReferenceWeight(4), False)

                        Case ScaleMode.MixedMode
                            dg_table(2, 1) = m_structGlobalSetting.MaleHiRangeForMixed
                            dg_table(3, 1) = m_structGlobalSetting.MaleLowRangeForMixed

                            dg_table(4, 1) = m_structGlobalSetting.FemaleHiRangeForMixed
                            dg_table(5, 1) = m_structGlobalSetting.FemaleLowRangeForMixed
                        ' Single-sex modes reuse the mixed-mode fields of that sex at rows 2 and
                        ' 3.
                        Case ScaleMode.MamFemaleMode
                            dg_table(2, 1) = m_structGlobalSetting.FemaleHiRangeForMixed
                            dg_table(3, 1) = m_structGlobalSetting.FemaleLowRangeForMixed
                        Case ScaleMode.MamMaleMode
                            dg_table(2, 1) = m_structGlobalSetting.MaleHiRangeForMixed
                            dg_table(3, 1) = m_structGlobalSetting.MaleLowRangeForMixed
                    End Select
            End Select


            ' The help array is refreshed from the filled grid; an exception is only logged,
            ' leaving the grid filled up to the failing row.
            Call UpdateHelpArray(dg_table)
        Catch ex As Exception
            Call Utilities.WriteErrorToFile("Scale", "ConvertDataFromStructureToDataTable", 0, 0, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the grid back into the struct and the reference weights using the same row indices as
    ''' ConvertDataFromStructureToDataTable. There is no Try block here, so a failed conversion
    ''' reaches the caller. Example: version 30 in sexed mode turns rows 4 to 7 into reference
    ''' weights 1 to 4 through WeightToTransmit.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Times go back to stored numbers, reversing the FromNumToTime display conversion.
        m_structGlobalSetting.BeginTime = Utilities.FromTimeToNum(dg_table(0, 1))
        m_structGlobalSetting.EndTime = Utilities.FromTimeToNum(dg_table(1, 1))

        Select Case m_intMemoryVersion
            Case 1 To 22
                If m_objProgramSetup.ScaleMode = ScaleMode.SexedMode Then
                    m_structGlobalSetting.HiRangeForSexed = dg_table(2, 1)
                    m_structGlobalSetting.LowRangeForSexed = dg_table(3, 1)
                    m_objReferenceWeight(1) = WeightToTransmit(dg_table(4, 1))
                    m_objReferenceWeight(2) = WeightToTransmit(dg_table(5, 1))
                    If m_intMemoryVersion >= 23 Then
                        m_objReferenceWeight(3) = WeightToTransmit(dg_table(6, 1))
                        m_objReferenceWeight(4) = WeightToTransmit(dg_table(7, 1))
                    End If
                Else
                    ' Grid values are assigned to Byte fields, so each must convert to a whole
                    ' value from 0 to 255 or the assignment throws.
                    m_structGlobalSetting.MaleHiRangeForMixed = dg_table(2, 1)
                    m_structGlobalSetting.MaleLowRangeForMixed = dg_table(3, 1)

                    m_structGlobalSetting.FemaleHiRangeForMixed = dg_table(4, 1)
                    m_structGlobalSetting.FemaleLowRangeForMixed = dg_table(5, 1)
                End If
            Case Else
                Select Case m_enumScaleMode

                    Case ScaleMode.SexedMode
                        m_structGlobalSetting.HiRangeForSexed = dg_table(2, 1)
                        m_structGlobalSetting.LowRangeForSexed = dg_table(3, 1)
                        m_objReferenceWeight(1) = WeightToTransmit(dg_table(4, 1))
                        m_objReferenceWeight(2) = WeightToTransmit(dg_table(5, 1))
                        m_objReferenceWeight(3) = WeightToTransmit(dg_table(6, 1))
                        m_objReferenceWeight(4) = WeightToTransmit(dg_table(7, 1))

                    Case ScaleMode.MixedMode
                        m_structGlobalSetting.MaleHiRangeForMixed = dg_table(2, 1)
                        m_structGlobalSetting.MaleLowRangeForMixed = dg_table(3, 1)

                        m_structGlobalSetting.FemaleHiRangeForMixed = dg_table(4, 1)
                        m_structGlobalSetting.FemaleLowRangeForMixed = dg_table(5, 1)
                    Case ScaleMode.MamFemaleMode
                        m_structGlobalSetting.FemaleHiRangeForMixed = dg_table(2, 1)
                        m_structGlobalSetting.FemaleLowRangeForMixed = dg_table(3, 1)

                    Case ScaleMode.MamMaleMode
                        m_structGlobalSetting.MaleHiRangeForMixed = dg_table(2, 1)
                        m_structGlobalSetting.MaleLowRangeForMixed = dg_table(3, 1)
                End Select
        End Select


    End Sub

    ''' <summary>
    ''' Gives limits only for the four reference-weight rows: 0 to 99, or those bounds converted
    ''' with WeightToViewNoFormat when the unit is pounds. Every other row gets 0 and 0 with the
    ''' message cleared.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        ' The result object is reset first so a previous row's limits don't carry over.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        ' Column 0 of the metadata row holds the field name that identifies the parameter.
        Dim param_name As Object = dt_table(row_num)(0)
        If param_name = "BirdScaleSetting_ReferenceWeight_1" OrElse param_name = "BirdScaleSetting_ReferenceWeight_2" OrElse param_name = "BirdScaleSetting_ReferenceWeight_3" OrElse param_name = "BirdScaleSetting_ReferenceWeight_4" Then
            If m_objProgramSetup.WeightUnit = WeightUnits.Lbs Then
                m_objNumricMinMaxValue.MaxValue = WeightToViewNoFormat(99)
                m_objNumricMinMaxValue.MinValue = WeightToViewNoFormat(0)
            Else
                m_objNumricMinMaxValue.MaxValue = 99
                m_objNumricMinMaxValue.MinValue = 0
            End If

        End If
        Return m_objNumricMinMaxValue
    End Function

    ''' <summary>
    ''' Sends the base record and then the reference weights with the same primary and offset,
    ''' stopping with False at the first failure, so the weights are never sent when the base
    ''' transmission fails.
    ''' </summary>
    Public Overrides Function TransmitData(ByVal Primery As Byte, ByVal offset As UShort) As Boolean

        If MyBase.TransmitData(Primery, offset) = False Then Return False
        ' The weight data is copied in the fromRAMtoClass direction before the weight table
        ' transmits.
        m_objReferenceWeight.CopyData(DataDirection.fromRAMtoClass)
        If CType(m_objReferenceWeight, cTable).TransmitData(Primery, offset) = False Then Return False
        Return True
    End Function


End Class
