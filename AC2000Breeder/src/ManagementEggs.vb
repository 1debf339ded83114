' Edits egg and hatch totals for the current growth day and sends them to the controller as two
' separate commands. InitializeTable must run first, because it creates the EggUpdate and
' HatchUpdate senders and sets the history index for this object and its related history object.
' In the grid, each entry row sits above an accumulated total. CheckValidation adds an entry to
' the total below it, UpdateStruct copies the totals into the senders, and TransmitData packs and
' sends both.
Imports DalnoMex
Imports SolnoLio

Public Class ManagementEggs
    Inherits NewHistoryEggs

    ' This is data block that read from AC2000
    Protected m_intMortality As Int16
    Protected m_intCulled As Int16

    Private m_objEggUpdate As EggUpdate
    Private m_objHatchUpdate As HatchUpdate

    Public Sub New()
        MyBase.new()
        m_intTableCommandID = 77
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_objEggUpdate = CreateObjectReference("EggUpdate", True, True)
        m_objHatchUpdate = CreateObjectReference("HatchUpdate", True, True)
        ' The related history object gets the offset of the growth day's record, and this object
        ' keeps the record before it. For example, record size 8 and growth day 10 give 80 for the
        ' related object and 72 here. The assignment must come before the decrement.
        m_intCurrentPCIndex = m_intRecordSize * m_intGrowthDay
        CType(m_ObjRelaytedData, DailyDataHistoryClass).PCTableIndex = m_intCurrentPCIndex
        m_intCurrentPCIndex -= m_intRecordSize
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 4
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLang As DalnoMex.Lang)
        ' Rows 0 and 2 are entry cells that start at 0. Rows 1 and 3 show, for the growth day, the
        ' accumulated value of this object and of the related history object.
        dg_table(0, 1) = 0
        dg_table(1, 1) = Me(m_intGrowthDay).DatAccumulate
        dg_table(2, 1) = 0
        dg_table(3, 1) = m_ObjRelaytedData(m_intGrowthDay).DatAccumulate
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Only the total rows are stored, so an entry reaches the controller through the sum
        ' CheckValidation wrote into the row below it.
        m_objEggUpdate.DataToUpdate = dg_table(1, 1)
        m_objHatchUpdate.DataToUpdate = dg_table(3, 1)
    End Sub

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As DalnoMex.NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Select Case row_num
            Case 0, 2
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 9999

        End Select
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As DalnoMex.CheckValidationResult
        Dim MIN_VALUE As Object = 0
        Dim MAX_VALUE As Object = 0
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = DalnoMex.CheckValidErrorCodes.Valid
        m_objCheckValidationResult.ErrorMsg = ""
        If CheckDefaultValidation(value) <> DalnoMex.CheckValidErrorCodes.Valid Then Return m_objCheckValidationResult

        Select Case row_num
            Case 0, 2
                MIN_VALUE = 0
                MAX_VALUE = 9999
                If DalnoMex.Utilities.CheckMinMaxValue(value, MIN_VALUE, MAX_VALUE) = False Then
                    ' An out-of-range entry is put back to the value kept in help_array.
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)

                Else
                    help_array(row_num, col_num) = value
                    ' The sum uses help_array's total, which this method does not change, so
                    ' re-entering a value replaces the earlier one. With total 120, entry 5 shows
                    ' 125, and changing it to 7 shows 127, not 132.
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = Val(help_array(row_num + 1, col_num)) + Val(value)
                End If
        End Select
        Return m_objCheckValidationResult
    End Function

    Public Overrides Function TransmitData(Primery As Byte, offset As UShort) As Boolean
        Dim result As Boolean = False
        m_objEggUpdate.CopyData(DataDirection.WriteToBuffer)
        m_objHatchUpdate.CopyData(DataDirection.WriteToBuffer)
        ' Both sends use the controller ID and offset 0, not the arguments. And evaluates both
        ' sides, so the hatch value is sent even if the egg send fails, and True needs both.
        result = m_objEggUpdate.TransmitData(CByte(m_intControllerID), 0)
        result = result And m_objHatchUpdate.TransmitData(CByte(m_intControllerID), 0)
        Return result
    End Function

End Class

Public Class EggUpdate
    Inherits BirdsDataUpdate
    Sub New()
        m_intTableCommandID = 79
    End Sub
End Class

Public Class HatchUpdate
    Inherits BirdsDataUpdate
    Sub New()
        m_intTableCommandID = 80
    End Sub
End Class
