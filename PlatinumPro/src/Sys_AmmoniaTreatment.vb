' Holds an ammonia treatment set point (below value, treatment code, fan id) and moves it between
' a byte buffer, a three-row grid and combo metadata. Codes 0 and 1 are the none and level
' entries, 2 exhaust fans and 3 tunnel fans; with no exhaust fans the tunnel entry is shown as 2,
' so grid reads subtract one from stored codes above 1 and write-backs add it. CheckValidation
' sets m_objSelectedFanId from a combo position, the UpdateStruct methods copy it into Fan, and
' CopyData copies Fan into it. InitializeTable must run first, since it creates the structure and
' fills both fan lists.
Imports DalnoMex

Public Class Sys_AmmoniaTreatment
    Inherits ConnectDeviceToDeviceTableBaseClass
    ''' <summary>
    ''' The fields are declared in the same order that CopyData converts them, and InitializeTable
    ''' takes the table size from an instance of this class.
    ''' </summary>
    Private Class AmmoniaTreatmentSetPoint
        ''' <summary>
        ''' Stored and shown without any shift; CheckValidation accepts any value that passes the
        ''' default check.
        ''' </summary>
        Public Treatment_Below As Byte
        ''' <summary>
        ''' This variable decides the Ammonia treatment that will operate with this equipment. 
        ''' </summary>
        Public Ammonia_Treatment As Byte
        ''' <summary>
        ''' This variable decides which fan will operate in Ammonia treatment. 
        ''' </summary>
        Public Fan As Integer
    End Class
    ''' <summary>
    ''' Replaced by a new zero-filled instance on each InitializeTable call, which discards earlier
    ''' values.
    ''' </summary>
    Private m_structAmmonia As AmmoniaTreatmentSetPoint
    ''' <summary>
    ''' The fan chosen in the grid: UpdateStruct writes its DeviceID to Fan, and the grid's device
    ''' row shows its position in the exhaust or tunnel list.
    ''' </summary>
    Private m_objSelectedFanId As DeviceID
    Private m_intAmmoniaTreatment As Integer
    ''' <summary>
    ''' Logical exhaust fan ids in combo order; a combo position indexes this list, and IndexOf maps
    ''' an id back to its position.
    ''' </summary>
    Private m_intComboListExFan As New List(Of Integer)
    ''' <summary>
    ''' Tunnel fan list
    ''' </summary>
    Private m_intComboListTunnelFan As New List(Of Integer)
    Private m_intConnectedExhaustFanNumber As New List(Of Integer)
    Private m_intConnectedTunnelFanNumber As New List(Of Integer)

    Public Sub New()
        MyBase.New()
        ' Command id for this table; Sys_AmmoniaTreatment_Ver2 replaces it after this constructor
        ' runs.
        m_intTableCommandID = 255
    End Sub

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_structAmmonia = New AmmoniaTreatmentSetPoint
        ' Both lists are cleared first so that a repeated initialisation cannot append duplicate
        ' ids, which would shift the combo positions.
        m_intComboListExFan.Clear()
        m_intComboListTunnelFan.Clear()
        m_intComboListExFan.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.LOGICAL_DEVICES, True))
        m_intComboListTunnelFan.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.LOGICAL_DEVICES, True))
        ' The size is taken from the new instance, so it covers the three fields that CopyData
        ' converts.
        m_intTotalTableDataSize = [sizeof](m_structAmmonia)
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' The buffer offset starts at 1, not 0, and the three fields are converted in declaration
        ' order, which fixes the layout.
        Dim lIndex As Integer = 1
        ElementConverterA(conv_buf, m_structAmmonia.Treatment_Below, data_direction, lIndex)
        ElementConverterA(conv_buf, m_structAmmonia.Ammonia_Treatment, data_direction, lIndex)
        ElementConverterA(conv_buf, m_structAmmonia.Fan, data_direction, lIndex)
        ' Runs in either direction: after a read the selection matches the buffer, and after a
        ' write it is given back the same id.
        m_objSelectedFanId.DeviceID = m_structAmmonia.Fan
    End Sub
    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 holds the field name and column 1 the value, for three rows: below value,
        ' treatment code and device position.
        m_intTableTotalColumns = 2
        m_intTableTotalRows = 3
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
        Dim index As Integer
        dg_table(0, 1) = m_structAmmonia.Treatment_Below
        ' With no exhaust fans the tunnel option sits at position 2, so a stored 3 is shown as 2.
        ' In that branch the device row gets the position in the tunnel fan list.
        If m_structAmmonia.Ammonia_Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.LOGICAL_DEVICES) = 0 Then
            dg_table(1, 1) = m_structAmmonia.Ammonia_Treatment - 1
            index = m_intComboListTunnelFan.IndexOf(m_objSelectedFanId.DeviceID)
        Else

            dg_table(1, 1) = m_structAmmonia.Ammonia_Treatment
            ' With exhaust fans present, codes pass through unchanged, and code 2 looks up the
            ' exhaust list.
            If m_structAmmonia.Ammonia_Treatment = 2 Then
                index = m_intComboListExFan.IndexOf(m_objSelectedFanId.DeviceID)
            End If
            If m_structAmmonia.Ammonia_Treatment = 3 Then
                index = m_intComboListTunnelFan.IndexOf(m_objSelectedFanId.DeviceID)
            End If
        End If
        ' index stays 0 for codes 0 and 1; IndexOf returns -1 when the selected id is not in the
        ' list it searches.
        dg_table(2, 1) = index
        ' Called after all three cells are written; CheckValidation restores rejected cells from
        ' help_array.
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Reads back the same cells that ConvertDataFromStructureToDataTable writes.
        m_structAmmonia.Treatment_Below = dg_table(0, 1)
        Dim temp As Byte = dg_table(1, 1)

        ' Reverses the display shift: with no exhaust fans a grid value of 2 is stored as 3, while
        ' 0 and 1 are kept as they are.
        If temp > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.LOGICAL_DEVICES) = 0 Then
            m_structAmmonia.Ammonia_Treatment = temp + 1
        Else
            m_structAmmonia.Ammonia_Treatment = temp
        End If
        ' Fan comes from the selection that CheckValidation made, not from the device row, which
        ' holds only a list position.
        m_structAmmonia.Fan = m_objSelectedFanId.DeviceID
    End Sub
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
        Dim index As Integer
        Dim dg_table_alias As datagridTable = dg_table
        ' Like ConvertDataFromStructureToDataTable, this method writes the treatment code with the
        ' display shift.
        If m_structAmmonia.Ammonia_Treatment = 2 Then
            index = m_intComboListExFan.IndexOf(m_objSelectedFanId.DeviceID)
        End If
        If m_structAmmonia.Ammonia_Treatment = 3 Then
            index = m_intComboListTunnelFan.IndexOf(m_objSelectedFanId.DeviceID)
        End If
        ' Each field gets its own row, with the name key in column 0 and the value in column 1;
        ' row_num goes through increase at each value cell.
        dg_table.AddRow()
        dg_table_alias(row_num, 0) = "SysPar_AmmoniaTreatment_BelowHeat"
        dg_table_alias(increase(row_num), 1) = m_structAmmonia.Treatment_Below
        dg_table.AddRow()
        dg_table_alias(row_num, 0) = "SysPar_AmmoniaTreatment_Treatment"
        If m_structAmmonia.Ammonia_Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.LOGICAL_DEVICES) = 0 Then
            dg_table_alias(increase(row_num), 1) = m_structAmmonia.Ammonia_Treatment - 1
        Else
            dg_table_alias(increase(row_num), 1) = m_structAmmonia.Ammonia_Treatment
        End If
        dg_table.AddRow()
        dg_table_alias(row_num, 0) = "SysPar_AmmoniaTreatment_TreatmentDeviceNum"
        ' The same list position that the grid's device row shows; it is 0 for codes 0 and 1.
        dg_table_alias(increase(row_num), 1) = index
    End Sub
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            ' Only codes 0 and 1, which use no fan, rebuild the secondary table with its single
            ' device-number row; for other codes it is left as it was.
            Select Case m_structAmmonia.Ammonia_Treatment
                Case 0, 1
                    CleanSecondaryMDTTable()
                    AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, "SysPar_Hum_TreatmentDeviceNum", "", "", False)
            End Select
            ' Exceptions are logged and turned into False, so callers learn of a failure only from
            ' the return value.
            Return True
        Catch ex As Exception
            WriteErrorToFile("LevelsOfVentilation", "PrepareSecondaryMDT", m_intControllerID, m_intTableCommandID, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            Return False
        End Try
    End Function
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            Dim dr As DataRow
            Dim ListOfValues As New System.Text.StringBuilder
            Dim ComboStrings As New System.Text.StringBuilder
            Dim intinUseExhaustFanDevides As Short
            Dim intINUseTunnalANAnDevides As Short
            Dim strLangKey As String
            ' Metadata row for the treatment combo; if it is missing, the later dr access throws
            ' and the method returns False.
            dr = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "SysPar_AmmoniaTreatment_Treatment")).FirstOrDefault()
            ComboStrings.AppendFormat("<ListOfValues>")
            ' ListOfValues collects label:code pairs for the codes the combo can send, and
            ' ComboStrings collects the matching label keys after a <ListOfValues> marker.
            ListOfValues.AppendFormat("{0}:{1};", "LangKey_NONE", 0)
            ListOfValues.AppendFormat("{0}:{1};", "LangKey_Level", 1)
            ComboStrings.AppendFormat("{0}:{1}", "LangKey_NONE", "LangKey_Level")
            intinUseExhaustFanDevides = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.LOGICAL_DEVICES)
            intINUseTunnalANAnDevides = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.LOGICAL_DEVICES)
            strLangKey = dr.Item("LangKey").ToString()
            ' Keeps only the text before the old <ListOfValues> marker, so repeated calls replace
            ' the list instead of stacking it; a key without the marker makes Substring throw.
            strLangKey = strLangKey.Substring(0, dr.Item("LangKey").IndexOf("<ListOfValues>"))
            ' Example: with both groups in use the list becomes
            ' "LangKey_NONE:0;LangKey_Level:1;Exh:2;Tun:3", with tunnel fans only it ends in
            ' "Tun:2", and with no fans it holds codes 0 and 1 only.
            If intinUseExhaustFanDevides > 0 Then
                ListOfValues.AppendFormat("{0}:{1};", "Exh", 2)
                ComboStrings.AppendFormat("{0}:{1}", "", "DeviceGroup_ExhaustFan")
                ' The tunnel code is 3 only when exhaust fans exist, which matches the shift that
                ' UpdateStruct reverses.
                If intINUseTunnalANAnDevides > 0 Then
                    ListOfValues.AppendFormat("{0}:{1};", "Tun", 3)
                    ComboStrings.AppendFormat("{0}:{1}", "", "DeviceGroup_TunnelFan")
                End If
            ElseIf intINUseTunnalANAnDevides > 0 Then
                ListOfValues.AppendFormat("{0}:{1};", "Tun", 2)
                ComboStrings.AppendFormat("{0}:{1}", "", "DeviceGroup_TunnelFan")
                ' In the tunnel-only case the device-number row's list is also rewritten:
                ' everything up to the first ';' is dropped and every '3' becomes '2'.
                Dim row1 As DataRow = MetadataTable.Select(String.Format("{0} = '{1}'", "FieldName", "SysPar_AmmoniaTreatment_TreatmentDeviceNum")).FirstOrDefault()
                Dim lisofValue As String = CStr(row1("ListOfValues"))
                Dim index1 As Integer = lisofValue.IndexOf(";")
                lisofValue = lisofValue.Substring(index1 + 1, (lisofValue.Length - index1) - 1)
                lisofValue = lisofValue.Replace("3", "2")
                row1("ListOfValues") = lisofValue
            End If
            ' Removes the trailing ';'; at least two pairs are always appended, so the builder is
            ' never empty here.
            ListOfValues.Remove(ListOfValues.Length - 1, 1)

            dr.Item("ListOfValues") = ListOfValues.ToString
            ' Both key columns get the same prefix plus combo keys, for example
            ' "...<ListOfValues>LangKey_NONE:LangKey_Level:DeviceGroup_TunnelFan" when only tunnel
            ' fans are in use.
            dr.Item("LangKey") = strLangKey & ComboStrings.ToString
            dr.Item("MobileLangKey") = strLangKey & ComboStrings.ToString
            Return True
        Catch ex As Exception
            WriteErrorToFile("Sys_Ammonia", "PrepareMDT", 0, 0, ex.ToString, 0, False, "", Nothing, Nothing, Nothing)
            Return False
        End Try
    End Function
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        ' Does the same conversion as UpdateStruct, but finds cells by field name instead of fixed
        ' row index.
        m_structAmmonia.Treatment_Below = GetValueFromGridByName(dg_table, "SysPar_AmmoniaTreatment_BelowHeat", 0, 0, Nothing)
        Dim temp As Byte = GetValueFromGridByName(dg_table, "SysPar_AmmoniaTreatment_Treatment", 0, 0, Nothing)
        If temp > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.LOGICAL_DEVICES) = 0 Then
            m_structAmmonia.Ammonia_Treatment = temp + 1
        Else
            m_structAmmonia.Ammonia_Treatment = temp
        End If
        ' Fan again comes from the selection that CheckValidation kept, not from the grid.
        m_structAmmonia.Fan = m_objSelectedFanId.DeviceID
    End Sub
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim minval As Object = 0
        Dim maxval As Object = 0
        Dim temp As String
        ' Works on a copy of the table before the change; each branch writes the accepted or
        ' restored value into this copy and returns it.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.CheckValid_OK
        m_objCheckValidationResult.ErrorMsg = ""
        ' A value that fails the default check is replaced with the cell's help_array value and
        ' returned at once.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.CheckValid_OK Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If


        ' The field name in column 0 is cut at the first '.', and the part before it chooses the
        ' branch.
        temp = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)).Split(".")(0)
        Select Case temp
            Case "SysPar_AmmoniaTreatment_BelowHeat"
                If help_array IsNot Nothing Then
                    help_array(row_num, col_num) = value
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                Return m_objCheckValidationResult

            Case "SysPar_AmmoniaTreatment_TreatmentDeviceNum"
                ' Reads the treatment code from the row above, so the treatment row must come
                ' directly before this one, as InsertDataToTableRows lays them out.
                Dim FanType As Object = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1).Item(1)
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                ' Example: value "1" under code 3 selects the second tunnel fan id; a shown 2 uses
                ' the exhaust list only when exhaust fans are connected.
                If CInt(FanType) = 2 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.LOGICAL_DEVICES) > 0 Then
                    m_objSelectedFanId.DeviceID = m_intComboListExFan(CInt(value))
                Else
                    m_objSelectedFanId.DeviceID = m_intComboListTunnelFan(CInt(value))
                End If
                Return m_objCheckValidationResult
            Case "SysPar_AmmoniaTreatment_Treatment"
                ' value is a String matched against numbers, so VB converts it; codes outside 0 to
                ' 3 leave the copy unchanged.
                Select Case value
                    Case 0, 1
                        If help_array IsNot Nothing Then
                            help_array(row_num, col_num) = value
                        End If
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                        ' These codes use no fan, so the selection is reset to the none id, which
                        ' UpdateStruct then stores in Fan.
                        m_objSelectedFanId.DeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID

                    Case 2
                        If help_array IsNot Nothing Then
                            help_array(row_num, col_num) = value
                        End If
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                        ' Choosing a fan treatment resets the device row below to position 0, so
                        ' the first fan of the matching list becomes the selection.
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num) = 0
                        ' A shown 2 is the tunnel entry when no exhaust fans are connected, so the
                        ' tunnel list is used in that case.
                        If m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.LOGICAL_DEVICES) > 0 Then
                            m_objSelectedFanId.DeviceID = m_intComboListExFan(CByte(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num)))
                        Else
                            m_objSelectedFanId.DeviceID = m_intComboListTunnelFan(CByte(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num)))
                        End If

                    Case 3
                        If help_array IsNot Nothing Then
                            help_array(row_num, col_num) = value
                        End If
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num) = 0
                        ' Code 3 is shown only while exhaust fans exist, and it always maps to the
                        ' tunnel list.
                        m_objSelectedFanId.DeviceID = m_intComboListTunnelFan(CByte(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num)))
                End Select
                Return m_objCheckValidationResult

            Case Else
                ' Any other row is range-checked against minval and maxval, both 0 here; a failure
                ' sets a fatal error and restores the help_array value.
                If CheckMinMaxValue(value, minval, maxval) Then
                    help_array(row_num, col_num) = value
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                Else
                    m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.CheckValid_FatalError
                    m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                End If
        End Select
        Return m_objCheckValidationResult

    End Function


End Class
