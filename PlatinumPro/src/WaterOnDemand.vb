' Keeps a fixed table of 50 water-on-demand rows that is read from and written to the controller,
' shown in a grid, and edited back. The table version picks the row class: version 1 rows hold
' valve, day, from-time and to-time, and later rows hold day, from-time, one active value per
' water-on-demand device and an optional pressure. CopyData fills or sends the row lists through
' conv_buf. ConvertDataFromStructureToDataTable and UpdateStruct move rows to and from the grid.
' Whether a WOD C131 device is connected decides if a pressure field exists, and the transfer,
' column count, metadata and validation must all agree on this.
Imports DalnoMex
Imports SolnoLio

Partial Public Class WaterOnDemand : Inherits cPlatinumProTable
  ''' <summary>
  ''' Holds the current row during copy, display and update, typed Object so the same late-bound
  ''' code works on either row class.
  ''' </summary>
  Protected m_structWaterOnDemand As Object

#Region "Class Specific Structures"
  Public Class WaterOnDemand_Struct
    Public Valve As Int16
    Public Day As Int16
    Public FromTime As Int16
    Public ToTime As Int16
  End Class

  ''' <summary>
  ''' Inherits Valve and ToTime, but the version 2 transfer and grid code never touch them.
  ''' </summary>
  Public Class WaterOnDemand_Struct_Ver2
    Inherits WaterOnDemand_Struct
    Public Active As List(Of Int16)
    Public Pressure As Single

    Public Sub New()
      Active = New List(Of Int16)()
    End Sub
  End Class

  Const ARRAY_SIZE As Int16 = 50

  ''' <summary>
  ''' Version 1 rows, filled by CopyDataVer1 when reading from the controller and edited in place by
  ''' UpdateStructVer1.
  ''' </summary>
  Dim m_listStructWaterOnDemand As New List(Of WaterOnDemand_Struct)


  ''' <summary>
  ''' Version 2 and later rows, kept the same way by CopyDataVer2 and UpdateStructVer3.
  ''' </summary>
  Dim m_listStructWaterOnDemandVer2 As New List(Of WaterOnDemand_Struct_Ver2)

  ''' <summary>
  ''' Device ID to display label. Its count sets how many active values CopyDataVer2 moves per row,
  ''' so it stays empty when no C131_WOD device is connected.
  ''' </summary>
  Dim m_listWOD As New Dictionary(Of Int32, String)

#End Region

  Sub New()
    ' Table command ID, also written to the error log by PrepareMDT and UpdateStructVer3.
    m_intTableCommandID = 165
    _ShowColumnsHeader = True
    enable_send_to = True
    m_boolReadTableSizeFromController = True
  End Sub

  ''' <summary>
  ''' Returns a message key only when neither the C131_WOD group nor the WOD C131 group has a
  ''' connected device, and an empty string otherwise.
  ''' </summary>
  Public Overrides Function TableMenuCanBeDisplay() As String
    If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.Physical, CARD_KIND.C131_WOD) = False AndAlso _
        m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Physical, CARD_KIND.C131) = False Then
      Return "PP_Message_WaterOnDemand"
    Else
      Return String.Empty
    End If
  End Function

  Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
    MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

    ' Version 1 needs no device list. Later versions rebuild m_listWOD each time, so a changed
    ' device set changes the row layout.
    Select Case Me.Table_Version
      Case 1
        m_structWaterOnDemand = New WaterOnDemand_Struct
      Case Else
        m_structWaterOnDemand = New WaterOnDemand_Struct_Ver2
        m_listWOD.Clear()
        Dim groupDevIDs As New List(Of Int32)(m_objDevicesGroupsManager.GroupDevicesIDs("WaterOnDemand", TypeOfIO.Physical, True))
        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.Physical, CARD_KIND.C131_WOD) Then
          For i = 0 To groupDevIDs.Count - 1
            ' Dictionary.Add throws on a repeated device ID. Each label is the group display name
            ' plus the device number.
            m_listWOD.Add(groupDevIDs(i), m_objDevicesGroupsManager.GroupNameForDisplay("WaterOnDemand", CARD_KIND.C131_WOD) & " " & m_objDevicesGroupsManager.DeviceNumber(groupDevIDs(i)))
          Next
        End If
    End Select
    ' Both lists are cleared so the next read from the controller appends exactly 50 fresh rows
    ' instead of adding to old ones.
    m_listStructWaterOnDemand.Clear()
    m_listStructWaterOnDemandVer2.Clear()
  End Sub

