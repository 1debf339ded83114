' Manages the water-on-demand settings record, which holds a flush pressure and one output device
' ID. InitializeTable builds m_listWOD, a list of selectable device IDs. The grid stores a
' position in that list, while the record stores the device ID itself, so every conversion between
' grid and record goes through this list. PrepareMDT writes the matching combo text into the
' metadata in the same order. CheckValidation enforces the pressure range, and CopyData serializes
' the record only for table version 1.
Imports SolnoLio
Imports DalnoMex
Imports DevicesGroupsManager
Imports System.Text
Public Class Sys_WaterOnDemand

    Inherits cPlatinumProTable

    Private Structure Sys_WaterOnDemand_Struct
        Public FlushPressure As Single
        Public DeviceId As UInteger
    End Structure

    Private m_structSysWaterOnDemand As Sys_WaterOnDemand_Struct
    ''' <summary>
    ''' Index 0 is always NONE_DEVICE_ID, and the group's device IDs follow it. A grid value of n
    ''' therefore means m_listWOD(n).
    ''' </summary>
    Private m_listWOD As List(Of Integer)

    Sub New()
        MyBase.New()
        m_listWOD = New List(Of Integer)
        m_intTableCommandID = 239
        _ShowColumnsHeader = False
    End Sub


    Public Property Flush_Pressure As Single
        Get
            Return m_structSysWaterOnDemand.FlushPressure
        End Get
        Set(value As Single)
            m_structSysWaterOnDemand.FlushPressure = value
        End Set
    End Property

    Public Property Device_Id As UInteger
        Get
            Return m_structSysWaterOnDemand.DeviceId
        End Get
        Set(value As UInteger)
            m_structSysWaterOnDemand.DeviceId = value
        End Set
    End Property

    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_structSysWaterOnDemand = New Sys_WaterOnDemand_Struct
        m_listWOD.Clear()
        ' The group's device IDs are fetched first but added only if at least one device in the
        ' group is connected; otherwise the list holds just the NONE entry.
        Dim tmpWOD As List(Of Integer) = New List(Of Integer)(m_objDevicesGroupsManager.GroupDevicesIDs("WaterOnDemand", TypeOfIO.Output, True))
        m_listWOD.Add(m_objDevicesGroupsManager.NONE_DEVICE_ID)

        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.Output, DalnoMex.CARD_KIND.IBTS) Then
            For IndexTmp As Integer = 0 To tmpWOD.Count - 1 Step 1
                m_listWOD.Add(tmpWOD(IndexTmp))
            Next
        End If
    End Sub


    Public Overrides Sub CopyData(data_direction As DataDirection)
        ' Only version 1 has a known layout. For any other version nothing is copied, and the
        ' structure keeps its previous values.
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case Else
        End Select
    End Sub

   
    Public Sub CopyDataVer1(data_direction As DataDirection)
        Dim IndexPosition As Integer = 1
        Try
            ' FlushPressure is copied first and DeviceId second, starting at position 1. This
            ' order must match the controller record.
            Utilities.ElementConverterA(conv_buf, m_structSysWaterOnDemand.FlushPressure, data_direction, IndexPosition)
            Utilities.ElementConverterA(conv_buf, m_structSysWaterOnDemand.DeviceId, data_direction, IndexPosition)
        Catch ex As Exception
            ' Any conversion failure is rethrown with this fixed message in place of the original
            ' exception.
            Throw New System.Exception("In Sys_Water On Demand CopyData")
        End Try
    End Sub


    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalRows = 2
        m_intTableTotalColumns = 2
    End Sub


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As DalnoMex.Lang)
        ' The pressure is converted to view units and shown with two decimals.
        dg_table.Item(0, 1) = Format(Convert.ToSingle(PressureToView(m_structSysWaterOnDemand.FlushPressure)), "0.00")
        ' The stored ID becomes its position in m_listWOD. If the ID is not in the list, for
        ' example when no group device is connected, IndexOf yields -1.
        dg_table.Item(1, 1) = m_listWOD.IndexOf(CInt(m_structSysWaterOnDemand.DeviceId))
        UpdateHelpArray(dg_table)
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_structSysWaterOnDemand.FlushPressure = PressureToTransmit(dg_table.Item(0, 1))
        ' The device row is found by name rather than by position. Its value is used as an index
        ' into m_listWOD, and a value outside 0 to Count-1 throws.
        m_structSysWaterOnDemand.DeviceId = m_listWOD(CInt(dg_table.Item(Utilities.GetRowNumFromGridByName(dg_table, "SysPar_WaterOnDemand_DeviceId"), 1)))
    End Sub

    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        ' This does the same as UpdateStruct, but it also finds the pressure row by field name
        ' instead of assuming row 0.
        m_structSysWaterOnDemand.FlushPressure = PressureToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_WaterOnDemand_FlushPressure")))
        m_structSysWaterOnDemand.DeviceId = m_listWOD(CInt(dg_table.Item(Utilities.GetRowNumFromGridByName(dg_table, "SysPar_WaterOnDemand_DeviceId"), 1)))
    End Sub


    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        Try
            ' For other controller types, the combo text is rebuilt from m_listWOD. For these two
            ' types the metadata is left as it is.
            If m_enumPlatinumType <> ControllerTypes.PlatinumProAllInOne AndAlso _
               m_enumPlatinumType <> ControllerTypes.PlatinumProEC Then

                'Modify LangKey to build the list of water on demand devices

                Dim rows = MetadataTable.Select(String.Format("{0}='{1}'", "FieldName", "SysPar_WaterOnDemand_DeviceId")).FirstOrDefault()
                Dim TmpstrLangKey As String = rows("LangKey").ToString()

                ' Everything before the first "<ListOfValues>" is kept. If the marker is missing,
                ' or the field row is not found, the exception is logged and the method returns
                ' False.
                TmpstrLangKey = TmpstrLangKey.Substring(0, rows("LangKey").IndexOf("<ListOfValues>"))
                Dim sb As New StringBuilder()
                sb.AppendFormat("{0}{1}", "<ListOfValues>", "LangKey_NONE")

                ' Index 0 is skipped because it is covered by LangKey_NONE. With devices numbered
                ' 1 and 3, the list becomes
                ' "<ListOfValues>LangKey_NONE:PP_WaterOnDemand_1:PP_WaterOnDemand_3", so each
                ' combo position equals its m_listWOD index.
                For index As Integer = 1 To m_listWOD.Count - 1 Step 1
                    Dim tempItem As String = "PP_WaterOnDemand_"
                    Dim deviceid = m_listWOD(index)
                    tempItem = tempItem + m_objDevicesGroupsManager.DeviceNumber(deviceid).ToString()
                    sb.AppendFormat("{0}:{1}", "", tempItem)
                Next
                rows("LangKey") = TmpstrLangKey + sb.ToString()
                ' The mobile key gets the same list, so both views agree on the positions.
                rows("MobileLangKey") = TmpstrLangKey + sb.ToString()
            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("SysWOD", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Select Case dt_table.Rows(row_num)(0).ToString.Split(".")(0)
            Case "SysPar_WaterOnDemand_FlushPressure"
                m_objNumricMinMaxValue = GetFlushPressureBoundaries()
            Case "SysPar_WaterOnDemand_DeviceId"
                ' The device row's limits are 0 to m_listWOD.Count.
                m_objNumricMinMaxValue.MaxValue = m_listWOD.Count
        End Select
        Return m_objNumricMinMaxValue
    End Function

    Private Function GetFlushPressureBoundaries() As NumricMinMaxValueObject
        Dim retObject As New NumricMinMaxValueObject
        ' The pressure limits are 0 and 8000 in controller units, converted to view units and
        ' returned as two-decimal strings.
        retObject.MinValue = Format(Convert.ToSingle(PressureToView(0)), "0.00")
        retObject.MaxValue = Format(Convert.ToSingle(PressureToView(8000)), "0.00")
        Return retObject
    End Function
    Public Overrides Function CheckValidation(value As String, row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim Min As Single = 0
        Dim Max As Single = 0
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.RET_VALID_NO_ERROR
        m_objCheckValidationResult.ErrorMsg = ""
        Dim fieldName As String = m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0).ToString.Split(".")(0)

        'Do the basic Validation
        If Me.CheckDefaultValidation(value) <> CheckValidErrorCodes.RET_VALID_NO_ERROR Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Select Case fieldName
            Case "SysPar_WaterOnDemand_FlushPressure"
                Dim mmv As NumricMinMaxValueObject = GetFlushPressureBoundaries()
                Min = CSng(mmv.MinValue)
                Max = CSng(mmv.MaxValue)
            Case "SysPar_WaterOnDemand_DeviceId"
                ' A device selection is accepted without a range check. Unlike the pressure row,
                ' it does not update help_array.
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
                Return m_objCheckValidationResult
        End Select

  
        'check min max values
        If Utilities.CheckMinMaxValue(value, Min, Max) = True Then
            If help_array IsNot Nothing Then
                help_array(row_num, col_num) = value
            End If
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        Else
            ' An out-of-range pressure sets a hard error and restores the previous value, but only
            ' when help_array exists.
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.RET_VALID_VALUE_IN_CHECK_HARD
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            If help_array IsNot Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            End If
            Return m_objCheckValidationResult

        End If
        Return m_objCheckValidationResult

    End Function
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
        With dg_table
            .AddRow()
            .Item(row_num, 0) = "SysPar_WaterOnDemand_FlushPressure"
            .Item(Utilities.increase(row_num), 1) = Format(Convert.ToSingle(PressureToView(m_structSysWaterOnDemand.FlushPressure)), "0.00")
            .AddRow()
            .Item(row_num, 0) = "SysPar_WaterOnDemand_DeviceId"
            ' Unlike ConvertDataFromStructureToDataTable, this row shows the device number, not
            ' the position in m_listWOD.
            .Item(Utilities.increase(row_num), 1) = m_objDevicesGroupsManager.DeviceNumber(m_structSysWaterOnDemand.DeviceId)
        End With
    End Sub

End Class
