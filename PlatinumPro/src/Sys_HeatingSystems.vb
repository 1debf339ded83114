' Defines two heater configuration tables. Each is a cPlatinumProTable subclass that holds one
' fixed record in a private structure, exchanges it with the shared conv_buf through CopyData, and
' moves it to and from a grid of named rows. InitializeTable has to run first, because for the
' variable-heater table it picks the structure layout from Table_Version, and every later call
' branches on that version again. InsertDataToTableRows writes label and value rows,
' UpdateStructFromDataTable reads the same labels back, and PrepareMDT drops the rows that do not
' apply, so all three must use matching field names.
Imports DalnoMex

''' <summary>
''' Variable-heater settings table using command &amp;HA6, with three record layouts; in version 3
''' the mode byte is gone, and the grid methods choose fields from m_enumHeatMode instead.
''' </summary>
Public Class Sys_VariabletHeaters
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Version 1 layout: two temperature differences, then a mode byte, in the order CopyDataVer1
    ''' walks them.
    ''' </summary>
    Private Structure Sys_VariableHeaters_Struct
        Dim Low_Output_Temp_Diff As Single
        Dim High_Output_Temp_Diff As Single
        Dim VarHeatMode As Byte
    End Structure

    ''' <summary>
    ''' Version 2 puts ResponseTime between the differences and the mode byte, matching
    ''' CopyDataVer2.
    ''' </summary>
    Private Structure Sys_VariableHeaters_Struct_Ver2
        Dim Low_Output_Temp_Diff As Single
        Dim High_Output_Temp_Diff As Single
        Dim ResponseTime As Short
        Dim VarHeatMode As Byte
    End Structure

    ''' <summary>
    ''' Version 3 adds the above and below heat differences and drops VarHeatMode.
    ''' </summary>
    Private Structure Sys_VariableHeaters_Struct_Ver3
        Dim Low_Output_Temp_Diff As Single
        Dim High_Output_Temp_Diff As Single
        Dim Diff_Above_Heat As Single
        Dim Diff_Below_Heat As Single
        Dim ResponseTime As Short
    End Structure

    ''' <summary>
    ''' Holds whichever layout InitializeTable chose; it is declared without a type, so each
    ''' property below works only with the layouts that declare its field, e.g. DiffAboveHeat only
    ''' with version 3 and VarHeatMode only with versions 1 and 2.
    ''' </summary>
    Private m_structVariableHeaters
    Public Sub New()
        Me.m_intTableCommandID = &HA6
    End Sub
    Public Property LowOutputTemperatureDiff As Single
        Get
            Return m_structVariableHeaters.Low_Output_Temp_Diff
        End Get
        Set(value As Single)
            m_structVariableHeaters.Low_Output_Temp_Diff = value
        End Set
    End Property
    Public Property HighOutputTemperatureDiff As Single
        Get
            Return m_structVariableHeaters.High_Output_Temp_Diff
        End Get
        Set(value As Single)
            m_structVariableHeaters.High_Output_Temp_Diff = value
        End Set
    End Property

    Public Property DiffAboveHeat As Single
        Get
            Return m_structVariableHeaters.Diff_Above_Heat
        End Get
        Set(value As Single)
            m_structVariableHeaters.Diff_Above_Heat = value
        End Set
    End Property
    Public Property DiffBelowHeat As Single
        Get
            Return m_structVariableHeaters.Diff_Below_Heat
        End Get
        Set(value As Single)
            m_structVariableHeaters.Diff_Below_Heat = value
        End Set
    End Property
    Public Property VarHeatMode As Byte
        Get
            Return m_structVariableHeaters.VarHeatMode
        End Get
        Set(value As Byte)
            m_structVariableHeaters.VarHeatMode = value
        End Set
    End Property
    Public Property ResponseTime As Short
        Get
            Return m_structVariableHeaters.ResponseTime
        End Get
        Set(value As Short)
            m_structVariableHeaters.ResponseTime = value
        End Set
    End Property
    ''' <summary>
    ''' Table_Version is read after the base setup, and the record size comes from the layout chosen
    ''' for that version; the table holds one record, so total data size equals the record size.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case Me.Table_Version
            Case 1
                ' Each case builds a new structure value, so all fields start at zero until
                ' CopyData or the properties fill them.
                Me.m_structVariableHeaters = New Sys_VariableHeaters_Struct
            Case 2
                Me.m_structVariableHeaters = New Sys_VariableHeaters_Struct_Ver2
            Case 3
                Me.m_structVariableHeaters = New Sys_VariableHeaters_Struct_Ver3
        End Select
        Me.m_intRecordSize = Utilities.sizeof(Me.m_structVariableHeaters)
        Me.m_intTotalTableDataSize = Me.m_intRecordSize
    End Sub

    ''' <summary>
    ''' Any version other than 1 or 2 uses the version 3 sequence.
    ''' </summary>
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Select Case Me.Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2
                CopyDataVer2(data_direction)
            Case Else
                CopyDataVer3(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' start_index begins at 1 and is passed to each call in turn, so the call order fixes where
    ''' each field sits in conv_buf; the same sequence serves both directions chosen by
    ''' data_direction.
    ''' </summary>
    Sub CopyDataVer1(data_direction As DataDirection)
        Dim start_index As Integer = 1
        Try
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.Low_Output_Temp_Diff, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.High_Output_Temp_Diff, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.VarHeatMode, data_direction, start_index)
        Catch ex As Exception
            ' Any conversion failure surfaces as a new Exception carrying only this message.
            Throw New Exception("In Sys_VariableHeat CopyData")
        End Try
    End Sub

    ''' <summary>
    ''' Same walk as version 1, with ResponseTime exchanged before the mode byte, mirroring
    ''' Sys_VariableHeaters_Struct_Ver2.
    ''' </summary>
    Sub CopyDataVer2(data_direction As DataDirection)
        Dim start_index As Integer = 1
        Try
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.Low_Output_Temp_Diff, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.High_Output_Temp_Diff, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.ResponseTime, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.VarHeatMode, data_direction, start_index)
        Catch ex As Exception
            Throw New Exception("In Sys_VariableHeat CopyData")
        End Try
    End Sub
    ''' <summary>
    ''' Version 3 order: the two output differences, the above and below heat differences, then
    ''' ResponseTime; no mode byte is exchanged.
    ''' </summary>
    Sub CopyDataVer3(data_direction As DataDirection)
        Dim start_index As Integer = 1
        Try
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.Low_Output_Temp_Diff, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.High_Output_Temp_Diff, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.Diff_Above_Heat, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.Diff_Below_Heat, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structVariableHeaters.ResponseTime, data_direction, start_index)
        Catch ex As Exception
            Throw New Exception("In Sys_VariableHeat CopyData")
        End Try
    End Sub
    ''' <summary>
    ''' Adds one grid row per visible field, with the label in column 0 and the value in column 1,
    ''' advancing row_num through Utilities.increase so the caller continues at the next row.
    ''' Version 1 adds three rows and version 2 adds four; version 3 adds two rows in Linear or
    ''' QuadraticVar mode and three otherwise.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)

        With dg_table
            Select Case Me.Table_Version
                Case 1, 2
                    dg_table.AddRow()
                    ' Differences are shown in DiffToView form; UpdateStructFromDataTable applies
                    ' DiffToTransmit to the same labels on the way back.
                    .Item(row_num, 0) = "SysPar_VarHeat_LowOutputTemperatureDiff"
                    .Item(Utilities.increase(row_num), 1) = Me.DiffToView(Me.LowOutputTemperatureDiff)
                    dg_table.AddRow()
                    .Item(row_num, 0) = "SysPar_VarHeat_HighOutputTemperatureDiff"
                    .Item(Utilities.increase(row_num), 1) = Me.DiffToView(Me.HighOutputTemperatureDiff)
                    dg_table.AddRow()
                    .Item(row_num, 0) = "SysPar_VarHeat_HeatMode"
                    ' The mode appears as its numeric byte value, which UpdateStructFromDataTable
                    ' reads back with CByte.
                    .Item(Utilities.increase(row_num), 1) = CByte(Me.HeatMode)
                    If Me.Table_Version = 2 Then
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_VarHeat_ResponseTime"
                        .Item(Utilities.increase(row_num), 1) = Me.ResponseTime
                    End If
                Case Else
                    ' Linear and QuadraticVar share the Linear labels for the two output
                    ' differences; every other mode gets the Proportional pair plus ResponseTime.
                    If Me.m_enumHeatMode = DalnoMex.VarHeatMode.Linear Or Me.m_enumHeatMode = DalnoMex.VarHeatMode.QuadraticVar Then
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_VarHeat_Linear_LowOutputTemperatureDiff"
                        .Item(Utilities.increase(row_num), 1) = Me.DiffToView(Me.LowOutputTemperatureDiff)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_VarHeat_Linear_HighOutputTemperatureDiff"
                        .Item(Utilities.increase(row_num), 1) = Me.DiffToView(Me.HighOutputTemperatureDiff)
                    Else
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_VarHeat_Proportional_DiffAboveHeat"
                        .Item(Utilities.increase(row_num), 1) = Me.DiffToView(Me.DiffAboveHeat)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_VarHeat_Proportional_DiffBelowHeat"
                        .Item(Utilities.increase(row_num), 1) = Me.DiffToView(Me.DiffBelowHeat)
                        dg_table.AddRow()
                        .Item(row_num, 0) = "SysPar_VarHeat_ResponseTime"
                        .Item(Utilities.increase(row_num), 1) = Me.ResponseTime
                    End If
            End Select
        End With
    End Sub

    ''' <summary>
    ''' Reads back exactly the labels InsertDataToTableRows wrote for the same version and mode, so
    ''' renaming a label here needs the same change there and in PrepareMDT.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        Select Case Me.Table_Version
            Case 1, 2
                LowOutputTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_LowOutputTemperatureDiff", 0, 0, Nothing))
                HighOutputTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_HighOutputTemperatureDiff", 0, 0, Nothing))
                ' The heat mode is read back with the same value lookup used for the other fields.
                Me.HeatMode = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_HeatMode", 0, 0, Nothing))
                If Me.Table_Version = 2 Then
                    ' CShort rounds to the nearest even whole number and throws OverflowException
                    ' outside the Short range, so the grid value for ResponseTime is held to the
                    ' range of the field.
                    ResponseTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_ResponseTime", 0, 0, Nothing))
                End If
            Case Else
                ' Uses the same mode test as InsertDataToTableRows, so only the fields that were
                ' shown are updated and the others keep their earlier values.
                If Me.m_enumHeatMode = DalnoMex.VarHeatMode.Linear Or Me.m_enumHeatMode = DalnoMex.VarHeatMode.QuadraticVar Then
                    LowOutputTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Linear_LowOutputTemperatureDiff", 0, 0, Nothing))
                    HighOutputTemperatureDiff = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Linear_HighOutputTemperatureDiff", 0, 0, Nothing))
                Else
                    DiffAboveHeat = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Proportional_DiffAboveHeat", 0, 0, Nothing))
                    DiffBelowHeat = DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_Proportional_DiffBelowHeat", 0, 0, Nothing))
                    ResponseTime = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VarHeat_ResponseTime", 0, 0, Nothing))
                End If
        End Select
    End Sub

    ''' <summary>
    ''' Removes from the MDT every row name that InsertDataToTableRows will not produce for this
    ''' version and mode. For example, version 3 in Linear mode removes six names, leaving only the
    ''' two Linear difference rows among those used here. Returns False instead of throwing if any
    ''' removal fails.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            If Me.Table_Version = 1 Or Me.Table_Version = 2 Then
                ' Version 1 has no ResponseTime field, so its row is dropped; version 2 keeps it.
                If Me.Table_Version = 1 Then
                    RemoveRowMDTByFieldName("SysPar_VarHeat_ResponseTime")
                End If
                RemoveRowMDTByFieldName("SysPar_VarHeat_Linear_LowOutputTemperatureDiff")
                RemoveRowMDTByFieldName("SysPar_VarHeat_Linear_HighOutputTemperatureDiff")
                RemoveRowMDTByFieldName("SysPar_VarHeat_Proportional_DiffAboveHeat")
                RemoveRowMDTByFieldName("SysPar_VarHeat_Proportional_DiffBelowHeat")
            Else
                ' Version 3 shows neither the unprefixed difference labels nor a mode row; it uses
                ' the Linear or Proportional labels chosen below.
                RemoveRowMDTByFieldName("SysPar_VarHeat_LowOutputTemperatureDiff")
                RemoveRowMDTByFieldName("SysPar_VarHeat_HighOutputTemperatureDiff")
                RemoveRowMDTByFieldName("SysPar_VarHeat_HeatMode")

                If Me.m_enumHeatMode = DalnoMex.VarHeatMode.Linear Or Me.m_enumHeatMode = DalnoMex.VarHeatMode.QuadraticVar Then
                    RemoveRowMDTByFieldName("SysPar_VarHeat_ResponseTime")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Proportional_DiffAboveHeat")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Proportional_DiffBelowHeat")
                Else
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Linear_LowOutputTemperatureDiff")
                    RemoveRowMDTByFieldName("SysPar_VarHeat_Linear_HighOutputTemperatureDiff")
                End If

            End If

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function
End Class