#Region "Initialize Table Data - Copy Data To Controller and Back"
  Overrides Sub CopyData(ByVal data_direction As DataDirection)
    Select Case Me.Table_Version
      Case 1
        CopyDataVer1(data_direction)
      Case Else
        CopyDataVer2(data_direction)
    End Select
  End Sub

  ''' <summary>
  ''' Each row takes four Int16 values in the order valve, day, from-time, to-time. start_coil is
  ''' never reset inside the loop, so the 50 rows lie back to back in conv_buf. Sending reads rows
  ''' by index, so the list must already hold 50 rows from an earlier read.
  ''' </summary>
  Sub CopyDataVer1(ByVal data_direction As DataDirection)
    Dim start_coil As Int32 = 1
    Dim table_item_counter As Int32 = 0

    Do
      If data_direction = DataDirection.FromDTCToMemoryStructure Then
        m_structWaterOnDemand = New WaterOnDemand_Struct
      Else
        m_structWaterOnDemand = m_listStructWaterOnDemand(table_item_counter)
      End If

      'valve:
      Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.Valve, data_direction, start_coil)

      'day:
      Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.Day, data_direction, start_coil)

      'from time:
      Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.FromTime, data_direction, start_coil)

      'to time:
      Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.ToTime, data_direction, start_coil)

      ' Only a read creates new rows. A send leaves the list as it is.
      If data_direction = DataDirection.FromDTCToMemoryStructure Then
        m_listStructWaterOnDemand.Add(m_structWaterOnDemand)
      End If

      table_item_counter += 1
    Loop While table_item_counter <= 49
  End Sub

  ''' <summary>
  ''' Each row is day, from-time, then one active value per m_listWOD entry, then pressure if a WOD
  ''' C131 device is connected. For example, two devices plus C131 gives five elements per row.
  ''' Valve and ToTime are not transferred here.
  ''' </summary>
  Sub CopyDataVer2(ByVal data_direction As DataDirection)
    Dim start_coil As Int32 = 1
    Dim table_item_counter As Int32 = 0

    Do
      If data_direction = DataDirection.FromDTCToMemoryStructure Then
        m_structWaterOnDemand = New WaterOnDemand_Struct_Ver2
      Else
        m_structWaterOnDemand = m_listStructWaterOnDemandVer2(table_item_counter)
      End If

      'day:
      Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.Day, data_direction, start_coil)

      'from time:
      Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.FromTime, data_direction, start_coil)

      'Active:
      Dim i As Int16
      ' On a read each value goes into the fresh, empty Active list. On a send Active(i) is
      ' indexed, so every row must hold at least m_listWOD.Count values.
      For i = 0 To m_listWOD.Count - 1
        If data_direction = DataDirection.FromDTCToMemoryStructure Then
          Dim active_value As Int16
          Utilities.ElementConverterA(conv_buf, active_value, data_direction, start_coil)
          m_structWaterOnDemand.Active.Add(active_value)
        Else 'FromMemoryStructureToDTC
          Utilities.ElementConverterA(conv_buf, m_structWaterOnDemand.Active(i), data_direction, start_coil)
        End If
      Next

      ' This same connection test decides the pressure column in SetRowsAndColsNum and the grid
      ' code. If they disagree, each later row shifts in the buffer.
      If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Physical, CARD_KIND.C131) Then
        'Pressure:
        Utilities.ElementConverterA(conv_buf, CType(m_structWaterOnDemand, WaterOnDemand_Struct_Ver2).Pressure, data_direction, start_coil)
      End If

      If data_direction = DataDirection.FromDTCToMemoryStructure Then
        m_listStructWaterOnDemandVer2.Add(m_structWaterOnDemand)
      End If

      table_item_counter += 1
    Loop While table_item_counter <= 49
  End Sub

