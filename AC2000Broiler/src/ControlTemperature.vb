Imports SolnoLio
Imports DalnoMex

Public Class ControlTemperature
    Inherits cAC2000Table

    Structure Temperature_Struct
        Dim day As UInt16
        Dim Vent As Single
        Dim Heat As Single
        Dim cool As Single
    End Structure

    ''' <summary>
    ''' There are ten records, one per grid row. m_intTableTotalRows must stay at 10 or less, or the
    ''' grid loops run past the array.
    ''' </summary>
    Dim temp(9) As Temperature_Struct
    Private m_dgt As datagridTable

    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 10
        m_strTableName = "Temperature"
        enable_send_to = True
    End Sub

    ''' <summary>
    ''' This method handle convert the byte array to struct and visa versa.
    ''' </summary>
    ''' <param name="data_direction">Indicate about the flow of convert. Struct to convert buffer or buffer to struct.</param>
    ''' <remarks></remarks>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        CopyDataVer1(data_direction)
    End Sub

    ''' <summary>
    ''' This method handle convert the byte array to struct and visa versa.
    ''' </summary>
    ''' <param name="data_direction">Indicate about the flow of convert. Struct to convert buffer or buffer to struct.</param>
    ''' <remarks></remarks>
    Private Sub CopyDataVer1(data_direction As DataDirection)
        Dim _step As Integer = 1

        ' Each record is day, Vent, Heat, cool in that order. The same sequence serves both
        ' directions, so reordering it changes the buffer layout.
        For cnt As Integer = 0 To temp.Length - 1
            Utilities.ElementConverter(conv_buf, temp(cnt).day, data_direction, _step, IsBigEndian)
            Utilities.ElementConverter(conv_buf, temp(cnt).Vent, data_direction, _step, IsBigEndian)
            Utilities.ElementConverter(conv_buf, temp(cnt).Heat, data_direction, _step, IsBigEndian)
            Utilities.ElementConverter(conv_buf, temp(cnt).cool, data_direction, _step, IsBigEndian)
        Next
    End Sub

    ''' <summary>
    ''' This method contain all specific code required to manipulate the table metadata. 
    ''' This is the last step before the table is visual updated.
    ''' </summary>
    ''' <param name="SelectedLanguage"></param>
    ''' <remarks></remarks>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Dim blnRet As Boolean
        m_listObjMTDPropertiesUpdate.Clear()
        Try
            ' Rows whose header text reads Tunnel get the Ac2_Temp_Col4 header instead, and the
            ' next entry does the same for the caption. Any exception makes the method return
            ' False.
            m_listObjMTDPropertiesUpdate.Add(New cTable.clsMDTUpdatePropertyCriteria(MDT_COLUMNS.HeaderText, "<HeaderText>Ac2_Temp_Col4;<CaptionText>;<GroupName>;<ListOfValue>;", m_dtMDTTable.Columns(MDT_COLUMNS.HeaderText).ColumnName & "='<HeaderText>Tunnel;<CaptionText>;<GroupName>;<ListOfValue>;'"))

            m_listObjMTDPropertiesUpdate.Add(New cTable.clsMDTUpdatePropertyCriteria(MDT_COLUMNS.Caption, "<HeaderText>Ac2_Temp_Col4;<CaptionText>;<GroupName>;<ListOfValue>;", m_dtMDTTable.Columns(MDT_COLUMNS.Caption).ColumnName & "='<HeaderText>Tunnel;<CaptionText>;<GroupName>;<ListOfValue>;'"))

            UpdateMetadataTableProperty()
            blnRet = True
        Catch ex As Exception
            blnRet = False
        End Try
        Return blnRet
    End Function

    ''' <summary>
    ''' This method handle the rows and cols number of the current table.
    ''' </summary>
    ''' <remarks></remarks>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 4
        m_intTableTotalRows = 10
    End Sub

    ''' <summary>
    ''' This method handle the conversion between the structure property to the suitable table.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <param name="SelectedLang">Represent the user language.</param>
    ''' <remarks></remarks>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        UpdateDataGridVer1(dg_table)
    End Sub

    ''' <summary>
    ''' This method handle the conversion between the structure property to the suitable table.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <remarks></remarks>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        For int As Integer = 0 To m_intTableTotalRows - 1
            dg_table(int, 0) = temp(int).day
            dg_table(int, 1) = temp(int).Vent
            dg_table(int, 2) = temp(int).Heat
            dg_table(int, 3) = temp(int).cool
        Next
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' This method handle the conversion of table values into structure fields.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <param name="AbortTransmit">Represent the abort communication flag.</param>
    ''' <remarks></remarks>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        UpdateStructVer1(dg_table)
    End Sub

    ''' <summary>
    ''' This method handle the conversion of table values into structure fields.
    ''' </summary>
    ''' <param name="dg_table">Represent the DataGridView.</param>
    ''' <remarks></remarks>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)
        Dim _shortDayVal As Short
        Dim _sngSumDaysterm As Single

        For int As Integer = 0 To m_intTableTotalRows - 1
            _shortDayVal = CUShort(dg_table(int, 0))
            _sngSumDaysterm = 0
            For int_terms As Short = 1 To 3
                _sngSumDaysterm += CSng(dg_table(int, int_terms))
            Next
            ' When columns 1 to 3 add up to zero, the row's day is stored as 0.
            If _sngSumDaysterm = 0 Then
                _shortDayVal = 0
            End If
            temp(int).day = _shortDayVal
            temp(int).Vent = dg_table(int, 1)
            temp(int).Heat = dg_table(int, 2)
            temp(int).cool = dg_table(int, 3)
        Next
    End Sub

    ''' <summary>
    ''' This method handle the value that is entered by the user in order to calculate and return the min, max value.
    ''' </summary>
    ''' <param name="row_num">Represent the row number.</param>
    ''' <param name="col_num">Represent the column number.</param>
    ''' <param name="dt_table">Represent the datatable.</param>
    ''' <returns>Min and max value.</returns>
    ''' <remarks></remarks>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Dim lowEqMinTemp As Object = 0
        Dim highEqMaxTemp As Object = 0
        Dim VentVal As Object = 0
        ' Row values are read only for the temperature columns. For the day column they stay 0 and
        ' are not used.
        If col_num > 0 Then
            lowEqMinTemp = dt_table.Rows(row_num).Item(1) 'Low_Eq_Min_Temp;
            highEqMaxTemp = dt_table.Rows(row_num).Item(2) 'High_Eq_Max_Temp;
            VentVal = dt_table.Rows(row_num).Item(3) 'Vent;
        End If
        Select Case col_num
            Case 0
                m_objNumricMinMaxValue.MinValue = 0
                ' The day limit depends on the table version: 500 for version 1, 360 for version 2
                ' and 299 for any other.
                Select Case Table_Version   'Controled by version as well (FW supports in this table different values per version)   #Temp
                    Case 1
                        m_objNumricMinMaxValue.MaxValue = 500
                    Case 2
                        m_objNumricMinMaxValue.MaxValue = 360
                    Case Else
                        m_objNumricMinMaxValue.MaxValue = 299
                End Select
            Case 1
                m_objNumricMinMaxValue.MinValue = 0
                m_objNumricMinMaxValue.MaxValue = 50
                ' With SensorTemperatureLimit at 0, the range shifts from 0..50 to -10..40.
                If SensorTemperatureLimit = 0 Then '3/2/2020 #62.1
                    m_objNumricMinMaxValue.MinValue = -10
                    m_objNumricMinMaxValue.MaxValue = 40
                End If

            Case 2
                m_objNumricMinMaxValue.MinValue = 0
                ' Column 2 is capped by the row's column 1 value, and column 3 starts from it. For
                ' example, with 25 in column 1, column 2 takes 0..25 and column 3 takes 25..50, or
                ' 25..40 when SensorTemperatureLimit is 0.
                m_objNumricMinMaxValue.MaxValue = lowEqMinTemp
            Case 3
                m_objNumricMinMaxValue.MinValue = lowEqMinTemp
                m_objNumricMinMaxValue.MaxValue = 50
                If SensorTemperatureLimit = 0 Then '3/2/2020 #62.1
                    m_objNumricMinMaxValue.MinValue = lowEqMinTemp
                    m_objNumricMinMaxValue.MaxValue = 40
                End If

        End Select
        Return m_objNumricMinMaxValue
    End Function

    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim lowEqMinTemp As Object = 0
        Dim highEqMaxTemp As Object = 0

        ' Edits go into a copy of the table before the change. The caller gets the proposed
        ' values, and TableDataBeforeChange stays as it was.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Valid
        m_objCheckValidationResult.ErrorMsg = ""
        ' Returns before any column is adjusted.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.Valid Then
            Return m_objCheckValidationResult
        End If

        Dim newLowEqMinTemp As Object = 0
        Dim newHighEqMaxTemp As Object = 0
        Dim newVent As Object = 0
        Select Case col_num
            Case 0
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0) = value 'Day 
            Case 1

                newLowEqMinTemp = value 'Low_Eq_Min_Temp;
                newHighEqMaxTemp = TableDataBeforeChange.Rows(row_num).Item(2) 'High_Eq_Max_Temp;
                newVent = TableDataBeforeChange.Rows(row_num).Item(3) 'Vent;
                ' Only one adjustment happens per edit. If column 2 is above the new value it is
                ' pulled down to it; otherwise, if column 3 is below the new value, it is raised
                ' to it. This keeps column 2 ≤ column 1 ≤ column 3.
                If newLowEqMinTemp < newHighEqMaxTemp Then
                    newHighEqMaxTemp = newLowEqMinTemp
                ElseIf newLowEqMinTemp > newVent Then
                    newVent = newLowEqMinTemp
                End If
                ' Only an edit in column 1 mirrors the adjusted values into help_array.
                help_array(row_num, 1) = newLowEqMinTemp
                help_array(row_num, 2) = newHighEqMaxTemp
                help_array(row_num, 3) = newVent
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = newLowEqMinTemp
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = newHighEqMaxTemp
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(3) = newVent
            ' Columns 2 and 3 are taken as entered, with no adjustment of the other columns.
            Case 2
                newLowEqMinTemp = TableDataBeforeChange.Rows(row_num).Item(1) 'Low_Eq_Min_Temp;
                newHighEqMaxTemp = value 'High_Eq_Max_Temp;
                newVent = TableDataBeforeChange.Rows(row_num).Item(3) 'Vent; 
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = newLowEqMinTemp
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = newHighEqMaxTemp
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(3) = newVent
            Case 3
                newLowEqMinTemp = TableDataBeforeChange.Rows(row_num).Item(1) 'Low_Eq_Min_Temp;
                newHighEqMaxTemp = TableDataBeforeChange.Rows(row_num).Item(2) 'High_Eq_Max_Temp;
                newVent = value 'Vent;  
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(1) = newLowEqMinTemp
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(2) = newHighEqMaxTemp
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(3) = newVent
        End Select
        Return m_objCheckValidationResult
    End Function


End Class
