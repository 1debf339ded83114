' Moves the CO2 parameter table (command 134) between the conversion buffer, an in-memory setpoint
' object and a two-column grid of named rows, for table versions 1 to 3. InitializeTable picks the
' setpoint class for the version, fills the exhaust and tunnel fan ID lists and sets the data
' size, and the other methods read what it sets up. CopyData moves fields between conv_buf and the
' setpoint, and the Convert and Insert methods write the setpoint into grid rows. CheckValidation
' keeps m_objSelectedFanId in step as the user edits, and UpdateStruct or
' UpdateStructFromDataTable writes grid values back. Treatment codes above 1 are shown one lower
' than stored whenever no exhaust fan is connected, which matches the option list PrepareMDT
' builds.
Imports DalnoMex

Public Class Sys_CO2
    Inherits ConnectDeviceToDeviceTableBaseClass

    ''' <summary>
    ''' Holds a CO2TreatmentSetPoint, CO2Treatment_ExtVer2 or CO2Treatment_ExtVer3 instance chosen
    ''' by Table_Version in InitializeTable; code for version 2 and up casts it to the derived class
    ''' to reach the extra fields.
    ''' </summary>
    Private m_structCO2 As CO2TreatmentSetPoint
    ''' <summary>
    ''' Fan chosen for treatment: loaded from Fan by CopyDataVer2/Ver3, changed by CheckValidation
    ''' as the treatment or device-number cells are edited, and written back into Fan by
    ''' UpdateStruct and UpdateStructFromDataTable.
    ''' </summary>
    Private m_objSelectedFanId As DeviceID
    Private m_intCO2Treatment As Integer
    ''' <summary>
    ''' Exhaust fan device IDs in combo order; when treatment code 2 selects exhaust fans, a
    ''' device-number combo index is a position in this list.
    ''' </summary>
    Private m_intComboListExFan As New List(Of Integer)
    ''' <summary>
    ''' Tunnel fan device IDs in combo order, indexed the same way for treatment code 3, or for code
    ''' 2 when no exhaust fan is connected.
    ''' </summary>
    Private m_intComboListTunnelFan As New List(Of Integer)
    Private m_intConnectedExhaustFanNumber As New List(Of Integer)
    Private m_intConnectedTunnelFanNumber As New List(Of Integer)

    ''' <summary>
    ''' Version 1 layout has only the below-heat treatment byte; each later class inherits the
    ''' previous one and adds fields, so Treatment_Below is reachable without a cast.
    ''' </summary>
    Private Class CO2TreatmentSetPoint
        Public Treatment_Below As Byte
    End Class
    ''' <summary>
    ''' Version 2 adds the treatment code (stored 0 none, 1 ventilation level, 2 exhaust fan, 3
    ''' tunnel fan, going by the option list PrepareMDT builds) and the selected fan's device ID.
    ''' </summary>
    Private Class CO2Treatment_ExtVer2
        Inherits CO2TreatmentSetPoint
        Public CO2_Treatment As Byte
        Public Fan As Integer
    End Class
    ''' <summary>
    ''' Version 3 adds heater values; they reach the grid only for the five precision controller
    ''' types, and the two Single fields pass through DiffToView and DiffToTransmit.
    ''' </summary>
    Private Class CO2Treatment_ExtVer3
        Inherits CO2Treatment_ExtVer2
        Public diff_for_heat As Single
        Public outside_temp_by_heater As Single
        Public by_heater As Byte
    End Class

    ''' <summary>
    ''' Sets the command ID and table name that identify this table, and hides the column headers.
    ''' </summary>
    Public Sub New()
        m_intTableCommandID = 134
        m_strTableName = "Sys_Param_CO2"
        _ShowColumnsHeader = False
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        ' Runs before the version checks below, which read Table_Version.
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        If (MyBase.Table_Version = 1) Then
            m_structCO2 = New CO2TreatmentSetPoint
        ElseIf (MyBase.Table_Version = 2) Then
            m_structCO2 = New CO2Treatment_ExtVer2
            ' Lists are emptied before the AddRange calls below, so reinitialising a version 2 or
            ' 3 table does not duplicate IDs.
            m_intComboListExFan.Clear()
            m_intComboListTunnelFan.Clear()
        ElseIf (MyBase.Table_Version = 3) Then
            m_structCO2 = New CO2Treatment_ExtVer3
            m_intComboListExFan.Clear()
            m_intComboListTunnelFan.Clear()
        End If
        ' Only output devices are listed; list order fixes the combo index used by the
        ' device-number row, so index 0 is the first ID returned.
        m_intComboListExFan.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("ExhaustFan", TypeOfIO.Output, True))
        m_intComboListTunnelFan.AddRange(m_objDevicesGroupsManager.GroupDevicesIDs("TunnelFan", TypeOfIO.Output, True))
        ' Size is taken from the instance just created, so it follows the field set of the current
        ' version.
        m_intTotalTableDataSize = Utilities.sizeof(m_structCO2)

    End Sub

    ''' <summary>
    ''' Versions outside 1 to 3 copy nothing.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        If MyBase.Table_Version = 1 Then
            CopyDataVer1(data_direction)
        ElseIf MyBase.Table_Version = 2 Then
            CopyDataVer2(data_direction)
        ElseIf MyBase.Table_Version = 3 Then
            CopyDataVer3(data_direction)
        End If
    End Sub
    ''' <summary>
    ''' Treatment_Below, one byte, is the whole version 1 payload.
    ''' </summary>
    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim len As Integer = 1
        Utilities.ElementConverterA(conv_buf, m_structCO2.Treatment_Below, data_direction, len)
    End Sub
    Public Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim len As Integer = 1
        ' Buffer order for version 2 is Treatment_Below, CO2_Treatment, then Fan; the call order
        ' sets the buffer layout, so reordering these lines changes what is exchanged.
        Utilities.ElementConverterA(conv_buf, m_structCO2.Treatment_Below, data_direction, len) ' byte
        Utilities.ElementConverterA(conv_buf, CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment, data_direction, len) ' byte
        Utilities.ElementConverterA(conv_buf, CType(m_structCO2, CO2Treatment_ExtVer2).Fan, data_direction, len) ' int
        ' Runs in both directions, so after a read the selected fan matches the stored Fan, and
        ' after a write it is unchanged.
        m_objSelectedFanId.DeviceID = CType(m_structCO2, CO2Treatment_ExtVer2).Fan
    End Sub
    Public Sub CopyDataVer3(ByVal data_direction As DataDirection)
        Dim len As Integer = 1
        ' Version 3 buffer order differs from version 2 and from the field declarations: the two
        ' Single heater values come first, then the three bytes, then Fan.
        Utilities.ElementConverterA(conv_buf, CType(m_structCO2, CO2Treatment_ExtVer3).diff_for_heat, data_direction, len)   ' Single
        Utilities.ElementConverterA(conv_buf, CType(m_structCO2, CO2Treatment_ExtVer3).outside_temp_by_heater, data_direction, len) ' Single
        Utilities.ElementConverterA(conv_buf, m_structCO2.Treatment_Below, data_direction, len) ' byte
        Utilities.ElementConverterA(conv_buf, CType(m_structCO2, CO2Treatment_ExtVer3).CO2_Treatment, data_direction, len) ' byte
        Utilities.ElementConverterA(conv_buf, CType(m_structCO2, CO2Treatment_ExtVer3).by_heater, data_direction, len) ' byte
        Utilities.ElementConverterA(conv_buf, CType(m_structCO2, CO2Treatment_ExtVer3).Fan, data_direction, len) ' int
        m_objSelectedFanId.DeviceID = CType(m_structCO2, CO2Treatment_ExtVer3).Fan
    End Sub
    ''' <summary>
    ''' Row counts must match the rows InsertDataToTableRows adds: 1 for version 1, 3 for version 2,
    ''' and for version 3 either 6 on precision controller types or 3 otherwise.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If (MyBase.Table_Version = 1) Then
            m_intTableTotalRows = 1
        ElseIf (MyBase.Table_Version = 2) Then
            m_intTableTotalRows = 3
        ElseIf (MyBase.Table_Version = 3) Then
            Select Case m_enumPlatinumType
                Case ControllerType.PLATINUM_PLUS_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_BREEDER_PRECISION, ControllerType.PLATINUM_PLUS_AC2000_3G_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION
                    m_intTableTotalRows = 6
                Case Else
                    m_intTableTotalRows = 3
            End Select
        End If
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Dim i As Int32
        Select Case MyBase.Table_Version
            Case 1
                ' Rows are addressed by fixed position here: 0 below-heat, 1 treatment, 2 fan
                ' index, 3 to 5 heater values.
                dg_table.item(0, 1) = CObj(m_structCO2.Treatment_Below)
            Case 2
                dg_table.item(0, 1) = CObj(m_structCO2.Treatment_Below)
                ' With no exhaust fan the option list has no exhaust entry and tunnel takes value
                ' 2, so a stored code above 1 is shown one lower: stored 3 displays as 2.
                If CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output) = 0 Then
                    dg_table.item(1, 1) = CObj(CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment - 1)
                Else
                    dg_table.item(1, 1) = CObj(CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment)
                End If
                ' i stays 0 for codes 0 and 1; for 2 or 3 it is the selected fan's position in the
                ' matching list, or -1 if that ID is not in it.
                If CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 2 Then i = m_intComboListExFan.IndexOf(m_objSelectedFanId.DeviceID)
                If CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 3 Then i = m_intComboListTunnelFan.IndexOf(m_objSelectedFanId.DeviceID)
                dg_table.item(2, 1) = CObj(i)
            Case 3
                dg_table.item(0, 1) = CObj(m_structCO2.Treatment_Below)
                If CType(m_structCO2, CO2Treatment_ExtVer3).CO2_Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output) = 0 Then
                    dg_table.item(1, 1) = CObj(CType(m_structCO2, CO2Treatment_ExtVer3).CO2_Treatment - 1)
                Else
                    dg_table.item(1, 1) = CObj(CType(m_structCO2, CO2Treatment_ExtVer3).CO2_Treatment)
                End If
                If CType(m_structCO2, CO2Treatment_ExtVer3).CO2_Treatment = 2 Then i = m_intComboListExFan.IndexOf(m_objSelectedFanId.DeviceID)
                If CType(m_structCO2, CO2Treatment_ExtVer3).CO2_Treatment = 3 Then i = m_intComboListTunnelFan.IndexOf(m_objSelectedFanId.DeviceID)
                dg_table.item(2, 1) = CObj(i)

                Select Case m_enumPlatinumType
                    Case ControllerType.PLATINUM_PLUS_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_BREEDER_PRECISION, ControllerType.PLATINUM_PLUS_AC2000_3G_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION
                        dg_table.item(3, 1) = CObj(CType(m_structCO2, CO2Treatment_ExtVer3).by_heater)
                        ' Stored heater values are turned into display form with DiffToView;
                        ' UpdateStruct reverses this with DiffToTransmit.
                        dg_table.item(4, 1) = CObj(DiffToView(CType(m_structCO2, CO2Treatment_ExtVer3).outside_temp_by_heater))
                        dg_table.item(5, 1) = CObj(DiffToView(CType(m_structCO2, CO2Treatment_ExtVer3).diff_for_heat))

                End Select
        End Select
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' Reads back by fixed row position, the inverse of ConvertDataFromStructureToDataTable.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Dim u As Byte
        m_structCO2.Treatment_Below = CByte(dg_table.item(0, 1))
        If MyBase.Table_Version >= 2 Then
            u = CByte(dg_table.item(1, 1))
            ' Reverse of the display shift: with no exhaust fan, shown 2 (tunnel) is stored as 3,
            ' while 0 and 1 pass through unchanged.
            If u > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output) = 0 Then
                CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = CByte(u + 1)
            Else
                CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = u
            End If

            ' Fan is not read from the grid; it comes from m_objSelectedFanId, which
            ' CheckValidation set when the user picked a treatment or device.
            CType(m_structCO2, CO2Treatment_ExtVer2).Fan = m_objSelectedFanId.DeviceID
        End If

        If MyBase.Table_Version >= 3 Then
            Select Case m_enumPlatinumType
                Case ControllerType.PLATINUM_PLUS_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_BREEDER_PRECISION, ControllerType.PLATINUM_PLUS_AC2000_3G_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION
                    CType(m_structCO2, CO2Treatment_ExtVer3).by_heater = CByte(dg_table.item(3, 1))
                    CType(m_structCO2, CO2Treatment_ExtVer3).outside_temp_by_heater = DiffToTransmit(CSng(dg_table.item(4, 1)))
                    CType(m_structCO2, CO2Treatment_ExtVer3).diff_for_heat = DiffToTransmit(CSng(dg_table.item(5, 1)))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Appends one row per field, with its field-name key in column 0 and its value in column 1;
    ''' PrepareMDT, CheckValidation and UpdateStructFromDataTable find rows by these keys.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)
        Dim i As Int32
        With dg_table

            .AddRow()
            .item(row_num, 0) = "SysPar_CO2_BelowHeat"
            .item(Utilities.increase(row_num), 1) = CObj(m_structCO2.Treatment_Below)
            If MyBase.Table_Version >= 2 Then
                ' Device index is worked out from the stored code, not the shifted display code,
                ' before the rows are added.
                If CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 2 Then i = m_intComboListExFan.IndexOf(m_objSelectedFanId.DeviceID)
                If CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = 3 Then i = m_intComboListTunnelFan.IndexOf(m_objSelectedFanId.DeviceID)
                ' Device-number row directly follows the treatment row; CheckValidation relies on
                ' this order, reading row_num - 1 and writing row_num + 1.
                dg_table.AddRow()
                .item(row_num, 0) = "SysPar_CO2_Treatment"
                If CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output) = 0 Then
                    .item(Utilities.increase(row_num), 1) = CObj(CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment - 1)
                Else
                    .item(Utilities.increase(row_num), 1) = CObj(CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment)
                End If
                dg_table.AddRow()
                .item(row_num, 0) = "SysPar_CO2_TreatmentDeviceNum"
                .item(Utilities.increase(row_num), 1) = CObj(i)
            End If
            If MyBase.Table_Version >= 3 Then
                Select Case m_enumPlatinumType
                    Case ControllerType.PLATINUM_PLUS_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_BREEDER_PRECISION, ControllerType.PLATINUM_PLUS_AC2000_3G_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION
                        dg_table.AddRow()
                        .item(row_num, 0) = "SysPar_CO2_TreatmentByHeater"
                        .item(Utilities.increase(row_num), 1) = CObj(CType(m_structCO2, CO2Treatment_ExtVer3).by_heater)
                        dg_table.AddRow()
                        .item(row_num, 0) = "SysPar_CO2_OutsideTemp"
                        .item(Utilities.increase(row_num), 1) = CObj(DiffToView(CType(m_structCO2, CO2Treatment_ExtVer3).outside_temp_by_heater))
                        dg_table.AddRow()
                        .item(row_num, 0) = "SysPar_CO2_DiffToStop"
                        .item(Utilities.increase(row_num), 1) = CObj(DiffToView(CType(m_structCO2, CO2Treatment_ExtVer3).diff_for_heat))
                End Select
            End If

        End With
    End Sub

    ''' <summary>
    ''' For treatment 0 or 1 no fan applies, so the secondary table is emptied and given a single
    ''' device-number row; codes 2 and 3 leave it as it is.
    ''' </summary>
    Public Overrides Function PrepareSecondaryMDT() As Boolean
        Try
            ' The cast needs a version 2 or 3 structure; any exception is logged and reported as
            ' False.
            Select Case CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment
                Case 0, 1
                    Me.CleanSecondaryMDTTable()
                    Me.AddRowToSecondaryMDTTable(0, 0, String.Empty, String.Empty, String.Empty, "SysPar_Hum_TreatmentDeviceNum", "", "", False)
            End Select
            Return True

        Catch ex As Exception
            Utilities.WriteErrorToFile("LevelsOfVentilation", "PrepareSecondaryMDT", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
            Return False
        End Try
    End Function

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            ' Version 1 structures carry no treatment or heater fields, so those metadata rows are
            ' removed.
            If MyBase.Table_Version < 2 Then
                RemoveRowMDTByFieldName("SysPar_CO2_Treatment")
                RemoveRowMDTByFieldName("SysPar_CO2_TreatmentByHeater")
                RemoveRowMDTByFieldName("SysPar_CO2_DiffToStop")
                RemoveRowMDTByFieldName("SysPar_CO2_OutsideTemp")
            Else
                ' Rebuilds the treatment combo from the fans connected now: values go into
                ' ListOfValues as key:value pairs split by ';', and the matching language keys are
                ' appended after a <ListOfValues> marker in LangKey.
                Dim cond As String = String.Format("{0} = '{1}'", "FieldName", "SysPar_CO2_Treatment")
                Dim row_metadata As DataRow = MetadataTable.Select(cond).FirstOrDefault
                Dim MetadataListOfValues As New Text.StringBuilder
                Dim MetadataLangValuesKey As New Text.StringBuilder
                MetadataLangValuesKey.AppendFormat("<ListOfValues>")
                MetadataListOfValues.AppendFormat("{0}:{1};", "LangKey_NONE", 0) 'none
                MetadataListOfValues.AppendFormat("{0}:{1};", "LangKey_Level", 1) 'ventilation level
                MetadataLangValuesKey.AppendFormat("{0}:{1}", "LangKey_NONE", "LangKey_Level")
                Dim NumberOfExhaustFan As Int16 = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output)
                Dim NumberOfTunnelFan As Int16 = m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("TunnelFan", TypeOfIO.Output)
                Dim strLangKey As String = row_metadata("LangKey").ToString
                ' Keeps the LangKey text before the existing <ListOfValues> marker, so the rebuilt
                ' list replaces the old one; if the marker is missing, IndexOf gives -1, Substring
                ' throws and the method returns False.
                strLangKey = strLangKey.Substring(0, row_metadata("LangKey").IndexOf("<ListOfValues>"))
                ' Example: with exhaust and tunnel fans the list becomes
                ' LangKey_NONE:0;LangKey_Level:1;Exh:2;Tun:3, and with only tunnel fans it ends
                ' Tun:2, which is why the other methods shift codes above 1 when no exhaust fan is
                ' connected.
                If NumberOfExhaustFan > 0 Then
                    MetadataListOfValues.AppendFormat("{0}:{1};", "Exh", 2) 'exhaust fan
                    ' The empty first argument makes this append :DeviceGroup_ExhaustFan,
                    ' extending the colon-separated key list.
                    MetadataLangValuesKey.AppendFormat("{0}:{1}", "", "DeviceGroup_ExhaustFan")

                    If NumberOfTunnelFan > 0 Then
                        MetadataListOfValues.AppendFormat("{0}:{1};", "Tun", 3)  'tunnel fan
                        MetadataLangValuesKey.AppendFormat("{0}:{1}", "", "DeviceGroup_TunnelFan")
                    End If
                Else
                    If NumberOfTunnelFan > 0 Then
                        MetadataListOfValues.AppendFormat("{0}:{1};", "Tun", 2)  'tunnel fan
                        MetadataLangValuesKey.AppendFormat("{0}:{1}", "", "DeviceGroup_TunnelFan")

                        Dim cond1 As String = String.Format("{0} = '{1}'", "FieldName", "SysPar_CO2_TreatmentDeviceNum")

                        Dim row_metadata1 As DataRow = MetadataTable.Select(cond1).FirstOrDefault
                        ' With tunnel as the only fan option, the device-number list is rewritten
                        ' too: the text up to and including the first ';' is dropped, and every
                        ' '3' character in the rest becomes '2'.
                        Dim MetaListVal As String = CType(row_metadata1.Item("ListOfValues"), String)
                        Dim index As Int32 = MetaListVal.IndexOf(";")

                        MetaListVal = MetaListVal.Substring(index + 1, MetaListVal.Length - index - 1)
                        MetaListVal = MetaListVal.Replace("3", "2")
                        ' The change is written into MetadataTable itself, so it stays in place
                        ' after this call.
                        row_metadata1.Item("ListOfValues") = MetaListVal

                    End If
                End If

                ' Drops the trailing ';' left by the last AppendFormat; the two fixed entries are
                ' always present, so the builder is never empty here.
                MetadataListOfValues = MetadataListOfValues.Remove(MetadataListOfValues.Length - 1, 1)

                row_metadata.Item("ListOfValues") = MetadataListOfValues.ToString
                row_metadata.Item("LangKey") = strLangKey & MetadataLangValuesKey.ToString
                ' The mobile key gets the same text as LangKey.
                row_metadata.Item("MobileLangKey") = strLangKey & MetadataLangValuesKey.ToString
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("Sys_CO2", "PrepareMDT", 0, 0, ex.ToString)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same mapping as UpdateStruct, but rows are found by field name instead of fixed position.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        m_structCO2.Treatment_Below = CByte((Utilities.GetValueFromGridByName(dg_table, "SysPar_CO2_BelowHeat")))
        ' The treatment value is read before the version check, but it is used only for version 2
        ' and up.
        Dim TempVal As Byte = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_CO2_Treatment"))
        Dim ComboIndex As Byte = Utilities.GetValueFromGridByName(dg_table, "SysPar_CO2_Treatment")

        If MyBase.Table_Version >= 2 Then
            If TempVal > 1 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output) = 0 Then
                CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = CByte(TempVal + 1)
            Else
                CType(m_structCO2, CO2Treatment_ExtVer2).CO2_Treatment = TempVal
            End If
            CType(m_structCO2, CO2Treatment_ExtVer2).Fan = m_objSelectedFanId.DeviceID
        End If
        If MyBase.Table_Version >= 3 Then
            Select Case m_enumPlatinumType
                Case ControllerType.PLATINUM_PLUS_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_BREEDER_PRECISION, ControllerType.PLATINUM_PLUS_AC2000_3G_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BROILER_PRECISION, ControllerType.PLATINUM_PLUS_PRO_BREEDER_PRECISION
                    CType(m_structCO2, CO2Treatment_ExtVer3).by_heater = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_CO2_TreatmentByHeater"))
                    CType(m_structCO2, CO2Treatment_ExtVer3).outside_temp_by_heater = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CO2_OutsideTemp"), Single))
                    CType(m_structCO2, CO2Treatment_ExtVer3).diff_for_heat = DiffToTransmit(CType(Utilities.GetValueFromGridByName(dg_table, "SysPar_CO2_DiffToStop"), Single))
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Only the outside-temperature and difference rows get a range, DiffToView(-55) to
    ''' DiffToView(55); every other field gets 0 for both bounds.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Int32, ByVal col_num As Int32, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        Dim minvalue As Object = 0
        Dim maxvalue As Object = 0
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        m_objCheckValidationResult.CheckValidationChanges = dt_table.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""
        ' Column 0 may hold a dotted name, and only the part before the first '.' is matched.
        Dim field_name As String = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)).Split("."c)(0)
        Select Case field_name
            Case "SysPar_CO2_OutsideTemp", "SysPar_CO2_DiffToStop"
                m_objNumricMinMaxValue.MaxValue = DiffToView(55)
                m_objNumricMinMaxValue.MinValue = DiffToView(-55)
        End Select
        Return m_objNumricMinMaxValue
    End Function
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Int32, ByVal col_num As Int32, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim min_value As Object = 0
        Dim max_value As Object = 0
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""
        Dim my_err As CheckValidErrorCodes
        ' On a default validation error, the cell is reset to its help_array value and the result
        ' is returned without further checks.
        my_err = MyBase.CheckDefaultValidation(value)
        If my_err <> CheckValidErrorCodes.NO_ERROR Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Dim field_name As String = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)).Split("."c)(0)
        Select Case field_name
            Case "SysPar_CO2_BelowHeat", "SysPar_CO2_TreatmentByHeater", "SysPar_CO2_OutsideTemp", "SysPar_CO2_DiffToStop"
                ' These fields are accepted as typed once default validation passes, and
                ' help_array keeps the new value for later restores.
                If help_array IsNot Nothing Then help_array(row_num, col_num) = value
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CObj(value)
                Return m_objCheckValidationResult

            Case "SysPar_CO2_TreatmentDeviceNum"
                ' Row above the device number holds the treatment code, which decides which fan
                ' list the index is read from: 2 reads the exhaust list when an exhaust fan is
                ' connected, anything else reads the tunnel list.
                Dim TempValueObj As Object = CObj(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num - 1).Item(1))

                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CObj(value)
                If TempValueObj = 2 AndAlso m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output) > 0 Then
                    ' value is the combo index from the device-number cell and picks the device ID
                    ' at that position.
                    m_objSelectedFanId.DeviceID = m_intComboListExFan.Item(value)
                Else
                    m_objSelectedFanId.DeviceID = m_intComboListTunnelFan.Item(value)
                End If
                Return m_objCheckValidationResult

            ' The ammonia and humidity treatment keys are handled the same way; value is the
            ' display code, not the stored one.
            Case "SysPar_CO2_Treatment", "SysPar_AmmoniaTreatment_Treatment", "SysPar_Hum_Treatment"
                Select Case value
                    ' Codes 0 and 1 use no fan, so the selection is set to the manager's
                    ' NONE_DEVICE_ID.
                    Case CStr(0), CStr(1)
                        If help_array IsNot Nothing Then help_array(row_num, col_num) = value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CObj(value)
                        m_objSelectedFanId.DeviceID = m_objDevicesGroupsManager.NONE_DEVICE_ID
                    Case CStr(2)
                        If help_array IsNot Nothing Then help_array(row_num, col_num) = value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CObj(value)
                        ' Choosing a fan treatment resets the device-number row below to index 0,
                        ' selecting the first fan of the list; display 2 means the tunnel list
                        ' when no exhaust fan is connected, matching PrepareMDT's option list.
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num) = CObj(0)
                        m_objSelectedFanId.DeviceID = If(m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("ExhaustFan", TypeOfIO.Output) = 0, m_intComboListTunnelFan, m_intComboListExFan).Item(CByte(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num)))
                    Case CStr(3)
                        If help_array IsNot Nothing Then help_array(row_num, col_num) = value
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CObj(value)
                        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num) = CObj(0)
                        ' PrepareMDT offers display 3 only when both groups are connected, and
                        ' this case always reads the tunnel list.
                        m_objSelectedFanId.DeviceID = m_intComboListTunnelFan.Item(CByte(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1).Item(col_num)))
                End Select
                ' Values other than 0 to 3 leave the copied table unchanged.
                Return m_objCheckValidationResult

            Case Else
                ' min_value and max_value stay 0, so these are the bounds passed for any other
                ' field.
                If Not Utilities.CheckMinMaxValue(CObj(value), min_value, max_value) Then
                    m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.Value_Out_Of_Range
                    m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                Else
                    help_array(row_num, col_num) = value
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = CObj(value)
                End If
                Return m_objCheckValidationResult

        End Select
    End Function

End Class
