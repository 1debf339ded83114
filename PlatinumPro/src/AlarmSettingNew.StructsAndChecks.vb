' Holds the record layouts for alarm-setting rows and the grid logic of the alarm-setting table.
' UpdateStructVer12Layer walks MListStructAlarmSetting and copies each displayed record's grid
' value back into it, converting the value according to the record's Title and Type.
' CheckValidation edits a copy of the table as it was before the change. It rejects blank or
' non-numeric input by restoring the value cached in help_array, and raises a linked row when the
' new value exceeds it. GetMinMaxValue supplies matching bounds, taking some rows' minimum from
' the rows they are linked to. PrepareMDT removes metadata rows whose field name contains
' "Advanced" when AlarmMode is 0.
Imports DalnoMex

Partial Public Class AlarmSettingNew
    Inherits cPlatinumProTable


#Region "_"
    ''' <summary>
    ''' Every structure in this region has the same six fields and differs only in the enum used for
    ''' Type. In UpdateStructVer12Layer, fields with these names drive the update: Title picks the
    ''' unit conversion, row indexes dg_table, and only records with IsDisplay = 1 are updated.
    ''' </summary>
    Structure AlarmSettingStruct
        Dim Type As EnumAlarmSetting
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Short
        Dim IsDisplay As Short
        Dim Row As Byte
    End Structure
    Structure AlarmSettingStructVer3
        Dim Type As EnumAlarmSettingTableVer3
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Short
        Dim IsDisplay As Short
        Dim Row As Byte
    End Structure
    Structure AlarmSettingStructVer4
        Public Type As EnumAlarmSettingTableVer4
        Public Num As Integer
        Public Value As Single
        Public Title As Short
        Public IsDisplay As Short
        Public Row As Byte
    End Structure
    Structure AlarmSettingStructVer5
        Dim Type As EnumAlarmSettingTableVer5
        Dim Num As Int32
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    ''' <summary>
    ''' The Layers variants pair a version with its own _Layers enum but keep the same fields in the
    ''' same order.
    ''' </summary>
    Structure AlarmSettingStructVer5Layers
        Dim Type As EnumAlarmSettingTableVer5_Layers
        Dim Num As Int32
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer6
        Dim Type As EnumAlarmSettingTableVer6
        Dim Num As Int32
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer6Layers
        Dim Type As EnumAlarmSettingTableVer6_Layers
        Dim Num As Int32
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer7
        Dim Type As EnumAlarmSettingTableVer7
        Dim Num As Int32
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer7Layers
        Dim Type As EnumAlarmSettingTableVer7_Layers
        Dim Num As Int32
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer8
        Dim Type As EnumAlarmSettingTableVer8
        Dim Num As Int32
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer8Layers
        Dim Type As EnumAlarmSettingTableVer8_Layers
        Dim Num As Int32
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer9
        Dim Type As EnumAlarmSettingTableVer9
        Dim Num As Int32
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer9Layers
        Dim Type As EnumAlarmSettingTableVer9_Layers
        Dim Num As Int32
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    ''' <summary>
    ''' From Ver10 on, Num is declared Integer instead of Int32; both are the same 32-bit type, so
    ''' the field layout does not change.
    ''' </summary>
    Structure AlarmSettingStructVer10
        Dim Type As EnumAlarmSettingTableVer10
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure

    Structure AlarmSettingStructVer10Layers
        Dim Type As EnumAlarmSettingTableVer10_Layers
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer11
        Dim Type As EnumAlarmSettingTableVer11
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer11Layers
        Dim Type As EnumAlarmSettingTableVer11_Layers
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer12
        Dim Type As EnumAlarmSettingTableVer12
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
    Structure AlarmSettingStructVer12Layers
        Dim Type As EnumAlarmSettingTableVer12_Layers
        Dim Num As Integer
        Dim Value As Single
        Dim Title As Int16
        Dim IsDisplay As Int16
        Dim row As Byte
    End Structure
#End Region

#Region "Table Specific"

#Region "specific for Alarm setting 3 V"

#Region "Table Specific"

#End Region

#End Region

#Region "specific for Alarm setting 6 V"

#Region "Table Specific"
#End Region
    
#End Region

#End Region

    ''' <summary>
    ''' Values read from dg_table are converted into the units used for transmission and stored in
    ''' each record's Value; AbortTransmit reports a failure to the caller.
    ''' </summary>
    Public Sub UpdateStructVer12Layer(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try

            ' The Int16 counter limits the loop to 32,767 records; past that, the increment throws
            ' and the Catch sets AbortTransmit.
            For i As Int16 = 0 To MListStructAlarmSetting.Count - 1

                ' The record is changed in the shared _mObjAlarmSettingParameters and stored back
                ' into the list after the Select; that write-back is what keeps the change.
                _mObjAlarmSettingParameters = MListStructAlarmSetting(i)
                'check if the row should not be display and not trasmit

                If MListStructAlarmSetting(i).IsDisplay <> 1 Then Continue For
                ' Title picks the conversion. HEADER records keep the Value already in the list,
                ' and any Title not listed is written back unchanged.
                Select Case _mObjAlarmSettingParameters.Title
                    Case modConsts.DEVICE_TITLE.TYPE
                        Select Case MListStructAlarmSetting(i).Type
                            Case EnumAlarmSettingTableVer12_Layers.AlarmDiffFromAvgTempForSensorAlarm, _
                                    EnumAlarmSettingTableVer12_Layers.SmallDiffFromAvgTempForSensorAlarm
                                ' The two average-temperature difference alarms are converted with
                                ' WeightToTransmit, not with a temperature conversion.
                                _mObjAlarmSettingParameters.Value = WeightToTransmit(dg_table(_mObjAlarmSettingParameters.row))
                            Case EnumAlarmSettingTableVer12_Layers.ActionLowAirPressureAlarmForStartFan, EnumAlarmSettingTableVer12_Layers.ActionLowAirPressureAlarmForStopFan
                                _mObjAlarmSettingParameters.Value = PsiToTransmit(dg_table(_mObjAlarmSettingParameters.row))
                            Case Else
                                _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row)
                        End Select



                    Case modConsts.DEVICE_TITLE.HEADER
                    Case modConsts.DEVICE_TITLE.COMBO
                        _mObjAlarmSettingParameters.Value = dg_table(_mObjAlarmSettingParameters.row)

                    Case modConsts.DEVICE_TITLE.TIME
                        ' Both branches call FromTimeToNum, so Type makes no difference to the
                        ' result for TIME records.
                        Select Case _mObjAlarmSettingParameters.Type
                            Case EnumAlarmSettingTableVer12_Layers.ActionTimeOutAlarmForStartFan, EnumAlarmSettingTableVer12_Layers.ActionTimeOutAlarmForStopFan
                                _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row))
                            Case Else
                                _mObjAlarmSettingParameters.Value = Utilities.FromTimeToNum(dg_table(_mObjAlarmSettingParameters.row))

                        End Select

                    Case modConsts.DEVICE_TITLE.TEMP
                        _mObjAlarmSettingParameters.Value = TempToTransmit(dg_table(_mObjAlarmSettingParameters.row))

                    Case modConsts.DEVICE_TITLE.DIFF
                        _mObjAlarmSettingParameters.Value = DiffToTransmit(dg_table(_mObjAlarmSettingParameters.row))
                End Select

                ' Records skipped by IsDisplay never reach this line and keep their old Value.
                MListStructAlarmSetting(i) = _mObjAlarmSettingParameters

            Next

        Catch ex As Exception
            ' The error is logged and sets AbortTransmit. Records after the failing one are left
            ' unchanged, and those before it stay updated.
            AbortTransmit = True
            Utilities.WriteErrorToFile("NewAlaramSetting", "UpdateStruct", m_intControllerID, 0, ex.ToString)

        End Try
    End Sub


    ''' <summary>
    ''' Edits are made on a copy of TableDataBeforeChange, which is returned in
    ''' m_objCheckValidationResult. help_array holds the last accepted value for each cell and is
    ''' used to undo rejected input.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, col_num As Integer, TableDataBeforeChange As DataTable) As CheckValidationResult
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy()

        Dim _error_code As CheckValidErrorCodes = CheckValidErrorCodes.Default
        m_objCheckValidationResult.ErrorCode = _error_code
        m_objCheckValidationResult.ErrorMsg = ""
        ' The row key is the first-column text before its first dot; for example,
        ' "Alarmset_Advanced_HighLowPressureDiff.x" gives "Alarmset_Advanced_HighLowPressureDiff".
        Dim FirstLevelLocation As String = CStr(m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(0)).Split(".")(0)
        Dim error_code As CheckValidErrorCodes = CheckDefaultValidation(value)
        ' A value that fails the default check returns before anything is written to the copy or
        ' to help_array.
        If error_code <> CheckValidErrorCodes.Default Then
            Return m_objCheckValidationResult
        End If
        ' Blank input puts back the cached value and returns without updating help_array.
        If value.ToString = "" Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If
        ' Or evaluates both checks. If either one fails, the cached value is restored the same way
        ' as for blank input.
        If Utilities.CheckMinus(value) = False Or IsNumeric(value) = False Then
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If
        Select Case FirstLevelLocation
            Case "Alarmset_Advanced_FirstDayCurveForOverflow"
                ' The row two below is compared using Val. For example, if value is 30 and that
                ' row holds 25, the row is raised to 30; if it holds 40, it is left as it is.
                Dim LastDayWithoutMalFunction As Object = TableDataBeforeChange.Rows(row_num + 2)(col_num)
                If Val(value) > Val(LastDayWithoutMalFunction) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 2)(col_num) = value
                End If

                'check if the last day is most then first day and if yes change it to this value 
            Case "Alarmset_Advanced_HighLowPressureDiff"
                ' The row directly below follows the same rule: it is raised to value only when
                ' value is larger. This keeps it at or above this row, matching the minimum that
                ' GetMinMaxValue gives Alarmset_Advanced_ShutdownPressureDiff.
                Dim ShutDownPressureDiff As Object = TableDataBeforeChange.Rows(row_num + 1)(col_num)
                If Val(value) > Val(ShutDownPressureDiff) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num + 1)(col_num) = value

                End If

    
        End Select

        ' The accepted value goes into both the copy and help_array, so a later rejected edit of
        ' this cell falls back to it.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num)(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function
    ''' <summary>
    ''' Preparing the metadata for the alarm setting
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As Lang, Optional isWeb As Boolean = False) As Boolean
        ' Returns True when nothing fails. If an exception occurs, only its message is logged and
        ' False is returned.
        Try

            If _mObjAlarmsAdvancedSettings.AlarmMode = 0 Then
                ' DataTable.Select returns a separate array, so removing rows inside the loop does
                ' not disturb the enumeration.
                Dim QueryAdvancedRows() As DataRow = MetadataTable.Select(String.Format("{0} Like '%{1}%'", "FieldName", "Advanced"))
                For Each vRow As DataRow In QueryAdvancedRows
                    MetadataTable.Rows.Remove(vRow)
                Next

            End If

            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("AlarmSettingNew", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try

    End Function
 

    ''' <summary>
    ''' Bounds are written into the shared m_objNumricMinMaxValue, which is reset on each call. Any
    ''' cell name not listed below therefore gets 0 for both MinValue and MaxValue and an empty
    ''' Message.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(row_num As Integer, col_num As Integer, dt_table As DataTable, UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        ' The match is against the whole first-column value, unlike CheckValidation, which uses
        ' only the part before the first dot.
        Dim CellName As Object = dt_table.Rows(row_num)(0)
    
        Select Case CellName
            Case "Alarmset_Advanced_LastDayCurveForOverflow"
                m_objNumricMinMaxValue.MaxValue = 999
                ' The last day cannot go below the first day. For example, if the first day in the
                ' grid is 14, the allowed range is 14 to 999; CheckValidation keeps the last day
                ' at or above the first day from the other side.
                m_objNumricMinMaxValue.MinValue = CInt(Utilities.GetValueFromGridByName(dt_table, "Alarmset_Advanced_FirstDayCurveForOverflow"))
            Case "Alarmset_Advanced_Silo1LowFeedAlarm", "Alarmset_Advanced_Silo2LowFeedAlarm",
                "Alarmset_Advanced_Silo3LowFeedAlarm", "Alarmset_Advanced_Silo4LowFeedAlarm",
                 "Alarmset_Advanced_Silo5LowFeedAlarm", "Alarmset_Advanced_Silo6LowFeedAlarm",
                  "Alarmset_Advanced_Silo7LowFeedAlarm", "Alarmset_Advanced_Silo8LowFeedAlarm"

                m_objNumricMinMaxValue.MinValue = 0
                ' Limits are given in internal units and passed through the view conversions, so
                ' the displayed bounds follow the user's units.
                m_objNumricMinMaxValue.MaxValue = WeightToView(20000)
            Case "Alarmset_Advanced_TempForCircuitBreakerAlarm"
                m_objNumricMinMaxValue.MinValue = TempToView(0.5, True)
                m_objNumricMinMaxValue.MaxValue = TempToView(70)

            Case "Alarmset_SensorLowTempRange"
                m_objNumricMinMaxValue.MinValue = TempToView(-20)
                m_objNumricMinMaxValue.MaxValue = TempToView(10)
            Case "Alarmset_SensorHighTempRange"
                m_objNumricMinMaxValue.MinValue = TempToView(40)
                m_objNumricMinMaxValue.MaxValue = TempToView(50)
            Case "Alarmset_SensorAlarmDiffFromLowAlarm", "Alarmset_SensorAlarmDiffFromHighAlarm"
                m_objNumricMinMaxValue.MinValue = DiffToView(0)
                m_objNumricMinMaxValue.MaxValue = DiffToView(30)
            Case "Alarmset_Advanced_HighLowPressureDiff"

                m_objNumricMinMaxValue.MinValue = PsiToView(0)
                m_objNumricMinMaxValue.MaxValue = PsiToView(400000)
            Case "Alarmset_Advanced_ShutdownPressureDiff"
                ' The minimum is the HighLowPressureDiff value exactly as it appears in the grid,
                ' with no PsiToView call, while the maximum is converted with PsiToView.
                m_objNumricMinMaxValue.MinValue = Convert.ToDecimal(Utilities.GetValueFromGridByName(dt_table, "Alarmset_Advanced_HighLowPressureDiff"))
                m_objNumricMinMaxValue.MaxValue = PsiToView(400000)

 

        End Select

        ' Each call returns the same shared object, so a caller that keeps it will see it change
        ' on the next call.
        Return m_objNumricMinMaxValue
    End Function
End Class
