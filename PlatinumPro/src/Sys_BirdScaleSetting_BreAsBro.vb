' Holds one block of bird scale limits and a range-method flag, moving it between the controller
' buffer and a two-column grid shown as either a broiler or a breeder view chosen by
' m_enumAsBroBre. CopyData fills the structure and derives isAuto; SetRowsAndColsNum, PrepareMDT,
' ConvertDataFromStructureToDataTable and UpdateStruct then branch on that flag and the view, so
' CopyData must run first. Those four must agree on row order, because the rows PrepareMDT leaves
' are the rows the conversion methods fill by index. CheckValidation keeps help_array current so a
' rejected edit can be put back.
Imports DalnoMex
Imports System.Runtime.InteropServices
Public Class Sys_BirdScaleSetting_BreAsBro
    Inherits cPlatinumProTable
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 142
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' CopyData moves these members in declaration order, so reordering them shifts every value in
    ''' the buffer. RangeMethod is present in the buffer only for memory version 30 and versions
    ''' above 31.
    ''' </summary>
    Private Structure SysBirdScaleSetting
        Dim UpperBro As UInt16
        Dim LowerBro As UInt16
        Dim UpperBreFemale As UInt16
        Dim LowerBreFemale As UInt16
        Dim UpperBreMale As UInt16
        Dim LowerBroBreMale As UInt16
        Dim RangeMethod As Byte

    End Structure
    Private SysSetting As SysBirdScaleSetting
    ''' <summary>
    ''' Set only by CopyData, so until CopyData runs it keeps its default False and the table shows
    ''' the limit rows.
    ''' </summary>
    Private isAuto As Boolean

#Region "Sys_BirdScaleSetting"
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim fake As Int32 = 1
        Utilities.ElementConverterA(conv_buf, SysSetting.UpperBro, data_direction, fake)
        Utilities.ElementConverterA(conv_buf, SysSetting.LowerBro, data_direction, fake)
        Utilities.ElementConverterA(conv_buf, SysSetting.UpperBreFemale, data_direction, fake)
        Utilities.ElementConverterA(conv_buf, SysSetting.LowerBreFemale, data_direction, fake)
        Utilities.ElementConverterA(conv_buf, SysSetting.UpperBreMale, data_direction, fake)
        Utilities.ElementConverterA(conv_buf, SysSetting.LowerBroBreMale, data_direction, fake)
        ' The range-method byte exists only for version 30 or 32 and up. For example, version 31
        ' moves six fields and version 32 moves seven.
        If Me.MemoryVersion = 30 Or Me.MemoryVersion > 31 Then
            Utilities.ElementConverterA(conv_buf, SysSetting.RangeMethod, data_direction, fake)
        End If
        ' Computed after the copy in either direction. The version test stops a RangeMethod left
        ' from earlier from switching on auto mode on versions that never carry it.
        isAuto = (SysSetting.RangeMethod = enumRangeMethod.Auto AndAlso (Me.MemoryVersion = 30 Or Me.MemoryVersion > 31))

    End Sub
    ''' <summary>
    ''' Auto mode shows one row, the range method. Otherwise Bro has two limit rows and any other
    ''' view four, plus one range-method row on versions that carry it. For example, Bre on version
    ''' 32, not auto, gives 4 + 1 = 5 rows, and Bro on version 31 gives 2.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If isAuto = True Then
            m_intTableTotalRows = 1
            Return
        End If
        Select Case m_enumAsBroBre
            Case enumAsBroBre.Bro
                m_intTableTotalRows = 2

            Case Else
                m_intTableTotalRows = 4

        End Select
        If Me.MemoryVersion = 30 Or Me.MemoryVersion > 31 Then m_intTableTotalRows += 1

    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try

            ' Each view drops the other view's rows, including its range-method row. In auto mode
            ' it also drops its own limit rows, leaving only its own range-method row to match the
            ' one-row count. A view other than Bre or Bro removes nothing.
            Select Case m_enumAsBroBre
                Case enumAsBroBre.Bre
                    RemoveRowMDTByFieldName("SysBirdScaleSetting_BroUpper")
                    RemoveRowMDTByFieldName("SysBirdScaleSetting_BroLower")
                    RemoveRowMDTByFieldName("SysBirdScaleSetting_BroRangeMethod")
                    If isAuto Then
                        RemoveRowMDTByFieldName("SysBirdScaleSetting_BreFemaleUpper")
                        RemoveRowMDTByFieldName("SysBirdScaleSetting_BreFemaleLower")
                        RemoveRowMDTByFieldName("SysBirdScaleSetting_BreMaleLower")
                        RemoveRowMDTByFieldName("SysBirdScaleSetting_BreMaleUpper")
                    End If
                Case enumAsBroBre.Bro
                    RemoveRowMDTByFieldName("SysBirdScaleSetting_BreFemaleUpper")
                    RemoveRowMDTByFieldName("SysBirdScaleSetting_BreFemaleLower")
                    RemoveRowMDTByFieldName("SysBirdScaleSetting_BreMaleLower")
                    RemoveRowMDTByFieldName("SysBirdScaleSetting_BreMaleUpper")
                    RemoveRowMDTByFieldName("SysBirdScaleSetting_BreRangeMethod")
                    If isAuto Then
                        RemoveRowMDTByFieldName("SysBirdScaleSetting_BroUpper")
                        RemoveRowMDTByFieldName("SysBirdScaleSetting_BroLower")
                    End If
            End Select
            Return True
        Catch ex As Exception
            ' A failure while removing rows is logged with the controller and command IDs and
            ' reported as False instead of being thrown.
            Utilities.WriteErrorToFile("Sys Scale Setting ", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "")
            Return False


        End Try

    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        If isAuto = True Then
            ' In auto mode row 0 is the range-method row, the only one PrepareMDT leaves.
            dg_table(0, 1) = SysSetting.RangeMethod
        Else


            Select Case m_enumAsBroBre

                Case enumAsBroBre.Bro

                    dg_table(0, 1) = SysSetting.UpperBro
                    dg_table(1, 1) = SysSetting.LowerBro
                    ' The RangeMethod row follows the limit rows: index 2 for Bro, 4 for Bre.
                    If Me.MemoryVersion = 30 Or Me.MemoryVersion > 31 Then

                        dg_table(2, 1) = SysSetting.RangeMethod

                    End If
                Case enumAsBroBre.Bre

                    dg_table(0, 1) = SysSetting.UpperBreFemale
                    dg_table(1, 1) = SysSetting.LowerBreFemale
                    dg_table(2, 1) = SysSetting.UpperBreMale
                    dg_table(3, 1) = SysSetting.LowerBroBreMale
                    If Me.MemoryVersion = 30 Or Me.MemoryVersion > 31 Then
                        dg_table(4, 1) = SysSetting.RangeMethod

                    End If

            End Select
        End If
        ' Snapshot of the shown values that CheckValidation falls back on when an edit is
        ' rejected.
        UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Only RangeMethod is read back in auto mode. The limit fields keep the values last copied
        ' in, so they go out unchanged.
        If isAuto Then
            SysSetting.RangeMethod = dg_table(0, 1)
        Else

            Select Case m_enumAsBroBre

                Case enumAsBroBre.Bro

                    SysSetting.UpperBro = dg_table(0, 1)
                    SysSetting.LowerBro = dg_table(1, 1)
                    If Me.MemoryVersion = 30 Or Me.MemoryVersion > 31 Then

                        SysSetting.RangeMethod = dg_table(2, 1)

                    End If
                Case enumAsBroBre.Bre

                    SysSetting.UpperBreFemale = dg_table(0, 1)
                    SysSetting.LowerBreFemale = dg_table(1, 1)
                    SysSetting.UpperBreMale = dg_table(2, 1)
                    SysSetting.LowerBroBreMale = dg_table(3, 1)

                    If Me.MemoryVersion = 30 Or Me.MemoryVersion > 31 Then
                        SysSetting.RangeMethod = dg_table(4, 1)

                    End If

            End Select

        End If

    End Sub
    ''' <summary>
    ''' This returns 5 to 50 for every row except the range method row, which gets 0 to 1.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        ' m_objNumricMinMaxValue is a field reset on every call, so each call returns the same
        ' instance and the next call overwrites it.
        m_objNumricMinMaxValue.MaxValue = 50
        m_objNumricMinMaxValue.MinValue = 5
        m_objNumricMinMaxValue.Message = ""

        Dim row_name As String = dt_table.Rows(row_num).Item(0).ToString.Split(".")(0)
        If row_name = "SysBirdScaleSetting_BreRangeMethod" OrElse row_name = "SysBirdScaleSetting_BroRangeMethod" Then
            m_objNumricMinMaxValue.MaxValue = 1
            m_objNumricMinMaxValue.MinValue = 0
        End If

        Return m_objNumricMinMaxValue


    End Function

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Int32, ByVal col_num As Int32, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim min_max_value As New NumricMinMaxValueObject

        ' Works on a copy of the table, so the caller's table is left as it was. The edited cell
        ' in the copy ends up as either the new value or the last accepted help_array value.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        'base class check
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Dim row_name As String = TableDataBeforeChange.Rows(row_num).Item(0).ToString.Split(".")(0)
        ' The row name is the column-0 text before the first dot. A name not listed here leaves
        ' both bounds at 0.
        Select Case row_name
            Case "SysBirdScaleSetting_BroUpper", "SysBirdScaleSetting_BroLower", "SysBirdScaleSetting_BreFemaleLower", "SysBirdScaleSetting_BreFemaleUpper", "SysBirdScaleSetting_BreMaleLower", "SysBirdScaleSetting_BreMaleUpper"
                max_value = 50
                min_value = 5
            Case "SysBirdScaleSetting_BreRangeMethod", "SysBirdScaleSetting_BroRangeMethod"
                max_value = 1
                min_value = 0
        End Select

        ' An accepted value is also written into help_array, so a later rejection reverts to it
        ' rather than to the value first loaded.
        If Utilities.CheckMinMaxValue(value, min_value, max_value) = True Then

            If help_array IsNot Nothing Then
                help_array(row_num, col_num) = value
            End If

            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

        Else
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.MinMaxError
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            If help_array IsNot Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If
            Return m_objCheckValidationResult
        End If
        Return m_objCheckValidationResult
    End Function


#End Region

End Class
