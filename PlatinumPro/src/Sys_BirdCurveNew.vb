' Stores one bird curve offset and moves it between conv_buf, the display grid and back. CopyData
' exchanges it with the buffer. ConvertDataFromStructureToDataTable shows it through WeightToView,
' and UpdateStruct reads it back through WeightToTransmit. So the stored Offset stays in transmit
' units.
Imports DalnoMex

Public Class Sys_BirdCurveNew
    Inherits cPlatinumProTable

#Region "Members"

    ''' <summary>
    ''' Held in the units WeightToTransmit returns; it is converted only when shown in the grid.
    ''' </summary>
    Private Offset As Single

#End Region

#Region "Methods"

    Public Sub New()
        MyBase.New()
        Me.m_intTableCommandID = 218
        Me._ShowColumnsHeader = False
        enable_send_to = True
    End Sub

#End Region

#Region "Get/Set"

    Public Property Offset_BirdCurve() As Single
        Get
            Return Me.Offset
        End Get
        Set(ByVal value As Single)
            Me.Offset = value
        End Set
    End Property

#End Region

#Region "Functions"

#Region "Functions class cTableObject"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' The offset is the only field, placed at index 1 of conv_buf in whichever direction is
        ' given.
        Utilities.ElementConverterA(conv_buf, Offset, data_direction, 1)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Me.m_intTableTotalRows = 1
        Me.m_intTableTotalColumns = 2
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Only the value cell in column 1 of the single row is written here.
        dg_table.AddData(Me.WeightToView(Me.Offset, False), 0, 1)

        Me.UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Me.Offset = Me.WeightToTransmit(dg_table(0, 1, -1))
    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        Dim min_real_value As Object = 0
        Dim max_real_value As Object = 0
        Me.m_objNumricMinMaxValue.MaxValue = max_real_value
        Me.m_objNumricMinMaxValue.MinValue = min_real_value
        Me.m_objNumricMinMaxValue.Message = ""

        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        ' The zeros set above are replaced by a range of -1 to 1 in transmit units, converted to
        ' display units.
        m_objNumricMinMaxValue.MinValue = Me.WeightToView(-1, False)
        m_objNumricMinMaxValue.MaxValue = Me.WeightToView(1, False)

        Return Me.m_objNumricMinMaxValue

    End Function

#End Region

#End Region

End Class
