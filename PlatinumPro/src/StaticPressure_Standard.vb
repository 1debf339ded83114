' Edits twelve static pressure values held in new_static_pressure_struct: six under mv_pressure,
' four for tunnel and two for attic. CopyData packs them into the shared conversion buffer.
' ConvertDataFromStructureToDataTable passes them through PressureToView into column 1 of the
' grid, and UpdateStruct passes edited cells back through PressureToTransmit. The grid places each
' low target directly above its high target, and GetMinMaxValue depends on that pairing to keep
' each low below its high by a gap that depends on the unit.
Imports DalnoMex

Public Class StaticPressure_Standard
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Starts as 2, giving press indexes 0 and 1; InitializeTable raises it to 3 for table version
    ''' 2.
    ''' </summary>
    Dim ARRAY_SIZE As Short = 2
    Dim press(ARRAY_SIZE - 1) As PressureStandard_Struct
    Dim new_static_pressure_struct As New_PressureStandard_Struct

    Public Sub New()
        m_intTableCommandID = 41
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub

    Private Enum CONVERT_TYPE
        ARM
        XA
    End Enum

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Buffer order differs from grid order: here both LowTarget entries come before both
        ' HighTarget entries, whereas the grid interleaves them. index starts at 1 and is shared
        ' across all twelve calls.
        Dim index As Integer = 1
        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.LowTarget(0), data_direction, index)
        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.LowTarget(1), data_direction, index)
        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.HighTarget(0), data_direction, index)
        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.HighTarget(1), data_direction, index)
        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.LowAlarm, data_direction, index)
        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.mv_pressure.HighAlarm, data_direction, index)

        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.tunnel_pressure.LowTarget, data_direction, index)
        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.tunnel_pressure.HighTarget, data_direction, index)
        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.tunnel_pressure.LowAlarm, data_direction, index)
        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.tunnel_pressure.HighAlarm, data_direction, index)

        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.attic_pressure.LowTarget, data_direction, index)
        Utilities.ElementConverterA(conv_buf, new_static_pressure_struct.attic_pressure.HighTarget, data_direction, index)
    End Sub

    ''' <summary>
    ''' Chooses the conversion by controller type: ARM controllers use PressureConvertArm with the
    ''' data direction, and the others use Pressure_Convert with the zero offset and conversion
    ''' factor.
    ''' </summary>
    Private Function ConvertPressure(ByVal Pressure As Single, Optional ByVal Zero_Press As Single = 0, Optional ByVal convert As Single = 0, Optional ByVal data_direction As DataDirection = CType(0, DataDirection)) As Object
        Dim ret As Object

        If m_boolArmControllerType Then
            ' convert static pressure ARM unit to XA unit (without zero setting)
            ret = PressureConvertArm(Pressure, data_direction)
        Else
            ' XA controller
            'convert static pressure XA unit to current unit  (without zero setting)
            ret = Pressure_Convert(Pressure, Zero_Press, convert)
        End If

        Return ret
    End Function

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As System.Collections.Generic.List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' Version 2 tables get a three-element press array (indexes 0 to 2); the struct is
        ' initialised for every version.
        If Table_Version = 2 Then
            _ShowColumnsHeader = False
            ARRAY_SIZE = 3
            ReDim press(2)
        End If

        new_static_pressure_struct.init()
    End Sub

    ''' <summary>
    ''' An empty string lets the menu show this table; otherwise a language key is returned instead.
    ''' </summary>
    Public Overrides Function TableMenuCanBeDisplay() As String
        'check if new_pressure_unit is bar
        If m_objProgramSetup.PressureUnit = CType(5, PressureUnits) Then
            Return "LangKey_StaticPressureDisabled"
        Else
            Return String.Empty
        End If
    End Function

    ''' <summary>
    ''' Fifteen rows and five columns are reserved, with two columns shown; the converters below
    ''' fill only rows 0 to 11 of column 1.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 5
        m_intNumberOFColumnsToDisplay = 2
        m_intTableTotalRows = 3 * 5
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        ' Rows 0 to 3 alternate low and high targets for the two mv_pressure indexes, so each low
        ' sits right above its high, as GetMinMaxValue expects.
        dg_table.AddData(PressureToView(new_static_pressure_struct.mv_pressure.LowTarget(0)), 0, 1)
        dg_table.AddData(PressureToView(new_static_pressure_struct.mv_pressure.HighTarget(0)), 1, 1)
        dg_table.AddData(PressureToView(new_static_pressure_struct.mv_pressure.LowTarget(1)), 2, 1)
        dg_table.AddData(PressureToView(new_static_pressure_struct.mv_pressure.HighTarget(1)), 3, 1)
        dg_table.AddData(PressureToView(new_static_pressure_struct.mv_pressure.LowAlarm), 4, 1)
        dg_table.AddData(PressureToView(new_static_pressure_struct.mv_pressure.HighAlarm), 5, 1)
        'Tunnel static press
        dg_table.AddData(PressureToView(new_static_pressure_struct.tunnel_pressure.LowTarget), 6, 1)
        dg_table.AddData(PressureToView(new_static_pressure_struct.tunnel_pressure.HighTarget), 7, 1)
        dg_table.AddData(PressureToView(new_static_pressure_struct.tunnel_pressure.LowAlarm), 8, 1)
        dg_table.AddData(PressureToView(new_static_pressure_struct.tunnel_pressure.HighAlarm), 9, 1)
        'Attic press
        dg_table.AddData(PressureToView(new_static_pressure_struct.attic_pressure.LowTarget), 10, 1)
        dg_table.AddData(PressureToView(new_static_pressure_struct.attic_pressure.HighTarget), 11, 1)

        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' This row-to-field mapping must mirror ConvertDataFromStructureToDataTable exactly, or
        ' edited values would be stored in the wrong field.
        new_static_pressure_struct.mv_pressure.LowTarget(0) = PressureToTransmit(CSng(dg_table(0, 1)))
        new_static_pressure_struct.mv_pressure.HighTarget(0) = PressureToTransmit(CSng(dg_table(1, 1)))
        new_static_pressure_struct.mv_pressure.LowTarget(1) = PressureToTransmit(CSng(dg_table(2, 1)))
        new_static_pressure_struct.mv_pressure.HighTarget(1) = PressureToTransmit(CSng(dg_table(3, 1)))
        new_static_pressure_struct.mv_pressure.LowAlarm = PressureToTransmit(CSng(dg_table(4, 1)))
        new_static_pressure_struct.mv_pressure.HighAlarm = PressureToTransmit(CSng(dg_table(5, 1)))

        new_static_pressure_struct.tunnel_pressure.LowTarget = PressureToTransmit(CSng(dg_table(6, 1)))
        new_static_pressure_struct.tunnel_pressure.HighTarget = PressureToTransmit(CSng(dg_table(7, 1)))
        new_static_pressure_struct.tunnel_pressure.LowAlarm = PressureToTransmit(CSng(dg_table(8, 1)))
        new_static_pressure_struct.tunnel_pressure.HighAlarm = PressureToTransmit(CSng(dg_table(9, 1)))

        new_static_pressure_struct.attic_pressure.LowTarget = PressureToTransmit(CSng(dg_table(10, 1)))
        new_static_pressure_struct.attic_pressure.HighTarget = PressureToTransmit(CSng(dg_table(11, 1)))
    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        ' Reset first, so a unit not matched below leaves the maximum, the minimum and the gap all
        ' at 0.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Dim MinMaxGap As Single
        Select Case _PressureUnit
            Case CType(0, PressureUnits)
                MinMaxGap = 0.05
                m_objNumricMinMaxValue.MaxValue = 1.021

            Case CType(1, PressureUnits)
                MinMaxGap = 0.021
                m_objNumricMinMaxValue.MaxValue = 0.41

            Case CType(2, PressureUnits)
                MinMaxGap = 5.0
                m_objNumricMinMaxValue.MaxValue = 102

            Case CType(3, PressureUnits)
                MinMaxGap = 0.051
                m_objNumricMinMaxValue.MaxValue = 1.041

            Case CType(4, PressureUnits)
                MinMaxGap = 0.51
                m_objNumricMinMaxValue.MaxValue = 10.41

            Case Else
        End Select

        ' Low-target rows are capped at the next row minus the gap. High-target rows start at the
        ' previous row plus the gap and keep the unit maximum. Alarm rows 4, 5, 8 and 9 run from 0
        ' to the unit maximum. Example with unit 0: if row 1 holds 0.300, row 0 may go up to
        ' 0.250; if row 0 holds 0.100, row 1 runs from 0.150 to 1.021.
        Select Case row_num
            Case 0, 2, 6, 10
                m_objNumricMinMaxValue.MinValue = 0
                ' Formatting to three decimals and parsing back rounds the bound, so 0.3 minus
                ' 0.05 yields 0.250.
                m_objNumricMinMaxValue.MaxValue = CSng(String.Format("{0:0.000}", dt_table(row_num + 1)(col_num) - MinMaxGap))
            Case 1, 3, 7, 11
                m_objNumricMinMaxValue.MinValue = CSng(String.Format("{0:0.000}", dt_table(row_num - 1)(col_num) + MinMaxGap))
            Case Else
                m_objNumricMinMaxValue.MinValue = 0
        End Select

        Return m_objNumricMinMaxValue
    End Function

End Class
