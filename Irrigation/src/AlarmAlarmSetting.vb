' Loads, shows and edits ten alarm settings. Each setting has an irrigation-stop byte, a
' dosing-stop byte, an alarm-active byte and a delay in seconds. CopyData moves the values between
' conv_buf and the structure. ConvertDataFromStructureToDataTable fills a 10-row, 5-column grid
' from the structure, and UpdateStruct reads the grid back into the structure. CheckValidation
' checks each edited cell against help_array, which is filled by UpdateHelpArray after the grid is
' loaded and updated on each accepted edit, so the grid must be loaded before edits are checked.
Imports System.Runtime.CompilerServices
Imports SolnoLio
Imports DalnoMex

Public Class AlarmAlarmSetting
    Inherits cIrriProTable

    Const ALARM_SETTING_ITEMS As Integer = 10

    ''' <summary>
    ''' The structure is held As Object, so stop_irri, stop_fert, alarm and delay are looked up by
    ''' late binding at run time rather than checked when compiled.
    ''' </summary>
    Private m_structAlarmSettings As Object = New AlarmAlarmSettingsData(ALARM_SETTING_ITEMS)

    ''' <summary>
    ''' The four arrays are parallel, and index i in each belongs to alarm setting i (row i of the
    ''' grid).
    ''' </summary>
    Private Structure AlarmAlarmSettingsData
        Public stop_irri() As Byte
        Public stop_fert() As Byte
        Public alarm() As Byte
        Public delay() As UInt32

        ''' <summary>
        ''' Sizes all four arrays to Qty elements, indexed 0 to Qty-1. With ALARM_SETTING_ITEMS that
        ''' gives indices 0 to 9.
        ''' </summary>
        Public Sub New(ByVal Qty As Byte)
            ReDim stop_irri(0 To Qty - 1)
            ReDim stop_fert(0 To Qty - 1)
            ReDim alarm(0 To Qty - 1)
            ReDim delay(0 To Qty - 1)
        End Sub
    End Structure

    ''' <summary>
    ''' Grid column order differs from the field order in the structure: alarm is column 4 after
    ''' delay, but CopyData handles alarm before delay.
    ''' </summary>
    Const DESCRIPTION_COL As Byte = 0
    Const IRRIGATION_COL As Byte = 1
    Const DOSE_COL As Byte = 2
    Const DELAY_COL As Byte = 3
    Const ALARM_ACTIVE_COL As Byte = 4

    Dim m_objStruct(ALARM_SETTING_ITEMS, 5) As Byte


    ''' <summary>
    ''' The description column shows one language key per row, and row i uses entry i. The list must
    ''' hold at least ALARM_SETTING_ITEMS entries, or ConvertDataFromStructureToDataTable throws and
    ''' logs the error.
    ''' </summary>
    Dim AlarmSettingsItems As New List(Of String)(New String() {
                                                "LangKey_HighFlow",
                                                "LangKey_LowFlow",
                                                "LangKey_NoFlow",
                                                "LangKey_DosingChannelLeak",
                                                "LangKey_DosingChannelFault",
                                                "LangKey_ExtPause",
                                                "LangKey_DosingBoosterProt",
                                                "LangKey_LowPressure",
                                                "LangKey_RuError",
                                                "LangKey_HostError"})
    Const EXT_PAUSE_ROW_INDEX As Byte = 5


    ''' <summary>
    ''' The command ID and table version are fixed here, before InitializeTable is called.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 32
        m_enumTableVersion = TableVersion.v1
    End Sub

    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        ' The whole table is one record, so the record size and the total data size are both the
        ' size of the structure.
        struct_size = Utilities.sizeof(m_structAlarmSettings)
        m_intRecordSize = struct_size
        m_intTotalTableDataSize = m_intRecordSize
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        ' Offset 1 is used rather than 0, the same start the EC/pH definition table uses after its
        ' header byte.
        Dim iStart As Integer = 1

        ' The same offset variable is passed to every call, so the buffer is walked item by item
        ' (stop_irri, stop_fert, alarm, delay for item 0, then item 1 and so on) rather than array
        ' by array.
        For i As Integer = 0 To ALARM_SETTING_ITEMS - 1

            Utilities.ElementConverter(conv_buf, m_structAlarmSettings.stop_irri(i), data_direction, iStart, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structAlarmSettings.stop_fert(i), data_direction, iStart, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structAlarmSettings.alarm(i), data_direction, iStart, IsBigEndian)
            Utilities.ElementConverter(conv_buf, m_structAlarmSettings.delay(i), data_direction, iStart, IsBigEndian)

        Next
    End Sub


    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean
        Try
            Return True
        Catch ex As Exception
            Utilities.WriteErrorToFile("AlarmSettings", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try
    End Function

    Public Overrides Sub SetRowsAndColsNum()
        ' Five columns (description, irrigation, dose, delay, alarm active) by ten rows, one row
        ' per alarm setting.
        m_intTableTotalColumns = 5
        m_intTableTotalRows = ALARM_SETTING_ITEMS
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)
        Try

            Dim i As Integer
            For i = 0 To ALARM_SETTING_ITEMS - 1

                dg_table.AddData(AlarmSettingsItems(i), i, DESCRIPTION_COL)
                dg_table.AddData(m_structAlarmSettings.stop_irri(i), i, IRRIGATION_COL)

                dg_table.AddData(m_structAlarmSettings.stop_fert(i), i, DOSE_COL)

                ' The delay is stored as a UInt32 count of seconds but shown as text through
                ' FromSecondsToMM99SS59. UpdateStruct turns it back with FromTimeToNum.
                dg_table.AddData(Utilities.FromSecondsToMM99SS59(m_structAlarmSettings.delay(i)), i, DELAY_COL)

                dg_table.AddData(m_structAlarmSettings.alarm(i), i, ALARM_ACTIVE_COL)

            Next
            ' Takes a copy of the loaded grid into help_array. CheckValidation uses it to restore
            ' a cell when an edit is rejected.
            UpdateHelpArray(dg_table)

        Catch ex As Exception
            Utilities.WriteErrorToFile("AlarmSettings", "ConvertDataFromStructureToDataTable", m_intControllerID, m_intTableCommandID, ex.ToString())
        End Try
    End Sub

    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Try
            Dim i As Integer
            For i = 0 To ALARM_SETTING_ITEMS - 1
                ' Grid values are converted to Byte on assignment. A value that does not fit, such
                ' as 300, throws. The exception is logged and AbortTransmit is set, and rows
                ' already written keep their new values.
                m_structAlarmSettings.stop_irri(i) = dg_table.Item(i, IRRIGATION_COL)
                m_structAlarmSettings.stop_fert(i) = dg_table.Item(i, DOSE_COL)
                m_structAlarmSettings.delay(i) = Utilities.FromTimeToNum(dg_table.Item(i, DELAY_COL))
                m_structAlarmSettings.alarm(i) = dg_table.Item(i, ALARM_ACTIVE_COL)

            Next

        Catch ex As Exception
            Utilities.WriteErrorToFile("AlarmSettings", "UpdateStruct", m_intControllerID, m_intTableCommandID, ex.ToString())
            AbortTransmit = True
        End Try
    End Sub

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim column_index As Object = 0
        Dim row_index As Object = 0


        m_objCheckValidationResult.Reset(TableDataBeforeChange)
        ' The result is reset to the pre-edit table first, so each return below reports only this
        ' cell's outcome.
        If CheckDefaultValidation(value) <> CheckValidErrorCodes.NO_ERROR Then
            Return m_objCheckValidationResult
        End If

        'special hadnle when value is empty
        If value.ToString = "" Then
            ' An empty entry is not an error. The cell is just put back to its last accepted value
            ' from help_array.
            m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        Select Case col_num

            Case Else
                ' Or does not short-circuit, so CheckMinus and IsNumeric are both always
                ' evaluated. The delay column holds minutes and seconds as text.
                If Utilities.CheckMinus(value) = False Or (col_num <> DELAY_COL And IsNumeric(value) = False) Then
                    m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
                    Return m_objCheckValidationResult
                End If

        End Select


        ' An accepted value goes both into the result and into help_array, so the next rejected or
        ' empty edit in this cell falls back to it.
        m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        help_array(row_num, col_num) = value

        Return m_objCheckValidationResult
    End Function

    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        ' No limits are given for any cell: minimum and maximum are both 0 with an empty message.
        ' The same field object is overwritten and returned on every call.
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""
        Return m_objNumricMinMaxValue
    End Function

End Class
