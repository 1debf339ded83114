' Holds the variable-speed fan settings for command 163 and keeps three byte layouts, chosen by
' Table_Version. CopyData sends each version to its own routine, which moves fields between
' conv_buf and m_objSetVarSpeedFan in that version's order. Versions 1 and 2 carry the Byte MV_Day
' plus a Dummy byte, while the other versions carry the UInt16 MV_Day_New instead. The grid
' methods put MV_Off in row 0 and the day value in row 1, using the same version test to choose
' the day field, and GetMinMaxValue gives limits for each row based on its parameter name.
Imports DalnoMex

''' <summary>
'''   Class for command 163 - the 
'''   Command_ID = 163
'''   Table Type - 2
'''   Version type - Firmware Version Dependent  
'''   This table contains the parameters of the variety speed fans in the winter house (before the rams are above AbsVent Temp)
'''   Added to Basic settings excel 08/09/19
''' </summary>

Public Class Sys_STDVar_Speed


    Inherits cPlatinumProTable


    ''' <summary>
    ''' One struct serves every version: the version 1 and 2 routines use MV_Day and Dummy, the
    ''' version 3 routine uses MV_Day_New, and all three copy MV_Off.
    ''' </summary>
    Public Structure SetVariableSpeedFans_Struct
        Dim MV_Day As Byte
        Dim MV_Day_New As UInt16
        Dim Dummy As Byte
        Dim MV_Off As Single
    End Structure

    Public m_objSetVarSpeedFan As SetVariableSpeedFans_Struct


    Public Sub New()

        MyBase.New()

        Me.m_intTableCommandID = 163
        _ShowColumnsHeader = False

    End Sub


    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Any Table_Version other than 1 or 2, including 0 or a higher number, uses the version 3
        ' layout.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
            Case Else
                CopyDataVer3(data_direction)

        End Select
    End Sub

    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' All calls share ptr, so the order of the calls is the order of the fields in conv_buf;
        ' here it is MV_Day, Dummy, then MV_Off.
        Dim ptr = 1

        Utilities.ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Day, data_direction, ptr)
        Utilities.ElementConverterA(conv_buf, m_objSetVarSpeedFan.Dummy, data_direction, ptr)
        Utilities.ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Off, data_direction, ptr)

    End Sub

    Public Sub CopyDataVer2(ByVal data_direction As DataDirection)
        ' Version 2 has the same fields as version 1, but MV_Off comes first.
        Dim ptr = 1

        Utilities.ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Off, data_direction, ptr)
        Utilities.ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Day, data_direction, ptr)
        Utilities.ElementConverterA(conv_buf, m_objSetVarSpeedFan.Dummy, data_direction, ptr)

    End Sub
    Public Sub CopyDataVer3(ByVal data_direction As DataDirection)
        ' Dummy is not transferred in this layout, so it is just the Single followed by the
        ' UInt16.
        Dim ptr = 1

        Utilities.ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Off, data_direction, ptr)
        Utilities.ElementConverterA(conv_buf, m_objSetVarSpeedFan.MV_Day_New, data_direction, ptr)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()

        Me.m_intTableTotalRows = 2
        Me.m_intTableTotalColumns = 2

    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' MV_Off is stored in transmit form and shown through DiffToView; UpdateStruct reverses
        ' this with DiffToTransmit.
        dg_table(0, 1) = DiffToView(m_objSetVarSpeedFan.MV_Off)
        Select Case Table_Version
            Case 1, 2
                dg_table(1, 1) = m_objSetVarSpeedFan.MV_Day
            Case Else
                dg_table(1, 1) = m_objSetVarSpeedFan.MV_Day_New
        End Select

        UpdateHelpArray(dg_table)

    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        m_objSetVarSpeedFan.MV_Off = DiffToTransmit(CSng(dg_table(0, 1)))
        Select Case Table_Version
            Case 1, 2
                ' The cell value is converted implicitly to Byte, so a value outside 0 to 255
                ' raises an overflow exception instead of wrapping.
                m_objSetVarSpeedFan.MV_Day = dg_table(1, 1)
            Case Else
                ' The UInt16 could hold up to 65535, but GetMinMaxValue limits this entry to 0 to
                ' 999.
                m_objSetVarSpeedFan.MV_Day_New = dg_table(1, 1)
        End Select


    End Sub

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        Dim FieldKey As Object = 0
        Dim keyvalue As Object = 0

        ' The shared result object is reset on every call, so a row with no matching key returns a
        ' minimum and maximum of 0 and an empty message.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' The row is read from a copy of dt_table, so the caller's table is left as it was.
        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy()
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NoErr
        m_objCheckValidationResult.ErrorMsg = ""

        ' The key is the text in column 0 up to the first dot; for example,
        ' "SysPar_STDVar_Speed_MV_Off.x" matches as "SysPar_STDVar_Speed_MV_Off".
        Dim tmp_string As String = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0)).Split(".")(0)

        Select Case Table_Version
            ' Version 1 sets limits only for MV_Off, so its day row gets the 0 and 0 from the
            ' reset above.
            Case 1
                If tmp_string = "Sys_SpeedFan_struct_MV_Off" OrElse tmp_string = "SysPar_STDVar_Speed_MV_Off" Then
                    m_objNumricMinMaxValue.MaxValue = 0
                    ' The limits are in view units: the minimum is -20 passed through DiffToView,
                    ' and the maximum is 0.
                    m_objNumricMinMaxValue.MinValue = DiffToView(-20.0F)
                End If

            Case 2
                If tmp_string = "Sys_SpeedFan_struct_MV_Off" OrElse tmp_string = "SysPar_STDVar_Speed_MV_Off" Then
                    m_objNumricMinMaxValue.MaxValue = 0
                    m_objNumricMinMaxValue.MinValue = DiffToView(-20.0F)
                ElseIf tmp_string = "Sys_SpeedFan_struct_MV_Day" Then
                    ' In version 2 the day limit is 0 to 255, which is the range of the Byte
                    ' MV_Day.
                    m_objNumricMinMaxValue.MaxValue = 255
                    m_objNumricMinMaxValue.MinValue = 0
                End If

            Case Else
                If tmp_string = "Sys_SpeedFan_struct_MV_Off" OrElse tmp_string = "SysPar_STDVar_Speed_MV_Off" Then
                    m_objNumricMinMaxValue.MaxValue = 0
                    m_objNumricMinMaxValue.MinValue = DiffToView(-20.0F)
                ElseIf tmp_string = "SysPar_STDVar_Speed_MV_Day_New" OrElse tmp_string = "Sys_SpeedFan_struct_MV_Day" Then
                    m_objNumricMinMaxValue.MaxValue = 999
                    m_objNumricMinMaxValue.MinValue = 0
                End If
        End Select
        Return m_objNumricMinMaxValue
    End Function
End Class
