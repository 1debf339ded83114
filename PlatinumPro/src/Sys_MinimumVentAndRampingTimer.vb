' Carries a minimum ventilation and ramping timer record between the controller byte buffer and a
' two-column grid. CopyData converts the five fields in a fixed order followed by a spare byte.
' ConvertDataFromStructureToDataTable writes one label and one value per row, and UpdateStruct
' reads the same rows back into the structure before transmit. GetMinMaxValue supplies per-row
' limits for numeric entry, so its row numbers must match the row order written into the grid.
Imports DalnoMex

Public Class Sys_MinimumVentAndRampingTimer

    Inherits SolnoLio.cPlatinumTable

#Region " Declarations"
    Private Structure Sys_MinimumVentAndRampingTimer_Struct

        Dim Diff As Single
        Dim RampingTime As Short
        Dim VentilationChange As Short
        Dim MinimumOff As Short
        Dim RampEnable As Byte

    End Structure


    ''' <summary>
    ''' Single record instance shared by CopyData, the grid fill and UpdateStruct; until data is
    ''' copied in, all its fields are zero.
    ''' </summary>
    Private m_objStruct As Sys_MinimumVentAndRampingTimer_Struct

#End Region

#Region " Init"
    Sub New()
        m_intTableCommandID = 157
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub


#End Region

#Region "Implements"

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        Dim RecordIndex As Integer = 1
        ' SpareByte is a local, so it is sent as zero on write, and whatever is read into it is
        ' discarded.
        Dim SpareByte As Byte

        ' Conversion follows the structure's declaration order with a shared RecordIndex, while
        ' the grid shows the fields in a different order, with RampEnable first and Diff last.
        ElementConverterA(conv_buf, m_objStruct.Diff, data_direction, RecordIndex)
        ElementConverterA(conv_buf, m_objStruct.RampingTime, data_direction, RecordIndex)
        ElementConverterA(conv_buf, m_objStruct.VentilationChange, data_direction, RecordIndex)
        ElementConverterA(conv_buf, m_objStruct.MinimumOff, data_direction, RecordIndex)
        ElementConverterA(conv_buf, m_objStruct.RampEnable, data_direction, RecordIndex)
        ElementConverterA(conv_buf, SpareByte, data_direction, RecordIndex)


    End Sub

#End Region

#Region "Grid View Methods"
    Public Overrides Sub SetRowsAndColsNum()
        ' Defines the num of rows and columns
        m_intTableTotalRows = 5
        ' Five rows match the labels written to rows 0 to 4; column 0 holds names and column 1
        ' values.
        m_intTableTotalColumns = 2
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)


        dg_table.Item(0, 0) = "MinimumVentTime_RampingEnable"
        dg_table.Item(1, 0) = "MinimumVentTime_IncDecreaseTime"
        dg_table.Item(2, 0) = "MinimumVentTime_VentChange"
        dg_table.Item(3, 0) = "MinimumVentTime_MinOffTime"
        dg_table.Item(4, 0) = "MinimumVentTime_DiffAboveSetToStart"

        dg_table.Item(0, 1) = m_objStruct.RampEnable
        dg_table.Item(1, 1) = m_objStruct.RampingTime
        dg_table.Item(2, 1) = m_objStruct.VentilationChange
        dg_table.Item(3, 1) = m_objStruct.MinimumOff
        ' Diff is shown through DiffToView here and converted back through DiffToTransmit in
        ' UpdateStruct.
        dg_table.Item(4, 1) = DiffToView(m_objStruct.Diff)

        UpdateHelpArray(dg_table)
    End Sub

    ' Update Structure values from data table before transmit data to controller  
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Grid values are narrowed implicitly to the Byte and Short fields, so a value outside
        ' those ranges raises an OverflowException.
        m_objStruct.RampEnable = dg_table.Item(0, 1, -1)
        m_objStruct.RampingTime = dg_table.Item(1, 1, -1)
        m_objStruct.VentilationChange = dg_table.Item(2, 1, -1)
        m_objStruct.MinimumOff = dg_table.Item(3, 1, -1)
        m_objStruct.Diff = DiffToTransmit(dg_table.Item(4, 1, -1))
    End Sub

    ' Return Min/Max values for selected row - so numric TB will be validate before updating the grid 

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer,
                                               ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        ' Limits are reset on each call, so row 0 (the ramp enable flag) and any row not listed
        ' below return 0 for both minimum and maximum.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Select Case row_num

            Case 1
                m_objNumricMinMaxValue.MinValue = 10
                m_objNumricMinMaxValue.MaxValue = 300

            Case 2
                m_objNumricMinMaxValue.MinValue = 5
                m_objNumricMinMaxValue.MaxValue = 50

            Case 3
                m_objNumricMinMaxValue.MinValue = 10
                m_objNumricMinMaxValue.MaxValue = 300

            Case 4
                ' Both diff limits pass through DiffToView, so the range checked matches the
                ' display units of the row 4 value.
                m_objNumricMinMaxValue.MinValue = DiffToView(0.56)
                m_objNumricMinMaxValue.MaxValue = DiffToView(10.0)

        End Select

        Return m_objNumricMinMaxValue
    End Function

#End Region
End Class