''' <summary>
''' Cycle-heater settings table using command &amp;H62, with one record layout: a low and a high
''' difference followed by a minimum on time.
''' </summary>
Public Class Sys_CycleHeaters
    Inherits cPlatinumProTable

    Private Structure Sys_CycleHeaters_Struct
        Dim LowDiff As Single
        Dim HighDiff As Single
        Dim MinOnTime As Integer
    End Structure
    Dim m_structCycleHeaters As Sys_CycleHeaters_Struct
    Private m_structSysCycleHeater As Sys_CycleHeaters
    Public Sub New()
        Me.m_intTableCommandID = &H62
    End Sub

    Public Property Low_Diff As Single
        Get
            Return m_structCycleHeaters.LowDiff
        End Get
        Set(value As Single)
            m_structCycleHeaters.LowDiff = value
        End Set
    End Property
    Public Property High_Diff As Single
        Get
            Return m_structCycleHeaters.HighDiff
        End Get
        Set(value As Single)
            m_structCycleHeaters.HighDiff = value
        End Set
    End Property
    Public Property Min_On_Time As Integer
        Get
            Return m_structCycleHeaters.MinOnTime
        End Get
        Set(value As Integer)
            m_structCycleHeaters.MinOnTime = value
        End Set
    End Property
    ''' <summary>
    ''' Unlike the variable-heater table, the layout here does not depend on Table_Version; the
    ''' record size comes from the single structure.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        m_structCycleHeaters = New Sys_CycleHeaters_Struct
        Me.m_intRecordSize = Utilities.sizeof(m_structCycleHeaters)
        Me.m_intTotalTableDataSize = Me.m_intRecordSize
    End Sub
    Public Overrides Sub CopyData(data_direction As DataDirection)
        Select Case Me.Table_Version
            Case 1
                CopyDataVer1(data_direction)
        End Select
    End Sub

    ''' <summary>
    ''' Exchanges fields with conv_buf from index 1 in declared order: LowDiff, HighDiff, then
    ''' MinOnTime.
    ''' </summary>
    Sub CopyDataVer1(data_direction As DataDirection)
        Dim start_index As Integer = 1
        Try
            Utilities.ElementConverterA(conv_buf, m_structCycleHeaters.LowDiff, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structCycleHeaters.HighDiff, data_direction, start_index)
            Utilities.ElementConverterA(conv_buf, m_structCycleHeaters.MinOnTime, data_direction, start_index)
        Catch ex As Exception
            Throw New Exception("In Sys_CycleHeaters CopyData")
        End Try
    End Sub

    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)

        With dg_table

            ' Rows are added only when VentMode is 0; for any other value this table adds no rows
            ' and row_num is left unchanged.
            If (Me.VentMode = 0) Then
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_CycleHeater_Low_Diff"
                .Item(Utilities.increase(row_num), 1) = Me.DiffToView(m_structCycleHeaters.LowDiff)
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_CycleHeater_High_Diff"
                .Item(Utilities.increase(row_num), 1) = Me.DiffToView(m_structCycleHeaters.HighDiff)
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_CycleHeater_Min_On_Time"
                .Item(Utilities.increase(row_num), 1) = m_structCycleHeaters.MinOnTime
            End If
        End With
    End Sub

    ''' <summary>
    ''' Reads all three labels; the differences pass through DiffToTransmit, while Min_On_Time takes
    ''' the grid value without that conversion.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        Me.Low_Diff = Me.DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_CycleHeater_Low_Diff", 0, 0, Nothing))
        Me.High_Diff = Me.DiffToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_CycleHeater_High_Diff", 0, 0, Nothing))
        Me.Min_On_Time = Utilities.GetValueFromGridByName(dg_table, "SysPar_CycleHeater_Min_On_Time", 0, 0, Nothing)
    End Sub
End Class
