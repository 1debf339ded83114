' Maps one controller table of feed scale program set points onto an editable two-column grid of
' parameter names and values, and back. The private FeedScaleProgramSetPoint object holds the
' values, and every public property reads or writes it directly, so InitializeTable must run
' before any property, CopyData or grid method is used. CopyData moves the fields between that
' object and conv_buf in field declaration order. Two pairs of grid methods handle the rows:
' ConvertDataFromStructureToDataTable with UpdateStruct uses fixed row positions, and
' InsertDataToTableRows with UpdateStructFromDataTable uses the parameter name in column 0.
Imports DalnoMex
Imports System.Runtime.InteropServices
Imports SolnoLio

Public Class Sys_FeedScaleProgram
   Inherits cPlatinumProTable

   Private m_FeedScaleProgram As FeedScaleProgramSetPoint

   ''' <summary>
   ''' Sets this table's command ID and has the base class read the table size from the controller,
   ''' not from the local structure.
   ''' </summary>
   Public Sub New()
      MyBase.New()
      m_intTableCommandID = 286
      m_boolReadTableSizeFromController = True
   End Sub

   Public Property MaxPortion() As Single
      Get
         Return m_FeedScaleProgram._maxPortion
      End Get
      Set(ByVal value As Single)
         m_FeedScaleProgram._maxPortion = value
      End Set
   End Property
   Public Property NotEmptyTime() As Short
      Get
         Return m_FeedScaleProgram._notEmptyTime
      End Get
      Set(ByVal value As Short)
         m_FeedScaleProgram._notEmptyTime = value
      End Set
   End Property
   Public Property Feed_Tare() As UShort
      Get
         Return m_FeedScaleProgram._feed_Tare
      End Get
      Set(ByVal value As UShort)
         m_FeedScaleProgram._feed_Tare = value
      End Set
   End Property
   Public Property Time() As Short
      Get
         Return m_FeedScaleProgram._time
      End Get
      Set(ByVal value As Short)
         m_FeedScaleProgram._time = value
      End Set
   End Property

   Public Property MaxAugerTime() As Byte
      Get
         Return m_FeedScaleProgram._maxAugerTime
      End Get
      Set(ByVal value As Byte)
         m_FeedScaleProgram._maxAugerTime = value
      End Set
   End Property
   Public Property Optimize() As Byte
      Get
         Return m_FeedScaleProgram._optimize
      End Get
      Set(ByVal value As Byte)
         m_FeedScaleProgram._optimize = value
      End Set
   End Property
   Public Property ValveCloseTime() As Byte
      Get
         Return m_FeedScaleProgram._valveCloseTime
      End Get
      Set(ByVal value As Byte)
         m_FeedScaleProgram._valveCloseTime = value
      End Set
   End Property
   Public Property StopDiff1() As Single
      Get
         Return m_FeedScaleProgram._stopDiff1
      End Get
      Set(ByVal value As Single)
         m_FeedScaleProgram._stopDiff1 = value
      End Set
   End Property
   Public Property StopDiff2() As Single
      Get
         Return m_FeedScaleProgram._stopDiff2
      End Get
      Set(ByVal value As Single)
         m_FeedScaleProgram._stopDiff2 = value
      End Set
   End Property
   Public Property StopDiff3() As Single
      Get
         Return m_FeedScaleProgram._stopDiff3
      End Get
      Set(ByVal value As Single)
         m_FeedScaleProgram._stopDiff3 = value
      End Set
   End Property
   Public Property StopDiff4() As Single
      Get
         Return m_FeedScaleProgram._stopDiff4
      End Get
      Set(ByVal value As Single)
         m_FeedScaleProgram._stopDiff4 = value
      End Set
   End Property

   ''' <summary>
   ''' Creates the set point object only after the base initialization has run, then records its
   ''' size as the total table data size. Until this runs, m_FeedScaleProgram is Nothing and every
   ''' property access fails.
   ''' </summary>
   Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
      MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
      m_FeedScaleProgram = New FeedScaleProgramSetPoint()
      m_intTotalTableDataSize = Utilities.sizeof(m_FeedScaleProgram)

   End Sub
   ''' <summary>
   ''' The calls follow the field declaration order of FeedScaleProgramSetPoint, with ValveCloseTime
   ''' before MaxAugerTime, not the grid row order. The same data_index is handed to each call, so
   ''' the order of these lines fixes the buffer layout in both directions. At their natural sizes
   ''' the fields total 4+2+2+2+1+1+1+4×4 = 29 bytes.
   ''' </summary>
   Public Overrides Sub CopyData(ByVal data_direction As DalnoMex.DataDirection)

      ' The buffer index starts at 1, not 0.
      Dim data_index As Integer = 1

      Utilities.ElementConverterA(conv_buf, MaxPortion, data_direction, data_index)
      Utilities.ElementConverterA(conv_buf, NotEmptyTime, data_direction, data_index)
      Utilities.ElementConverterA(conv_buf, Feed_Tare, data_direction, data_index)
      Utilities.ElementConverterA(conv_buf, Time, data_direction, data_index)
      Utilities.ElementConverterA(conv_buf, ValveCloseTime, data_direction, data_index)
      Utilities.ElementConverterA(conv_buf, MaxAugerTime, data_direction, data_index)
      Utilities.ElementConverterA(conv_buf, Optimize, data_direction, data_index)
      Utilities.ElementConverterA(conv_buf, StopDiff1, data_direction, data_index)
      Utilities.ElementConverterA(conv_buf, StopDiff2, data_direction, data_index)
      Utilities.ElementConverterA(conv_buf, StopDiff3, data_direction, data_index)
      Utilities.ElementConverterA(conv_buf, StopDiff4, data_direction, data_index)

   End Sub

   ''' <summary>
   ''' Eleven rows, one per parameter. Column 0 holds the name and column 1 the value.
   ''' </summary>
   Public Overrides Sub SetRowsAndColsNum()
      m_intTableTotalColumns = 2
      m_intTableTotalRows = 11
   End Sub
   ''' <summary>
   ''' Row positions here must match UpdateStruct row for row. Time is shown through FromNumToTime,
   ''' and UpdateStruct reverses it with FromTimeToNum.
   ''' </summary>
   Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
      dg_table(0, 1) = DalnoMex.Utilities.FromNumToTime(Time)
      ' MaxPortion passes True to WeightToView while the four stop differences pass False. The
      ' same flags are used in InsertDataToTableRows.
      dg_table(1, 1) = WeightToView(MaxPortion, True)
      dg_table(2, 1) = MaxAugerTime
      dg_table(3, 1) = NotEmptyTime
      dg_table(4, 1) = WeightToView(StopDiff1, False)
      dg_table(5, 1) = WeightToView(StopDiff2, False)
      dg_table(6, 1) = WeightToView(StopDiff3, False)
      dg_table(7, 1) = WeightToView(StopDiff4, False)
      dg_table(8, 1) = Optimize
      dg_table(9, 1) = ValveCloseTime
      dg_table(10, 1) = Feed_Tare

      ' Runs after all eleven values are written, so the help array sees the filled table.
      UpdateHelpArray(dg_table)
   End Sub

   ''' <summary>
   ''' Supplies the table's own TableDelayTime to the three-argument overload.
   ''' </summary>
   Public Overrides Function TransmitData(ByVal primary As Byte, ByVal offset As UInt16) As Boolean
      Return TransmitData(primary, offset, TableDelayTime)

   End Function

   ''' <summary>
   ''' Reads fixed positions in column 1, in the same order ConvertDataFromStructureToDataTable
   ''' writes them. Moving a row in one method without the other assigns values to the wrong fields.
   ''' Plain values go through implicit conversion to Byte, Short or UShort, so a value out of range
   ''' for the field's type fails at assignment.
   ''' </summary>
   Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
      Time = Utilities.FromTimeToNum(dg_table(0, 1))
      MaxPortion = WeightToTransmit(dg_table(1, 1))
      MaxAugerTime = dg_table(2, 1)
      NotEmptyTime = dg_table(3, 1)
      StopDiff1 = WeightToTransmit(dg_table(4, 1))
      StopDiff2 = WeightToTransmit(dg_table(5, 1))
      StopDiff3 = WeightToTransmit(dg_table(6, 1))
      StopDiff4 = WeightToTransmit(dg_table(7, 1))
      Optimize = dg_table(8, 1)
      ValveCloseTime = dg_table(9, 1)
      Feed_Tare = dg_table(10, 1)
   End Sub


   ''' <summary>
   ''' Appends one row per parameter, with the name in column 0 and the value in column 1, in the
   ''' same order as ConvertDataFromStructureToDataTable. Time is stored here as the raw number, not
   ''' through FromNumToTime. row_num is passed ByRef and advanced through Utilities.increase, so
   ''' the caller's counter reflects the rows added.
   ''' </summary>
   Public Overrides Sub InsertDataToTableRows(ByRef dg_table As DalnoMex.datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

      With dg_table
         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_Time"
         .Item(Utilities.increase(row_num), 1) = Time

         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_MaxPortionWeight"
         .Item(Utilities.increase(row_num), 1) = WeightToView(MaxPortion, True)

         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_MaxAugerTime"
         .Item(Utilities.increase(row_num), 1) = MaxAugerTime

         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_NotEmptyTime"
         .Item(Utilities.increase(row_num), 1) = NotEmptyTime


         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_StopDiff1Weight"
         .Item(Utilities.increase(row_num), 1) = WeightToView(StopDiff1, False)

         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_StopDiff2Weight"
         .Item(Utilities.increase(row_num), 1) = WeightToView(StopDiff2, False)

         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_StopDiff3Weight"
         .Item(Utilities.increase(row_num), 1) = WeightToView(StopDiff3, False)

         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_StopDiff4Weight"
         .Item(Utilities.increase(row_num), 1) = WeightToView(StopDiff4, False)

         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_Optimizer"
         .Item(Utilities.increase(row_num), 1) = Optimize

         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_ValveCloseTime"
         .Item(Utilities.increase(row_num), 1) = ValveCloseTime

         .AddRow()
         .Item(row_num, 0) = "SysPar_FeedScaleProgram_FeedTare"
         .Item(Utilities.increase(row_num), 1) = Feed_Tare

      End With
   End Sub

   ''' <summary>
   ''' Finds each value by its row name rather than by position, so row order does not matter here.
   ''' Each name must match its string in InsertDataToTableRows exactly. Time is read back as a raw
   ''' number, matching how InsertDataToTableRows stored it.
   ''' </summary>
   Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As DalnoMex.datagridTable)
      Time = Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_Time")
      MaxPortion = WeightToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_MaxPortionWeight"))
      MaxAugerTime = Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_MaxAugerTime")
      NotEmptyTime = Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_NotEmptyTime")
      StopDiff1 = WeightToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_StopDiff1Weight"))
      StopDiff2 = WeightToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_StopDiff2Weight"))
      StopDiff3 = WeightToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_StopDiff3Weight"))
      StopDiff4 = WeightToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_StopDiff4Weight"))
      Optimize = Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_Optimizer")
      ValveCloseTime = Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_ValveCloseTime")
      Feed_Tare = Utilities.GetValueFromGridByName(dg_table, "SysPar_FeedScaleProgram_FeedTare")
   End Sub

   ''' <summary>
   ''' Accepts every value without checks. It copies the grid as it was before the edit, applies the
   ''' new value to that copy at the given cell, and reports NO_ERROR. The same member result object
   ''' is reused and returned on every call, so a result from an earlier call changes when this
   ''' method runs again.
   ''' </summary>
   Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As System.Data.DataTable) As CheckValidationResult
      m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
      m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.NO_ERROR
      m_objCheckValidationResult.ErrorMsg = ""

      m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value

      Return m_objCheckValidationResult
   End Function
   ''' <summary>
   ''' Starts from a 0/0 range with an empty message, and only the named weight rows get another
   ''' range. The row name is cut at the first "." before matching. For example,
   ''' "SysPar_FeedScaleProgram_StopDiff3Weight" has no dot, so it matches whole and gets
   ''' WeightToView(0, False) to WeightToView(8, False). The returned object is a shared member that
   ''' each call overwrites.
   ''' </summary>
   Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As System.Data.DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
      m_objNumricMinMaxValue.MaxValue = 0
      m_objNumricMinMaxValue.MinValue = 0
      m_objNumricMinMaxValue.Message = ""
      Select Case CStr(dt_table.Rows(row_num).Item(0)).Split(".")(0)
         Case "SysPar_FeedScaleProgram_MaxPortionWeight"
            ' The limits pass False to WeightToView, while the displayed MaxPortion value uses
            ' True.
            m_objNumricMinMaxValue.MinValue = WeightToView(0, False)
            m_objNumricMinMaxValue.MaxValue = WeightToView(9999, False)
         Case "SysPar_FeedScaleProgram_StopDiff1Weight", "SysPar_FeedScaleProgram_StopDiff2Weight", "SysPar_FeedScaleProgram_StopDiff3Weight", "SysPar_FeedScaleProgram_StopDiff4Weight"
            m_objNumricMinMaxValue.MinValue = WeightToView(0, False)
            m_objNumricMinMaxValue.MaxValue = WeightToView(8, False)
      End Select
      Return m_objNumricMinMaxValue
   End Function

   ''' <summary>
   ''' The field order defines the serialized layout that CopyData walks. Adding, removing or
   ''' reordering a field means changing CopyData, and InitializeTable picks up the new size through
   ''' Utilities.sizeof.
   ''' </summary>
   Private Class FeedScaleProgramSetPoint
      Public _maxPortion As Single
      Public _notEmptyTime As Int16
      Public _feed_Tare As UInt16
      Public _time As Int16
      Public _valveCloseTime As Byte
      Public _maxAugerTime As Byte
      Public _optimize As Byte
      Public _stopDiff1 As Single
      Public _stopDiff2 As Single
      Public _stopDiff3 As Single
      Public _stopDiff4 As Single

   End Class


End Class
