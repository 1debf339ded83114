' Holds the egg room's on/off set points for a heater, two fans, cooling and a humidifier, and
' moves them between a controller record and a grid. CopyData reads or writes the structure
' against conv_buf. ConvertDataFromStructureToDataTable shows the structure in column 1 of ten
' rows, and UpdateStruct reads the edited grid back into it. Rows pair up as on (even) and off
' (odd). GetMinMaxValue bounds each cell, and CheckValidation moves the partner of an edited cell
' so each pair keeps its minimum gap.
Imports SolnoLio
Imports DalnoMex
Imports Microsoft.VisualBasic


Public Class EggRoom
    Inherits cPlatinumTable

    ''' <summary>
    ''' One field per grid row, in row order: eight temperature set points as Single, then the
    ''' humidifier pair as Short.
    ''' </summary>
    Private Structure EggRoomControlStructure
        Public HeaterOn As Single
        Public HeaterOff As Single
        Public Fan1On As Single
        Public Fan1Off As Single
        Public Fan2On As Single
        Public Fan2Off As Single
        Public CoolingOn As Single
        Public CoolingOff As Single
        Public HumidifierOn As Short
        Public HumidifierOff As Short
    End Structure
    Dim m_objStruct As EggRoomControlStructure
    Private Const ON_COL As Byte = 1
    Private Const OFF_COL As Byte = 2
    Private Const HEATER_ROW As Byte = 0
    Private Const FAN1_ROW As Byte = 1
    Private Const FAN2_ROW As Byte = 2
    Private Const COOLING_ROW As Byte = 3
    Private Const HUMIDIFIER_ROW As Byte = 4


    Public Sub New()
        m_intTableCommandID = 144
        ' Len of the structure gives its byte size: eight Singles at 4 bytes plus two Shorts at 2
        ' bytes makes 36. Adding or retyping a field changes this size.
        m_intRecordSize = Len(m_objStruct)
    End Sub

    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' The same iCounter, starting at 1, goes to every call, so the call order below fixes
        ' where each field sits in conv_buf in both directions. It has to stay in step with the
        ' structure's field order.
        Dim iCounter As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_objStruct.HeaterOn, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.HeaterOff, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Fan1On, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Fan1Off, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Fan2On, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Fan2Off, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.CoolingOn, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.CoolingOff, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.HumidifierOn, data_direction, iCounter)
        Utilities.ElementConverterA(conv_buf, m_objStruct.HumidifierOff, data_direction, iCounter)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Ten rows, one per structure field; the values live in column 1.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 10
    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As Data.DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = CStr(0)
        m_objNumricMinMaxValue.MinValue = CStr(0)
        m_objNumricMinMaxValue.Message = ""

        Select Case row_num
            ' Humidifier on tops out at 98 and humidifier off starts at 2, leaving room for the
            ' fixed gap of 2 that CheckValidation keeps between them.
            Case 8
                m_objNumricMinMaxValue.MaxValue = CStr(98)
                m_objNumricMinMaxValue.MinValue = CStr(0)
            Case 9
                m_objNumricMinMaxValue.MaxValue = CStr(100)
                m_objNumricMinMaxValue.MinValue = CStr(2)
            ' Each temperature row leaves room for the 0.2 gap so the partner stays in range.
            Case 0, 3, 5, 7
                ' Heater on and each fan or cooling off have a partner set 0.2 above them, so they
                ' lose 0.2 at the top. The bounds go through TempToView like the cell values in
                ' ConvertDataFromStructureToDataTable.
                m_objNumricMinMaxValue.MinValue = TempToView(0.2)
                m_objNumricMinMaxValue.MaxValue = TempToView(49.8)
            Case 1, 2, 4, 6
                ' Heater off and each fan or cooling on have a partner set 0.2 below them, so they
                ' start at 0.4 and the partner can still reach 0.2.
                m_objNumricMinMaxValue.MinValue = TempToView(0.4)
                m_objNumricMinMaxValue.MaxValue = TempToView(50.0)
            Case Else
                ' Any row outside 0 to 9 gets the plain temperature range.
                m_objNumricMinMaxValue.MinValue = TempToView(0.2)
                m_objNumricMinMaxValue.MaxValue = TempToView(50.0)
        End Select
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        ' Rows 0 to 7 go through TempToView; the humidifier rows 8 and 9 are shown as stored.
        dg_table(0, 1) = TempToView(m_objStruct.HeaterOn)
        dg_table(1, 1) = TempToView(m_objStruct.HeaterOff)
        dg_table(2, 1) = TempToView(m_objStruct.Fan1On)
        dg_table(3, 1) = TempToView(m_objStruct.Fan1Off)
        dg_table(4, 1) = TempToView(m_objStruct.Fan2On)
        dg_table(5, 1) = TempToView(m_objStruct.Fan2Off)
        dg_table(6, 1) = TempToView(m_objStruct.CoolingOn)
        dg_table(7, 1) = TempToView(m_objStruct.CoolingOff)
        dg_table(8, 1) = m_objStruct.HumidifierOn
        dg_table(9, 1) = m_objStruct.HumidifierOff
        ' Called after every cell is filled, so it takes the values just shown.
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Each temperature cell is parsed with CSng and then passed through TempToTransmit, the
        ' reverse path of ConvertDataFromStructureToDataTable. A non-numeric cell makes CSng throw
        ' InvalidCastException.
        m_objStruct.HeaterOn = TempToTransmit(CSng(dg_table(0, 1)))
        m_objStruct.HeaterOff = TempToTransmit(CSng(dg_table(1, 1)))
        m_objStruct.Fan1On = TempToTransmit(CSng(dg_table(2, 1)))
        m_objStruct.Fan1Off = TempToTransmit(CSng(dg_table(3, 1)))
        m_objStruct.Fan2On = TempToTransmit(CSng(dg_table(4, 1)))
        m_objStruct.Fan2Off = TempToTransmit(CSng(dg_table(5, 1)))
        m_objStruct.CoolingOn = TempToTransmit(CSng(dg_table(6, 1)))
        m_objStruct.CoolingOff = TempToTransmit(CSng(dg_table(7, 1)))
        ' CShort rounds halves to even, so 44.5 stores 44 and 45.5 stores 46. A value outside the
        ' Short range throws OverflowException.
        m_objStruct.HumidifierOn = CShort(dg_table(8, 1))
        m_objStruct.HumidifierOff = CShort(dg_table(9, 1))
    End Sub


    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As System.Data.DataTable) As DalnoMex.CheckValidationResult
        Dim smallest_difference As Object = 0

        ' All changes go into a copy of the table as it was before the edit, and the copy is what
        ' the caller gets back. ErrorCode is never set to anything but NoError in this method.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoError
        m_objCheckValidationResult.ErrorMsg = ""
        Dim on_val As Object
        Dim off_val As Object

        ' An even row is a device's on value and the next odd row its off value, so the partner is
        ' the row below or above in the same column.
        If row_num Mod 2 = 0 Then
            on_val = value
            off_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num)
        Else
            off_val = value
            on_val = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num)
        End If
        ' The 0.2 gap goes through DiffToView so it is compared in the same form as the shown
        ' cells.
        smallest_difference = Val(DiffToView(0.2))
        Select Case row_num
            ' Heater: off must be at least the gap above on. With a gap of 0.2, setting on to 20
            ' while off is 20.1 gives 20.2 > 20.1, so off becomes 20.2.
            Case 0
                ' on_val may still be the entered String, and off_val comes from the table, both
                ' held as Object. The comparison and the sum are therefore resolved at run time,
                ' and Val makes the adjusted partner numeric.
                If (on_val + smallest_difference > off_val) Then
                    off_val = Val(on_val) + smallest_difference
                End If

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = on_val
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = off_val
            Case 1
                If (off_val - smallest_difference < on_val) Then
                    on_val = Val(off_val) - smallest_difference
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = off_val
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num) = on_val
           ' Fans and cooling run the other way: off must be at least the gap below on. Setting
           ' Fan1 on to 25 with off at 24.9 gives 24.8 < 24.9, so off becomes 24.8.
           Case 2, 4, 6
                If (on_val - smallest_difference < off_val) Then
                    off_val = Val(on_val) - smallest_difference
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = on_val
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = off_val

            ' Editing a fan or cooling off value raises its on value instead, to the off value
            ' plus the gap.
            Case 3, 5, 7
                If (off_val + smallest_difference > on_val) Then
                    on_val = Val(off_val) + smallest_difference
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = off_val
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num) = on_val
            ' The humidifier pair keeps off at least 2 above on, a fixed gap with no DiffToView
            ' conversion.
            Case 8
                If (on_val + 2 > off_val) Then
                    off_val = Val(on_val) + 2
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = on_val
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = off_val
            ' Entering off as 50 with on at 49 gives 48 < 49, so on becomes 48.
            Case 9
                If (off_val - 2 < on_val) Then
                    on_val = Val(off_val) - 2
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = off_val
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1)(col_num) = on_val
        End Select

        Return m_objCheckValidationResult
    End Function
End Class
