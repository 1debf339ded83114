' Holds the egg room alarm set points that are exchanged with the controller as one fixed record.
' CopyData packs or unpacks that record in conv_buf. ConvertDataFromStructureToDataTable and
' UpdateStruct move the values to and from column 1 of a five-row grid, converting temperatures
' between controller units and view units. GetMinMaxValue supplies the temperature limits, and
' CheckValidation keeps each low/high pair in order while the user edits.
Imports DalnoMex
Imports SolnoLio
Imports DevicesGroupsManager

Public Class Sys_EggRoom
    Inherits cPlatinumTable

    ''' <summary>
    ''' The field order here is the wire order CopyData follows: the two Singles come first, then
    ''' the four Shorts.
    ''' </summary>
    Private Structure StructEggRoomSetPoint
        PUBLIC LowTemperatureAlarm AS SINGLE
        PUBLIC HighTemperatureAlarm AS SINGLE
        PUBLIC LowHumidityAlarm AS SHORT
        PUBLIC HighHumidityAlarm AS SHORT
        PUBLIC AlarmDelay AS SHORT
        ''' <summary>
        ''' This field is never shown in the grid or set by UpdateStruct, but it is still serialized
        ''' so the record covers every field counted in m_intRecordSize.
        ''' </summary>
        PUBLIC Dummy AS SHORT
    End Structure

    Private m_objStruct As StructEggRoomSetPoint
    Sub New()
        MyBase.new
        m_intTableCommandID = &H4C
        m_intRecordSize = len(m_objStruct)
        m_boolReadTableSizeFromController = True
    End Sub

    ''' <summary>
    ''' Each call moves one field between conv_buf and the structure in the given direction,
    ''' starting at position 1. The call order fixes the byte layout, so it must match both the
    ''' controller record and the structure.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Dim IndexPosition As Integer = 1

        Utilities.ElementConverterA(conv_buf, m_objStruct.LowTemperatureAlarm, data_direction, IndexPosition)
        Utilities.ElementConverterA(conv_buf, m_objStruct.HighTemperatureAlarm, data_direction, IndexPosition)
        Utilities.ElementConverterA(conv_buf, m_objStruct.LowHumidityAlarm, data_direction, IndexPosition)
        Utilities.ElementConverterA(conv_buf, m_objStruct.HighHumidityAlarm, data_direction, IndexPosition)
        Utilities.ElementConverterA(conv_buf, m_objStruct.AlarmDelay, data_direction, IndexPosition)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Dummy, data_direction, IndexPosition)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' There are five rows for the five visible fields (low/high temperature, low/high
        ' humidity, alarm delay). Column 0 holds the field name and column 1 holds the value.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 5
    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As System.Data.DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim tmpMin As Object = 0
        Dim tmpMax As Object = 0
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.RET_VALID_NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""
        ' The field name is the column 0 text before the first dot. Only the two temperature rows
        ' get limits; every other row returns 0 for both limits.
        Select Case m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0).ToString.Split(".")(0)
            Case "Sys_EggRoom_LowTemp", "Sys_EggRoom_HighTemp"
                ' The limits are fixed at 0.2 and 50 in controller units and then converted to the
                ' user's display units.
                m_objNumricMinMaxValue.MinValue = TempToView(CSng(0.2))
                m_objNumricMinMaxValue.MaxValue = TempToView(CSng(50))

        End Select
        Return m_objNumricMinMaxValue
    End Function


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As DalnoMex.Lang)
        dg_table.Item(0, 1) = TempToView(m_objStruct.LowTemperatureAlarm)
        dg_table.Item(1, 1) = TempToView(m_objStruct.HighTemperatureAlarm)
        dg_table.Item(2, 1) = m_objStruct.LowHumidityAlarm
        dg_table.Item(3, 1) = m_objStruct.HighHumidityAlarm
        dg_table.Item(4, 1) = m_objStruct.AlarmDelay
        ' Snapshots the grid into help_array, which CheckValidation updates whenever it moves a
        ' paired value.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_objStruct.LowTemperatureAlarm = TempToTransmit(dg_table.Item(0, 1))
        m_objStruct.HighTemperatureAlarm = TempToTransmit(dg_table.Item(1, 1))
        ' CShort rounds to the nearest integer, and it throws if the text is not numeric or is
        ' outside the Short range.
        m_objStruct.LowHumidityAlarm = CShort(dg_table.Item(2, 1))
        m_objStruct.HighHumidityAlarm = CShort(dg_table.Item(3, 1))
        m_objStruct.AlarmDelay = CShort(dg_table.Item(4, 1))
    End Sub

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.RET_VALID_NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""
        ' Rows 0/1 are the temperature pair and rows 2/3 are the humidity pair. If an edit crosses
        ' the other bound, that bound is dragged along, so low never ends above high. For example,
        ' with low 20 and high 25, entering low 30 sets high to 30 as well. Row 4 has no partner.
        Select Case row_num
            Case 0
                If CDbl(value) > Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = value
                    help_array(row_num + 1, col_num) = value
                End If
            Case 1
                If CDbl(value) < Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num) = value
                    help_array(row_num - 1, col_num) = value
                End If
            Case 2
                If CDbl(value) > Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = value
                    help_array(row_num + 1, col_num) = value
                End If
            Case 3
                If CDbl(value) < Val(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num) = value
                    help_array(row_num - 1, col_num) = value
                End If

        End Select
        ' The edited value is always accepted here with no range check, and CDbl throws if the
        ' value is not numeric.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        Return m_objCheckValidationResult

    End Function
End Class