#End Region
#Region "Init Metadata MDT"

  Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
    Try
      ' The header update is queued only when a WOD C131 device is connected, and
      ' UpdateMetadataTableProperty then applies just this queued change.
      m_listObjMTDPropertiesUpdate.Clear()
      If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Physical, CARD_KIND.C131) = True Then
        m_listObjMTDPropertiesUpdate.Add(New cTable.clsMDTUpdatePropertyCriteria(MDT_COLUMNS.mdtIDS_to_be_replaced, "PP_WOD_Header6", m_dtMDTTable.Columns(MDT_COLUMNS.mdtData_Field).ColumnName & "='WaterOnDemand_WODPressure'"))
      End If

      MyBase.UpdateMetadataTableProperty() 'update only the above value. 

      Select Case Me.Table_Version
        Case 1
        Case Else
          ' For version 2 and up, device rows are added per C131_WOD device, or the single device
          ' row is removed. The pressure row is dropped without C131, and then the metadata is
          ' reorganised.
          If (m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.Physical, CARD_KIND.C131_WOD)) Then
            AddDevicesRowsToMDT(CARD_KIND.C131_WOD)
          Else
            RemoveRowMDTByFieldName("WaterOnDemand_WaterOnDemandDevice")
          End If

          If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Physical, CARD_KIND.C131) = False Then
            RemoveRowMDTByFieldName("WaterOnDemand_WODPressure")
          End If

          ReorganiseMDT(MDT_ScreenTemplate.Default)
      End Select
      Return True
    Catch ex As Exception
      ' Any failure is logged with the controller and command IDs and reported as False instead of
      ' being thrown.
      WriteErrorToFile("WaterOnDemand", "PrepareMDT", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
      Return False
    End Try
  End Function

#End Region

#Region "Functions To View Table On Screen"
  Overrides Sub SetRowsAndColsNum()
    Dim i As Int32
    ' Always 50 visible rows, matching the fixed 50-row loops.
    m_intTableTotalRows = ARRAY_SIZE 'visible row amount

    Select Case Me.Table_Version
      Case 1
        m_intTableTotalColumns = 4
      Case Else
        ' Day and from-time come first, then one column per connected device, then pressure. For
        ' example, three devices plus C131 gives 2 + 3 + 1 = 6 columns.
        m_intTableTotalColumns = 2

        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WaterOnDemand", TypeOfIO.Physical, CARD_KIND.C131_WOD) Then
          For i = 0 To m_objDevicesGroupsManager.NumberOfDevicesConnectedInGroup("WaterOnDemand", TypeOfIO.Physical) - 1
            m_intTableTotalColumns += 1
          Next
        End If

        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Physical, CARD_KIND.C131) Then
          m_intTableTotalColumns += 1
        End If

    End Select

  End Sub

  Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLanguage As Lang)
    Select Case Me.Table_Version
      Case 1
        ConvertDataFromStructureToDataTableVer1(dg_table)
      Case Else
        ConvertDataFromStructureToDataTableVer2(dg_table)
    End Select
  End Sub

  ''' <summary>
  ''' The grid order is day, from, to, valve, which differs from the buffer order. Times are shown
  ''' through FromNumToTime.
  ''' </summary>
  Sub ConvertDataFromStructureToDataTableVer1(ByRef dg_table As datagridTable)
    Dim Counter As Int32 = 0
    Do
      dg_table.AddData(m_listStructWaterOnDemand(Counter).Day, Counter, 0)

      dg_table.AddData(Utilities.FromNumToTime(m_listStructWaterOnDemand(Counter).FromTime), Counter, 1)

      dg_table.AddData(Utilities.FromNumToTime(m_listStructWaterOnDemand(Counter).ToTime), Counter, 2)

      dg_table.AddData(m_listStructWaterOnDemand(Counter).Valve, Counter, 3)

      Counter += 1

    Loop While Counter <= 49

    ' Keeps help_array in step with the grid, so CheckValidationVer3 can restore a cell's last
    ' accepted value.
    UpdateHelpArray(dg_table)
  End Sub

  ''' <summary>
  ''' Active values fill columns from 2 onward and pressure takes the next one. With three active
  ''' values they sit in columns 2 to 4 and pressure in column 5.
  ''' </summary>
  Sub ConvertDataFromStructureToDataTableVer2(ByRef dg_table As datagridTable)
    Dim Counter As Int32 = 0

    Do
      m_structWaterOnDemand = m_listStructWaterOnDemandVer2(Counter)

      dg_table.AddData(m_structWaterOnDemand.Day, Counter, 0)

      dg_table.AddData(Utilities.FromNumToTime(m_structWaterOnDemand.FromTime), Counter, 1)

      Dim x As Int16
      Dim my_col As Byte = 2
      For x = 0 To m_structWaterOnDemand.Active.count - 1
        dg_table.AddData(m_structWaterOnDemand.Active(x), Counter, my_col)
        my_col += 1
      Next

      If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Physical, CARD_KIND.C131) Then
        ' A non-zero pressure is shown through PressureToViewWithoutNone, while zero is written as
        ' is.
        If m_structWaterOnDemand.Pressure <> 0 Then
          dg_table.AddData(PressureToViewWithoutNone(CType(m_structWaterOnDemand, WaterOnDemand_Struct_Ver2).Pressure), Counter, my_col)

        Else
          dg_table.AddData(m_structWaterOnDemand.Pressure, Counter, my_col)
        End If
      End If



      Counter += 1

    Loop While Counter <= 49

    UpdateHelpArray(dg_table)
  End Sub

  Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    Select Case Me.Table_Version
      Case 1
        UpdateStructVer1(dg_table, AbortTransmit)
      Case Else
        ' Every version after 1 uses UpdateStructVer3.
        UpdateStructVer3(dg_table, AbortTransmit)
    End Select
  End Sub

  Sub UpdateStructVer1(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    Dim counter As Int32 = 0
    Do
      ' The row is removed and reinserted at the same index, so the list count and order stay the
      ' same. The grid columns follow ConvertDataFromStructureToDataTableVer1.
      m_structWaterOnDemand = m_listStructWaterOnDemand(counter)
      m_listStructWaterOnDemand.RemoveAt(counter)

      m_structWaterOnDemand.Day = dg_table(counter, 0)
      m_structWaterOnDemand.FromTime = FromTimeToNum(dg_table(counter, 1))
      m_structWaterOnDemand.ToTime = FromTimeToNum(dg_table(counter, 2))
      m_structWaterOnDemand.Valve = dg_table(counter, 3)

      m_listStructWaterOnDemand.Insert(counter, m_structWaterOnDemand)

      counter += 1
    Loop While counter <= 49

  End Sub

  ''' <summary>
  ''' Column positions mirror ConvertDataFromStructureToDataTableVer2. The number of active values
  ''' comes from each row's own Active list, set when it was read.
  ''' </summary>
  Sub UpdateStructVer3(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
    Try
      Dim counter As Integer = 0
      Do
        m_structWaterOnDemand = m_listStructWaterOnDemandVer2(counter)
        m_listStructWaterOnDemandVer2.RemoveAt(counter)

        m_structWaterOnDemand.Day = dg_table(counter, 0)
        m_structWaterOnDemand.FromTime = FromTimeToNum(dg_table(counter, 1))


        Dim ColA As Byte = 2
        Dim x As Int16
        For x = 0 To m_structWaterOnDemand.Active.count - 1
          m_structWaterOnDemand.Active(x) = dg_table(counter, ColA)
          ColA += 1
        Next

        If m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("WOD", TypeOfIO.Physical, CARD_KIND.C131) Then
          ' PressureToTransmit turns the grid value back into the form stored and sent, reversing
          ' the display conversion.
          CType(m_structWaterOnDemand, WaterOnDemand_Struct_Ver2).Pressure = PressureToTransmit(dg_table(counter, ColA))
        End If

        m_listStructWaterOnDemandVer2.Insert(counter, m_structWaterOnDemand)
        counter += 1
      Loop While counter <= 49
    Catch ex As Exception
      ' The error is logged and then rethrown, so the caller still sees the update fail.
      WriteErrorToFile("WaterOnDemand", "UpdateStructVer3", CByte(m_intControllerID), m_intTableCommandID, ex.ToString)
      Throw
    End Try
  End Sub

#End Region

  Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
    ' Every column except pressure returns zero bounds and an empty message.
    m_objNumricMinMaxValue.MaxValue = 0
    m_objNumricMinMaxValue.MinValue = 0
    m_objNumricMinMaxValue.Message = ""

    'check the change was made in the WODPressure column of the table, and then calculate the min and max values according to the engineering units 
    Dim rows = GetWODPressureMeatadata()
    ' The pressure column is found through its metadata row. That row is removed when no WOD C131
    ' device is connected, so then no column gets bounds.
    If rows.Count = 1 AndAlso col_num = rows(0)(MDT_COLUMNS.mdtColumnNumberonPrintOut) Then
      m_objNumricMinMaxValue = GetPressureBoundaries()
    End If
    Return m_objNumricMinMaxValue
  End Function

  Private Function GetWODPressureMeatadata()
    ' Take 1 keeps the result at zero or one row, which the callers test with Count = 1.
    Return (From row In m_dtMDTTable.Rows
            Where row(MDT_COLUMNS.mdtData_Field) = "WaterOnDemand_WODPressure"
            Select row Take 1).ToList
  End Function

  Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult

    Select Case Me.Table_Version
      ' Versions 1 and 2 go through CheckValidationVer1, and later versions go straight to
      ' CheckValidationVer3.
      Case 1, 2
        Return CheckValidationVer1(value, row_num, col_num, TableDataBeforeChange)
      Case Else
        Return CheckValidationVer3(value, row_num, col_num, TableDataBeforeChange)
    End Select
  End Function

  ' Versions 1 and 2 have no pressure column, so only the default check of CheckValidationVer3 applies.
  Function CheckValidationVer1(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
    Return CheckValidationVer3(value, row_num, col_num, TableDataBeforeChange)
  End Function

  ''' <summary>
  ''' The result always carries a copy of the table before the change. A rejected cell is set back
  ''' to its help_array value, and an accepted one is stored in both places.
  ''' </summary>
  Function CheckValidationVer3(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
    Dim min As Object = 0
    Dim max As Object = 0

    'start a copy of the datatable.
    m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()
    m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR_IN_CELL
    m_objCheckValidationResult.ErrorMsg = ""
    Dim day = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)).Split(".")(0)

    'by default check that value is not nothing and contais numbers
    If CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR_IN_CELL Then
      ' A value that fails the default check is replaced by the last accepted value and reported
      ' with whatever code the result already holds.
      m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
      Return m_objCheckValidationResult
    End If

    Dim rows = GetWODPressureMeatadata()
    If rows.Count = 1 AndAlso col_num = rows(0)(MDT_COLUMNS.mdtColumnNumberonPrintOut) Then
      'get the min max as it is sent to the controller or when ask to see the user unit
      Dim PressureBoundaries = GetPressureBoundaries()
      max = PressureBoundaries.MaxValue
      min = PressureBoundaries.MinValue

      ' An out-of-range pressure gets the error code and message key, and its cell is reverted.
      If CheckMinMaxValue(value, min, max) = False Then
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.ERROR_IN_CELL
        m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        Return m_objCheckValidationResult
      End If
    End If

    'keep the new value in the help array and in the changed table.
    help_array(row_num, col_num) = value
    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
    Return m_objCheckValidationResult

  End Function

  Private Function GetPressureBoundaries() As NumricMinMaxValueObject
    ' The minimum is 0 and the maximum is the raw limit 8000 passed through PressureToView, so the
    ' bound is in display units.
    Dim nmmv As New NumricMinMaxValueObject With {.MinValue = 0, .MaxValue = PressureToView(8000)}
    Return nmmv
  End Function


End Class
