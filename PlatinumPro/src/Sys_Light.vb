' Holds the lighting parameters of a controller table in m_structSysLight and moves them between a
' byte buffer (CopyData), a two-column name/value grid and user edits.
' ConvertDataFromStructureToDataTable and UpdateStruct address rows by fixed index, while
' InsertDataToTableRows and UpdateStructFromDataTable place and read the same rows by name inside
' a grid the caller supplies. CheckValidation and GetMinMaxValue bound each edit, and the spike
' cycle and spike duration limits are taken from each other's current grid values. InitializeTable
' must run first, because the SensorLuxExist flag it sets decides, together with MemoryVersion >=
' 27, whether the three lux rows exist (13 rows instead of 10) in every later step.
Imports DalnoMex
Imports System.Linq

Public Class Sys_Light
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Working copy of the parameters: filled from the buffer or the grid and written back to
    ''' either, so each transfer method both reads and overwrites it.
    ''' </summary>
    Public m_structSysLight As Sys_Light_Struct
    ''' <summary>
    ''' Display texts for a light selector: "None" followed by one entry per light output, rebuilt
    ''' on every InitializeTable call.
    ''' </summary>
    Protected m_strListLightsComboText As New List(Of String)

    ''' <summary>
    ''' Row indices of the first ten grid rows in ConvertDataFromStructureToDataTable and
    ''' UpdateStruct. The values must match the row order InsertDataToTableRows produces. The lux
    ''' rows continue the sequence as plain 10, 11 and 12.
    ''' </summary>
    Private Enum LightFields
        Sunrise = 0
        Sunset = 1
        SpikeDay = 2
        SpikeCycle = 3
        SpikeTime = 4
        SpikeAdd = 5
        Signal = 6
        SignalBefore = 7
        SignalDuring = 8
        Sensor = 9


    End Enum
    ''' <summary>
    ''' Set only in InitializeTable and False until then. When MemoryVersion &gt;= 27, it adds or
    ''' drops the three lux rows in row counts, grid building, struct updates and PrepareMDT.
    ''' </summary>
    Private SensorLuxExist As Boolean
    Sub New()
        m_intTableCommandID = 111
        MyBase._ShowColumnsHeader = False
        m_strTableName = ""

    End Sub

    ''' <summary>
    ''' The base initialization runs first because the devices groups manager used below is read
    ''' through MyBase.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Clearing first keeps repeated initializations from stacking duplicate entries. For
        ' example, with three light outputs and display name G, the list becomes None, G 1, G 2, G
        ' 3.
        m_strListLightsComboText.Clear()
        m_strListLightsComboText.Add("None")
        For i As Integer = 1 To MyBase.m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Output)
            m_strListLightsComboText.Add(MyBase.m_objDevicesGroupsManager.GroupNameForDisplay("Light", TypeOfIO.Output) & " " & CStr(i))
        Next

        ' Caches whether any lux sensor input is connected. Connecting a sensor later has no
        ' effect until InitializeTable runs again.
        SensorLuxExist = MyBase.m_objDevicesGroupsManager.AtLeastOneDeviceInGroupIsConnected("LightSensorLux", TypeOfIO.Input)
    End Sub

    ''' <summary>
    ''' Every field is handled with a size of 1, in a fixed sequence that is not the LightFields
    ''' order. Both branches must keep this sequence in line with the buffer layout for their memory
    ''' version.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Dim field_size As Integer = 1
        ' From version 27 on, the thirteen fields follow each other with no gap.
        If MyBase.MemoryVersion >= 27 Then

            Utilities.ElementConverterA(conv_buf, m_structSysLight.Sunrise, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.Sunset, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SpikeAdd, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.Signal, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.Sensor, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SignalBefore, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SignalDuring, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SpikeDay, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SpikeCycle, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SpikeTime, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.LightBandLux, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.IncreaseIntervalTime, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.DecreaseIntervalTime, data_direction, field_size)

        Else
            ' Stays 0 and fills the extra position between Sensor and SignalBefore in the layout
            ' used before version 27. Removing it would move every later field by one position.
            Dim zeroVar As Byte
            '===============================================================
            Utilities.ElementConverterA(conv_buf, m_structSysLight.Sunrise, data_direction, field_size) 'Byte
            Utilities.ElementConverterA(conv_buf, m_structSysLight.Sunset, data_direction, field_size) 'Byte
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SpikeAdd, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.Signal, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.Sensor, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, zeroVar, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SignalBefore, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SignalDuring, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SpikeDay, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SpikeCycle, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.SpikeTime, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.LightBandLux, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.IncreaseIntervalTime, data_direction, field_size)
            Utilities.ElementConverterA(conv_buf, m_structSysLight.DecreaseIntervalTime, data_direction, field_size)

        End If


    End Sub
    ''' <summary>
    ''' Adjusts the parameter definition rows for the current memory version and sensor state.
    ''' Exceptions are logged and reported as False instead of being thrown.
    ''' </summary>
    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Dim light_index As Int16 = 0
        Dim lights_text As String = "None"

        Try
            ' At memory version 6, all ten base light rows are removed from the definition.
            If MyBase.MemoryVersion = 6 Then
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_SunriseTime")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_SunsetTime")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_AllowSpikingDay")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_SpikeCycle")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_SpikeDur")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_SpikeIncAmount")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_SigLight")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_SigBeforeFeed")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_SigDuringFeed")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_SensorActive")
            End If
            ' lights_text is built as name=value pairs joined by "||", with no separator after the
            ' last pair. For example, two lights named G give "None=0||G 1=1||G 2=2". With no
            ' lights, the text is "None=0".
            If MyBase.m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Output) > 0 Then
                lights_text = lights_text & String.Format("=0{0}", "||")
                For light_index = 1 To MyBase.m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Output)
                    If light_index <> MyBase.m_objDevicesGroupsManager.MaxDevicesInGroup("Light", TypeOfIO.Output) Then
                        lights_text = lights_text & MyBase.m_objDevicesGroupsManager.GroupNameForDisplay("Light", TypeOfIO.Output) & " " & CStr(light_index) & "=" & light_index.ToString & "||"
                    Else
                        lights_text = lights_text & MyBase.m_objDevicesGroupsManager.GroupNameForDisplay("Light", TypeOfIO.Output) & " " & CStr(light_index) & "=" & light_index.ToString
                    End If
                Next
            Else
                lights_text = lights_text & "=0"
            End If


            ' Without a connected lux sensor, the three lux definitions are removed. This matches
            ' the 10-row layout chosen in SetRowsAndColsNum and the grid builders.
            If MyBase.MemoryVersion >= 27 And SensorLuxExist = False Then
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_LightBandLux")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_IncreaseIntervalTime")
                MyBase.RemoveRowMDTByFieldName("SysPar_Light_DecreaseIntervalTime")

            End If
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("Sys_Light", "PrepareMDT", 0, 0, ex.Message, 0, False, "", Nothing, RNBL_ERRORS_CODES.NO_ERROR, Nothing)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' The counts must match the rows added in ConvertDataFromStructureToDataTable: 10 base rows,
    ''' plus 3 lux rows only when MemoryVersion &gt;= 27 and a lux sensor is connected.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        MyBase.m_intTableTotalColumns = 2
        If MyBase.MemoryVersion >= 27 And SensorLuxExist Then
            MyBase.m_intTableTotalRows = 13
        Else
            MyBase.m_intTableTotalRows = 10
        End If

    End Sub

    ''' <summary>
    ''' Fills a stand-alone grid whose row index equals the LightFields value. Names go in through
    ''' AddData in row order 0 to 12, and values go into column 1 of those rows.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        dg_table.AddData("SysPar_Light_SunriseTime", LightFields.Sunrise, 0)
        dg_table.AddData("SysPar_Light_SunsetTime", LightFields.Sunset, 0)
        dg_table.AddData("SysPar_Light_AllowSpikingDay", LightFields.SpikeDay, 0)
        dg_table.AddData("SysPar_Light_SpikeCycle", LightFields.SpikeCycle, 0)
        dg_table.AddData("SysPar_Light_SpikeDur", LightFields.SpikeTime, 0)
        dg_table.AddData("SysPar_Light_SpikeIncAmount", LightFields.SpikeAdd, 0)
        dg_table.AddData("SysPar_Light_SigLight", LightFields.Signal, 0)
        dg_table.AddData("SysPar_Light_SigBeforeFeed", LightFields.SignalBefore, 0)
        dg_table.AddData("SysPar_Light_SigDuringFeed", LightFields.SignalDuring, 0)
        dg_table.AddData("SysPar_Light_SensorActive", LightFields.Sensor, 0)
        ' Rows 10 to 12 exist only under this condition. The same test guards the value writes
        ' below and the reads in UpdateStruct, so that no missing row is addressed.
        If MyBase.MemoryVersion >= 27 And SensorLuxExist Then
            dg_table.AddData("SysPar_Light_LightBandLux", 10, 0)
            dg_table.AddData("SysPar_Light_IncreaseIntervalTime", 11, 0)
            dg_table.AddData("SysPar_Light_DecreaseIntervalTime", 12, 0)
        End If

        dg_table.Item(LightFields.Sunrise, 1, -1) = m_structSysLight.Sunrise
        dg_table.Item(LightFields.Sunset, 1, -1) = m_structSysLight.Sunset
        dg_table.Item(LightFields.SpikeDay, 1, -1) = m_structSysLight.SpikeDay
        dg_table.Item(LightFields.SpikeCycle, 1, -1) = m_structSysLight.SpikeCycle
        dg_table.Item(LightFields.SpikeTime, 1, -1) = m_structSysLight.SpikeTime
        dg_table.Item(LightFields.SpikeAdd, 1, -1) = m_structSysLight.SpikeAdd
        dg_table.Item(LightFields.Signal, 1, -1) = m_structSysLight.Signal
        dg_table.Item(LightFields.SignalBefore, 1, -1) = m_structSysLight.SignalBefore
        dg_table.Item(LightFields.SignalDuring, 1, -1) = m_structSysLight.SignalDuring
        dg_table.Item(LightFields.Sensor, 1, -1) = m_structSysLight.Sensor
        If MyBase.MemoryVersion >= 27 And SensorLuxExist Then
            dg_table.Item(10, 1, -1) = m_structSysLight.LightBandLux
            dg_table.Item(11, 1, -1) = m_structSysLight.IncreaseIntervalTime
            dg_table.Item(12, 1, -1) = m_structSysLight.DecreaseIntervalTime
        End If


        ' Called after all values are in place, so the help array takes a snapshot of the freshly
        ' loaded values. CheckValidation restores rejected edits from that snapshot.
        MyBase.UpdateHelpArray(dg_table)
    End Sub


    ''' <summary>
    ''' Reverse of ConvertDataFromStructureToDataTable: reads column 1 by the same fixed row
    ''' indices. The lux fields keep their previous struct values when their rows are absent.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        m_structSysLight.Sunrise = dg_table.Item(LightFields.Sunrise, 1, -1)
        m_structSysLight.Sunset = dg_table.Item(LightFields.Sunset, 1, -1)
        m_structSysLight.SpikeDay = dg_table.Item(LightFields.SpikeDay, 1, -1)
        m_structSysLight.SpikeCycle = dg_table.Item(LightFields.SpikeCycle, 1, -1)
        m_structSysLight.SpikeTime = dg_table.Item(LightFields.SpikeTime, 1, -1)
        m_structSysLight.SpikeAdd = dg_table.Item(LightFields.SpikeAdd, 1, -1)
        m_structSysLight.Signal = dg_table.Item(LightFields.Signal, 1, -1)
        m_structSysLight.SignalBefore = dg_table.Item(LightFields.SignalBefore, 1, -1)
        m_structSysLight.SignalDuring = dg_table.Item(LightFields.SignalDuring, 1, -1)
        m_structSysLight.Sensor = dg_table.Item(LightFields.Sensor, 1, -1)
        If MyBase.MemoryVersion >= 27 And SensorLuxExist Then
            m_structSysLight.LightBandLux = dg_table.Item(10, 1, -1)
            m_structSysLight.IncreaseIntervalTime = dg_table.Item(11, 1, -1)
            m_structSysLight.DecreaseIntervalTime = dg_table.Item(12, 1, -1)
        End If

    End Sub

    ''' <summary>
    ''' Only the spike cycle and spike duration rows get bounds here. Every other row returns 0 and
    ''' 0 with an empty message. The field name is the part of the column-0 text before the first
    ''' ".", so "SysPar_Light_SpikeCycle.x" is matched as "SysPar_Light_SpikeCycle".
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Dim field_name() As String = dt_table.Rows(row_num)(0).ToString.Split(".")
        Select Case field_name(0)
            Case "SysPar_Light_SpikeCycle"
                ' Both spike cases replace the shared result object with a new one, so its Message
                ' is not the one reset above.
                m_objNumricMinMaxValue = GetSpikeCycleBoundaries(col_num, dt_table)
            Case "SysPar_Light_SpikeDur"
                m_objNumricMinMaxValue = GetSpykeDurationBoundaries(col_num, dt_table)

        End Select
        Return m_objNumricMinMaxValue
    End Function
    ''' <summary>
    ''' The spike cycle may not be shorter than the current spike duration. For example, a duration
    ''' of 15 gives the range 15 to 999. The filter pattern has no wildcards, so LIKE matches a
    ''' column-0 value exactly equal to the name.
    ''' </summary>
    Private Function GetSpikeCycleBoundaries(ByVal col_num As Integer, ByVal dt_table As DataTable) As NumricMinMaxValueObject
        Dim retValue As New NumricMinMaxValueObject
        Dim rowFilter As String
        rowFilter = String.Format("{0} LIKE '{1}'", dt_table.Columns(0).ColumnName, "SysPar_Light_SpikeDur")
        Dim row As DataRow = dt_table.Select(rowFilter).FirstOrDefault

        ' A grid without the duration row raises an exception, which is not caught here or in
        ' CheckValidation.
        If row Is Nothing Then
            Throw New System.Exception("Can not find PLATINUM_PRO_MDT.SysPar_Light_SpikeDur field in the data table.")
        End If
        retValue.MinValue = row.Item(1)

        retValue.MaxValue = 999
        Return retValue
    End Function

    ''' <summary>
    ''' The spike duration ranges from 0 up to the current spike cycle. For example, a cycle of 60
    ''' allows 0 to 60. This overload takes the grid wrapper and filters its inner DataTable.
    ''' </summary>
    Private Function GetSpykeDurationBoundaries(ByVal col_num As Integer, ByVal dt_table As datagridTable) As NumricMinMaxValueObject
        Dim retValue As New NumricMinMaxValueObject() With {
                                                               .MinValue = 0
                                                            }

        Dim rowFilter As String
        rowFilter = String.Format("{0} LIKE '{1}'", dt_table.ColumnName(0), "SysPar_Light_SpikeCycle")
        Dim row As DataRow = dt_table.TheDataTable.Select(rowFilter).FirstOrDefault

        If row Is Nothing Then
            Throw New System.Exception("Can not find PLATINUM_PRO_MDT.SysPar_Light_SpikeCycle field in the data table.")
        End If
        ' The bound is whatever the cycle row currently holds in column 1. An unsaved edit of the
        ' cycle therefore changes the duration limit at once.
        retValue.MaxValue = row.Item(1)
        Return retValue
    End Function
    ''' <summary>
    ''' Same rule as GetSpikeCycleBoundaries: the minimum is the current duration and the maximum is
    ''' 999. It reads through the grid wrapper instead of a DataTable.
    ''' </summary>
    Private Function GetSpykeCycleBoundaries(ByVal col_num As Integer, ByVal dt_table As datagridTable) As NumricMinMaxValueObject
        Dim retValue As New NumricMinMaxValueObject
        Dim rowFilter As String
        rowFilter = String.Format("{0} LIKE '{1}'", dt_table.ColumnName(0), "SysPar_Light_SpikeDur")
        Dim row As DataRow = dt_table.TheDataTable.Select(rowFilter).FirstOrDefault

        If row Is Nothing Then
            Throw New System.Exception("Can not find PLATINUM_PRO_MDT.SysPar_Light_SpikeDur field in the data table.")
        End If
        retValue.MinValue = row.Item(1)

        retValue.MaxValue = 999
        Return retValue
    End Function

    ''' <summary>
    ''' Overload chosen when a plain DataTable is passed, as in GetMinMaxValue and CheckValidation.
    ''' The rule is the same: 0 up to the current spike cycle.
    ''' </summary>
    Private Function GetSpykeDurationBoundaries(ByVal col_num As Integer, ByVal dt_table As DataTable) As NumricMinMaxValueObject
        Dim retValue As New NumricMinMaxValueObject() With {
                                                               .MinValue = 0
                                                            }
        Dim rowFilter As String
        rowFilter = String.Format("{0} LIKE '{1}'", dt_table.Columns(0), "SysPar_Light_SpikeCycle")
        Dim row As DataRow = dt_table.Select(rowFilter).FirstOrDefault

        If row Is Nothing Then
            Throw New System.Exception("Can not find PLATINUM_PRO_MDT.SysPar_Light_SpikeCycle field in the data table.")
        End If
        retValue.MaxValue = row.Item(1)
        Return retValue
    End Function


    ''' <summary>
    ''' Works on a copy of the table before the change. The copy receives either the new value or
    ''' the last accepted value from help_array, and the caller gets it through
    ''' CheckValidationChanges.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim MinValue As Object = 0
        Dim MaxValue As Object = 0
        Dim ret_val As New NumricMinMaxValueObject
        ' Copying keeps the caller's table unchanged. Only the returned copy reflects acceptance
        ' or rollback.
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OK
        m_objCheckValidationResult.ErrorMsg = ""
        ' If the default check fails, the cell in the copy is reset to the last accepted value and
        ' no range check is done.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.OK Then
            If help_array IsNot Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If
            Return m_objCheckValidationResult
        End If
        Dim field_name() As String = TableDataBeforeChange.Rows(row_num)(0).ToString.Split(".")
        Select Case field_name(0)
            ' Fixed ranges per field. The spike cycle and spike duration ranges instead come from
            ' each other's current values, as traced in the boundary functions.
            Case "SysPar_Light_SunriseTime", "SysPar_Light_SunsetTime"
                MaxValue = 99
                MinValue = 0
            Case "SysPar_Light_AllowSpikingDay"
                MaxValue = 999
                ' The spiking-day field is the only one here whose lower bound is negative.
                MinValue = -2
            Case "SysPar_Light_SpikeCycle"
                ret_val = GetSpikeCycleBoundaries(col_num, TableDataBeforeChange)
                MaxValue = ret_val.MaxValue
                MinValue = ret_val.MinValue

            Case "SysPar_Light_SpikeDur"
                ret_val = GetSpykeDurationBoundaries(col_num, TableDataBeforeChange)
                MaxValue = ret_val.MaxValue
                MinValue = ret_val.MinValue
            Case "SysPar_Light_SpikeIncAmount"
                MaxValue = 100
                MinValue = 0
            Case "SysPar_Light_SigBeforeFeed", "SysPar_Light_SigDuringFeed"
                MaxValue = 999
                MinValue = 0
            Case "SysPar_Light_LightBandLux"
                MaxValue = 10
                MinValue = 1
            Case "SysPar_Light_IncreaseIntervalTime", "SysPar_Light_DecreaseIntervalTime"
                MaxValue = 120
                MinValue = 1
            ' These two rows skip range checking. The value is stored in help_array and in the
            ' copy unchanged, and the method returns OK.
            Case "SysPar_Light_SigLight", "SysPar_Light_SensorActive"
                If help_array IsNot Nothing Then
                    help_array(row_num, col_num) = value
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                Return m_objCheckValidationResult
            ' Unlisted fields keep bounds of 0 and 0 and still go through the range check below.
            Case Else
        End Select
        ' On acceptance, help_array is updated too, so a later rejected edit of the same cell
        ' falls back to this value.
        If Utilities.CheckMinMaxValue(value, MinValue, MaxValue) Then
            If help_array IsNot Nothing Then
                help_array(row_num, col_num) = value
            End If
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        Else
            ' Rejection returns an OutOfRange code and a language key rather than a text. The cell
            ' goes back to its help_array value when one is kept.
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.OutOfRange
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            If help_array IsNot Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            End If
            Return m_objCheckValidationResult
        End If
        Return m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' Appends this table's rows to a grid shared with other tables, starting at the caller's
    ''' row_num. For system and hopper calibration table types, nothing is added and row_num stays
    ''' as it was.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional combo_strings As List(Of String) = Nothing)
        If Me.PlatinumType = TableType.SYSTEM_TYPE Or Me.PlatinumType = TableType.HOPPER_CALIBRATION_TYPE Then
            Exit Sub
        End If
        With dg_table

            ' Each row is added, its name is written in column 0, and its value in column 1. The
            ' value write passes row_num through Utilities.increase, and the next row's writes
            ' rely on this to address the following row. The order here must match the LightFields
            ' values.
            .AddRow()                  'Sunrise
            .Item(row_num, 0, -1) = "SysPar_Light_SunriseTime"
            .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.Sunrise
            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Light_SunsetTime"
            .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.Sunset
            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Light_AllowSpikingDay"
            .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.SpikeDay
            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Light_SpikeCycle"
            .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.SpikeCycle
            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Light_SpikeDur"
            .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.SpikeTime
            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Light_SpikeIncAmount"
            .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.SpikeAdd
            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Light_SigLight"
            .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.Signal
            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Light_SigBeforeFeed"
            .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.SignalBefore
            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Light_SigDuringFeed"
            .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.SignalDuring
            .AddRow()
            .Item(row_num, 0, -1) = "SysPar_Light_SensorActive"
            .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.Sensor
            ' Uses the same lux condition as the other builders, so the shared grid gets 10 or 13
            ' rows from this table.
            If MemoryVersion >= 27 And SensorLuxExist Then
                .AddRow()
                .Item(row_num, 0, -1) = "SysPar_Light_LightBandLux"
                .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.LightBandLux
                .AddRow()
                .Item(row_num, 0, -1) = "SysPar_Light_IncreaseIntervalTime"
                .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.IncreaseIntervalTime
                .AddRow()
                .Item(row_num, 0, -1) = "SysPar_Light_DecreaseIntervalTime"
                .Item(Utilities.increase(row_num), 1, -1) = m_structSysLight.DecreaseIntervalTime
            End If

        End With

    End Sub
    ''' <summary>
    ''' Reads by field name rather than by row index, so it works wherever InsertDataToTableRows
    ''' placed these rows in the shared grid. The lux fields are read only when their rows were
    ''' inserted.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)

        m_structSysLight.Sunrise = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_SunriseTime", 0, 0, Nothing)
        m_structSysLight.Sunset = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_SunsetTime", 0, 0, Nothing)

        m_structSysLight.SpikeDay = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_AllowSpikingDay", 0, 0, Nothing)
        m_structSysLight.SpikeCycle = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_SpikeCycle", 0, 0, Nothing)
        m_structSysLight.SpikeTime = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_SpikeDur", 0, 0, Nothing)
        m_structSysLight.SpikeAdd = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_SpikeIncAmount", 0, 0, Nothing)
        m_structSysLight.Signal = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_SigLight", 0, 0, Nothing)
        m_structSysLight.SignalBefore = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_SigBeforeFeed", 0, 0, Nothing)
        m_structSysLight.SignalDuring = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_SigDuringFeed", 0, 0, Nothing)
        m_structSysLight.Sensor = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_SensorActive", 0, 0, Nothing)
        If MemoryVersion >= 27 And SensorLuxExist Then
            m_structSysLight.LightBandLux = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_LightBandLux", 0, 0, Nothing)
            m_structSysLight.IncreaseIntervalTime = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_IncreaseIntervalTime", 0, 0, Nothing)
            m_structSysLight.DecreaseIntervalTime = Utilities.GetValueFromGridByName(dg_table, "SysPar_Light_DecreaseIntervalTime", 0, 0, Nothing)
        End If
    End Sub
End Class
