' Holds one controller's water dosing settings (rate, amount, pump type, additive) and moves them
' between a conversion buffer, a grid and a structure. The receive and transmit methods pass the
' four fields to ElementConverterA in the same fixed order, starting each time from position 1.
' ConvertDataFromStructureToDataTable puts each field in column 1 of its own row, and UpdateStruct
' reads the values back from those same cells. CheckValidation accepts or rejects each cell edit
' and uses help_array as the fallback value. PrepareMDT locks the rate row when the pump type is
' 0.
Imports DalnoMex
#Region " WATER DOSING " ' WATER DOSING
Public Class WaterDosing
    Inherits cPlatinumProTable
    ''' <summary>
    ''' The single copy of the settings used by every method here; PrepareMDT reads Pump_Type from
    ''' it, so its result depends on the last receive or UpdateStruct.
    ''' </summary>
    Private m_objStruct As WaterDosingStructure

    Public Structure WaterDosingStructure
        Public DosingRate As Single
        Public Dosing_Amount As Single
        Public Pump_Type As Byte
        Public Additive As Byte
    End Structure

    Sub New()
        ' Command identifier for this table, also reported in the error logs written below.
        m_intTableCommandID = 19
        _ShowColumnsHeader = True
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    End Sub

    Protected Overrides Sub CopyDataForReceive()
        ' Temp starts at 1 and is passed to each call in turn; the call order must match
        ' CopyDataForTransmit so each field maps to the same buffer position both ways.
        Dim Temp As Integer = 1

        Try

            Utilities.ElementConverterA(conv_buf, m_objStruct.DosingRate, m_enumDataDirection, Temp)
            Utilities.ElementConverterA(conv_buf, m_objStruct.Dosing_Amount, m_enumDataDirection, Temp)
            Utilities.ElementConverterA(conv_buf, m_objStruct.Pump_Type, m_enumDataDirection, Temp)
            Utilities.ElementConverterA(conv_buf, m_objStruct.Additive, m_enumDataDirection, Temp)
        Catch ex As Exception
            ' The error is logged and not rethrown, so the caller is not told that the receive
            ' failed.
            Utilities.WriteErrorToFile("Water Dosing", "CopyData", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Sub

    Protected Overrides Sub CopyDataForTransmit()
        Dim Temp As Integer = 1
        ' There is no Try here, unlike the receive path, so a conversion failure propagates to the
        ' caller.
        Utilities.ElementConverterA(conv_buf, m_objStruct.DosingRate, m_enumDataDirection, Temp)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Dosing_Amount, m_enumDataDirection, Temp)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Pump_Type, m_enumDataDirection, Temp)
        Utilities.ElementConverterA(conv_buf, m_objStruct.Additive, m_enumDataDirection, Temp)
    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            ' Takes the first metadata row whose FieldName contains WaterDosing_Rate; if there is
            ' none, DR_Rate is Nothing, the indexer throws, and the Catch returns False.
            Dim DR_Rate As DataRow = MetadataTable.Select(String.Format("{0} like '%{1}%'", "FieldName", "WaterDosing_Rate")).FirstOrDefault()
            Dim ReadOnly_This_Row As String = DR_Rate("IsReadOnly").ToString()
            Dim RowIndexToUpdate As Integer = MetadataTable.Rows.IndexOf(DR_Rate)
            Dim strFirstNameOF_FieldName = DR_Rate("FieldName").ToString().Split(New Char() {"_"c})(0)
            Dim rowindexVissble As Integer
            Dim newdr As DataRow
            rowindexVissble = 2
            ' Pump type 0 makes the rate cell read-only and any other value makes it editable;
            ' both branches replace the row with a clone that has VisibleIndex 2.
            If m_objStruct.Pump_Type = 0 Then
                newdr = MetadataTable.NewRow()
                newdr.ItemArray = DR_Rate.ItemArray.Clone()
                newdr("IsReadOnly") = "TRUE"
                newdr("VisibleIndex") = rowindexVissble
                ' Inserting the clone before removing the original keeps its position; for
                ' example, if the original is at index 5, the clone takes index 5, the original
                ' moves to 6 and is then removed.
                MetadataTable.Rows.InsertAt(newdr, RowIndexToUpdate)
                MetadataTable.Rows.Remove(DR_Rate)
            Else
                newdr = MetadataTable.NewRow()
                newdr.ItemArray = DR_Rate.ItemArray.Clone()
                newdr("IsReadOnly") = "FALSE"
                newdr("VisibleIndex") = rowindexVissble
                MetadataTable.Rows.InsertAt(newdr, RowIndexToUpdate)
                MetadataTable.Rows.Remove(DR_Rate)
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("Water Dosing", "PrepareMDT", 0, 0, ex.Message) ' write exception to txt file
            Return False
        End Try
    End Function
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 4
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try
            ' Row mapping is 0 pump type, 1 additive, 2 rate, 3 amount, and UpdateStruct and
            ' CheckValidation use the same rows; the amount goes through WaterToView here and
            ' WaterToTransmit when read back.
            dg_table.AddData(m_objStruct.Pump_Type, 0, 1)
            dg_table.AddData(m_objStruct.Additive, 1, 1)
            dg_table.AddData(m_objStruct.DosingRate, 2, 1)
            dg_table.AddData(WaterToView(m_objStruct.Dosing_Amount), 3, 1)
            UpdateHelpArray(dg_table)
        Catch ex As Exception
            Utilities.WriteErrorToFile("Water Dosing", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            ' Cells are converted implicitly to Byte and Single, so a non-numeric value or one
            ' outside the Byte range throws and sets AbortTransmit.
            m_objStruct.Pump_Type = dg_table(0, 1)
            m_objStruct.Additive = dg_table(1, 1)
            m_objStruct.DosingRate = dg_table(2, 1)
            m_objStruct.Dosing_Amount = WaterToTransmit(dg_table(3, 1))
        Catch ex As Exception
            Utilities.WriteErrorToFile("Water Dosing", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString())
            ' Tells the caller not to transmit a partly updated structure.
            AbortTransmit = True
        End Try

    End Sub
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim lo As Object = 0
        Dim hi As Object = 0
        m_objCheckValidationResult.Reset(TableDataBeforeChange)
        Dim RetVal = CheckDefaultValidation(value)
        If RetVal <> CheckValidErrorCodes.NO_ERROR_CODE Then
            Return m_objCheckValidationResult
        End If

        ' Empty or non-numeric input first restores the cell from help_array, so the early returns
        ' below leave the previous value in place.
        If value.ToString() = "" Then
            m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = help_array(row_num, col_num)
        End If
        'check if all is number
        If Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then
            m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = help_array(row_num, col_num)
        End If

        Select Case row_num
            Case 0, 1
                ' Rows 0 and 1 have no range check; any numeric value that passes CheckMinus is
                ' accepted and stored.
                If value.ToString() = "" Or Not Utilities.CheckMinus(value) Or Not IsNumeric(value) Then
                    Return m_objCheckValidationResult
                End If

                m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = value
                help_array(row_num, col_num) = value
                Return m_objCheckValidationResult
            Case 2
                ' For example, a rate of 1.5 is accepted, while 2.5 fails CheckMinMaxValue, raises
                ' MIN_MAX_INVALID and restores the old value.
                lo = 0.3
                hi = 2
            Case 3
                lo = 0
                hi = 999
        End Select

        ' For a row_num outside 0 to 3, lo and hi both stay 0.
        If Not Utilities.CheckMinMaxValue(value, lo, hi) Then
            m_objCheckValidationResult.SetError(lo, hi, CheckValidErrorCodes.MIN_MAX_INVALID, "LangKey_CheckValidMsg")
            m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = help_array(row_num, col_num)
        Else
            m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = value
            help_array(row_num, col_num) = value
        End If

        Return m_objCheckValidationResult
    End Function



End Class
#End Region ' WATER DOSING
