' Holds one Single offset for the broiler bird weight and shows it as a single editable grid row.
' The stored value is 1000 times the number passed to WeightToView for display. UpdateStruct
' reverses that through WeightToTransmit before CopyData sends it. PrepareMDT hides the set-auto
' row when the broiler scale mode is Auto.
Imports DalnoMex

Public Class Sys_BirdWeightBro
    Inherits cPlatinumProTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 218
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub
    Private Offset As Single
    ''' <summary>
    ''' Direct access to the stored, thousand-scaled value. A value set here is what the next
    ''' CopyData writes out.
    ''' </summary>
    Public Property Offset_BirdCurve() As Single
        Get
            Return Offset
        End Get
        Set(ByVal Value As Single)
            Offset = Value
        End Set
    End Property
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim fake As Int32 = 1
        ' A single Single value is the whole payload.
        Utilities.ElementConverterA(conv_buf, Offset, data_direction, fake)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 1
        m_intTableTotalColumns = 2
    End Sub
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            If Me.ScaleModeBro = DalnoMex.ScaleModeBro.Auto Then
                Me.RemoveRowMDTByFieldName("BirdWeightBroiler_SetAuto")
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("Set Bird Weight ", "PrepareMDT", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "")
            Return False

        End Try
    End Function
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' For example, a stored Offset of 1500 is passed to WeightToView as 1.5 and written to row
        ' 0, column 1.
        dg_table.AddData(WeightToView(Offset / 1000), 0, 1)
        UpdateHelpArray(dg_table)

    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Inverse of the display step: the cell value is multiplied by 1000 and passed through
        ' WeightToTransmit, so 1.5 in the cell goes in as 1500.
        Offset = WeightToTransmit(dg_table(0, 1) * 1000)

    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Int32, ByVal col_num As Int32, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim min_value As Object = 0
        Dim max_value As Object = 0
        Dim min_max_value As New NumricMinMaxValueObject

        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        'base class check
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NoError Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' The bounds are -2 and 2 run through the same WeightToView conversion as the shown cell,
        ' so they are in the cell's units.
        min_value = WeightToView(-2)
        max_value = WeightToView(2)

        If Utilities.CheckMinMaxValue(value, min_value, max_value) Then
            ' help_array is indexed here without a Nothing check, so
            ' ConvertDataFromStructureToDataTable must have filled it through UpdateHelpArray
            ' before an edit is validated.
            help_array(row_num, col_num) = value
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Else
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.MinMaxError
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Return m_objCheckValidationResult
    End Function

End Class
