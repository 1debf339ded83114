' Holds the ventilation-level system parameters and moves them between three forms: the record
' that CopyData exchanges through conv_buf, the two-column grid the user edits, and the instance
' fields. Table_Version selects one of two layouts throughout. Versions below 2 have no wind chill
' enable, wind chill limit or RH effect values, and PrepareMDT removes their rows. Every Single
' value is kept in the fields in transmit form; it passes through DiffToView on the way into the
' grid and DiffToTransmit on the way back, while Byte and Short values pass unchanged.
' CheckValidation checks each cell edit against fixed limits or the boundary helpers, keyed on the
' part of column 0 before the first dot.
Imports DalnoMex

Public Class Sys_VentilationLevels
    Inherits cPlatinumProTable
    ''' <summary>
    ''' Declared in the order CopyDataVer1 sends them: four Byte fields, then four Short, then two
    ''' Single.
    ''' </summary>
    Dim m_intMaxlevels As Byte
    Dim m_intFirstTunnelLevel As Byte
    Dim m_intMaxFanToTunnel As Byte
    ''' <summary>
    ''' Fills the fourth Byte slot of the version 1 record, the slot that version 2 gives to
    ''' EnableWindChill, so the fields after it keep the same positions in both layouts.
    ''' </summary>
    Dim m_intDummy As Byte
    Dim m_intHighLevelDelay As Short
    Dim m_intLowLevelDelay As Short
    Dim m_intCycleTimeSec As Short
    Dim m_intTunnelExitDelay As Short
    Dim m_intDiffToExitTunnel As Single
    Dim m_intTOutToExitTunnel As Single

    'Ver 2 Data
    Dim m_intEnableWindChill As Byte
    ''' <summary>
    ''' The TOutToExitTunnel property reads and writes this field, so it is carried by both record
    ''' versions even though it is declared among the version 2 fields.
    ''' </summary>
    Dim m_intOutToExitTunnel As Single
    ''' <summary>
    ''' Like the other Single fields, held in transmit form; the grid shows DiffToView of it.
    ''' </summary>
    Dim m_intWindChillLimit As Single
    Dim m_intRHEffect As Single


    Public Sub New()
        ' Fixes this table's command ID at 103 and turns off the column header for its grid.
        Me.m_intTableCommandID = 103
        Me._ShowColumnsHeader = False
    End Sub

    Public Property FirstTunnelLevel() As Byte
        Get
            Return Me.m_intFirstTunnelLevel
        End Get
        Set(ByVal Value As Byte)
            Me.m_intFirstTunnelLevel = Value
        End Set
    End Property

    Public Property TunnelExitDelay() As Short
        Get
            Return Me.m_intTunnelExitDelay
        End Get
        Set(ByVal Value As Short)
            Me.m_intTunnelExitDelay = Value
        End Set
    End Property

    Public Property CycleTimeSec() As Short
        Get
            Return Me.m_intCycleTimeSec
        End Get
        Set(ByVal Value As Short)
            Me.m_intCycleTimeSec = Value
        End Set
    End Property

    Public Property Maxlevels() As Byte
        Get
            Return Me.m_intMaxlevels
        End Get
        Set(ByVal Value As Byte)
            Me.m_intMaxlevels = Value
        End Set
    End Property

    Public Property MaxFanToTunnel() As Byte
        Get
            Return Me.m_intMaxFanToTunnel
        End Get
        Set(ByVal Value As Byte)
            Me.m_intMaxFanToTunnel = Value
        End Set
    End Property

    Public Property DiffToExitTunnel() As Single
        Get
            Return Me.m_intDiffToExitTunnel
        End Get
        Set(ByVal Value As Single)
            Me.m_intDiffToExitTunnel = Value
        End Set
    End Property

    Public Property TOutToExitTunnel() As Single
        Get
            Return Me.m_intOutToExitTunnel
        End Get
        Set(ByVal Value As Single)
            Me.m_intOutToExitTunnel = Value
        End Set
    End Property


    'Ver 2
    Public Property EnableWindChill() As Byte

        Get
            ' Stored as a raw Byte. CheckValidation accepts any edit of this row without a range
            ' check, and UpdateStruct and UpdateStructFromDataTable convert it back with CByte.
            Return Me.m_intEnableWindChill
        End Get
        Set(ByVal Value As Byte)
            Me.m_intEnableWindChill = Value
        End Set
    End Property

    'Ver 2
    Public Property WindChillLimit() As Single

        Get
            Return Me.m_intWindChillLimit
        End Get
        Set(ByVal Value As Single)
            Me.m_intWindChillLimit = Value
        End Set
    End Property

    'Ver 2
    Public Property RHEffect() As Single

        Get
            Return Me.m_intRHEffect
        End Get
        Set(ByVal Value As Single)
            Me.m_intRHEffect = Value
        End Set
    End Property

    'Ver 1
    Public Property HighLevelDelay() As Short
        Get
            Return Me.m_intHighLevelDelay
        End Get
        Set(ByVal Value As Short)
            Me.m_intHighLevelDelay = Value
        End Set
    End Property

    'Ver 1
    Public Property LowLevelDelay() As Short
        Get
            Return Me.m_intLowLevelDelay
        End Get
        Set(ByVal Value As Short)
            Me.m_intLowLevelDelay = Value
        End Set
    End Property


    ''' <summary>
    ''' Only forwards both arguments to the base class.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
    End Sub

    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)

        ' Uses >= rather than = so that any version above 2 also takes the version 2 layout;
        ' versions 0 and 1 take the version 1 layout.
        If Me.Table_Version >= 2 Then
            CopyDataVer2(data_direction)
        Else
            CopyDataVer1(data_direction)
        End If

    End Sub


    ''' <summary>
    ''' Version 1 record: every field goes through ElementConverterA on the shared conv_buf in this
    ''' fixed sequence, so moving a call or changing a field's type shifts every field after it.
    ''' </summary>
    Public Sub CopyDataVer1(ByVal data_direction As DataDirection)

        ElementConverterA(Me.conv_buf, Me.Maxlevels, data_direction)
        ElementConverterA(Me.conv_buf, Me.FirstTunnelLevel, data_direction)
        ElementConverterA(Me.conv_buf, Me.MaxFanToTunnel, data_direction)
        ' The field is passed directly rather than through a property; it keeps the slot filled so
        ' that HighLevelDelay and the fields after it stay aligned.
        ElementConverterA(Me.conv_buf, Me.m_intDummy, data_direction)
        ElementConverterA(Me.conv_buf, Me.HighLevelDelay, data_direction)
        ElementConverterA(Me.conv_buf, Me.LowLevelDelay, data_direction)
        ElementConverterA(Me.conv_buf, Me.CycleTimeSec, data_direction)
        ElementConverterA(Me.conv_buf, Me.TunnelExitDelay, data_direction)
        ElementConverterA(Me.conv_buf, Me.DiffToExitTunnel, data_direction)
        ElementConverterA(Me.conv_buf, Me.TOutToExitTunnel, data_direction)

    End Sub

    ''' <summary>
    ''' The first ten calls match version 1 type for type, so a version 2 record is the version 1
    ''' layout plus two trailing Singles, with the spare byte reused.
    ''' </summary>
    Public Sub CopyDataVer2(ByVal data_direction As DataDirection)

        ElementConverterA(Me.conv_buf, Me.Maxlevels, data_direction)
        ElementConverterA(Me.conv_buf, Me.FirstTunnelLevel, data_direction)
        ElementConverterA(Me.conv_buf, Me.MaxFanToTunnel, data_direction)
        ' Takes the position that CopyDataVer1 fills with m_intDummy.
        ElementConverterA(Me.conv_buf, Me.EnableWindChill, data_direction)
        ElementConverterA(Me.conv_buf, Me.HighLevelDelay, data_direction)
        ElementConverterA(Me.conv_buf, Me.LowLevelDelay, data_direction)
        ElementConverterA(Me.conv_buf, Me.CycleTimeSec, data_direction)
        ElementConverterA(Me.conv_buf, Me.TunnelExitDelay, data_direction)
        ElementConverterA(Me.conv_buf, Me.DiffToExitTunnel, data_direction)
        ElementConverterA(Me.conv_buf, Me.TOutToExitTunnel, data_direction)
        ' These two Singles exist only in version 2 and come after all the fields the versions
        ' share.
        ElementConverterA(Me.conv_buf, Me.WindChillLimit, data_direction)
        ElementConverterA(Me.conv_buf, Me.RHEffect, data_direction)

    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 holds the field name and column 1 holds the value.
        Me.m_intTableTotalColumns = 2

        ' The row counts match the highest indices that ConvertDataFromStructureToDataTable
        ' writes: rows 0 to 8 for version 1, and rows 0 to 13 for version 2, where two of those
        ' rows are blank.
        If Table_Version < 2 Then
            Me.m_intTableTotalRows = 9
        Else
            Me.m_intTableTotalRows = 14
        End If

    End Sub

    Public Overrides Function PrepareMDT(ByVal SelectedLanguage As Lang, Optional ByVal isWeb As Boolean = False) As Boolean

        Try

            ' The version 1 record has no wind chill or RH effect fields, so their three rows are
            ' dropped from the MDT; in this method only an exception makes the result False.
            If Table_Version < 2 Then
                Me.RemoveRowMDTByFieldName("SysPar_VentLvls_EnableWindChill")
                Me.RemoveRowMDTByFieldName("SysPar_VentLvls_WindChillLimit")
                Me.RemoveRowMDTByFieldName("SysPar_VentLvls_RHEffect")
            End If

            Return True

        Catch ex As Exception
            ' The exception is logged with the class and method names and two zero codes, and the
            ' caller gets False instead of the exception.
            Utilities.WriteErrorToFile("Sys_VentilationLevels", "PrepareMDT", 0, 0, ex.Message)
            Return False
        End Try

    End Function


    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        ' Only version exactly 1 takes this branch; every other version, including 0, is written
        ' in the 14-row layout.
        If Me.Table_Version = 1 Then

            dg_table(0, 1) = Me.Maxlevels
            dg_table(1, 1) = Me.CycleTimeSec
            dg_table(2, 1) = Me.HighLevelDelay
            dg_table(3, 1) = Me.LowLevelDelay
            dg_table(4, 1) = Me.FirstTunnelLevel
            dg_table(5, 1) = Me.MaxFanToTunnel
            dg_table(6, 1) = Me.m_intTunnelExitDelay
            ' Single values are shown through DiffToView, so the grid holds display values, not
            ' the stored transmit form.
            dg_table(7, 1) = DiffToView(Me.DiffToExitTunnel)
            dg_table(8, 1) = DiffToView(Me.TOutToExitTunnel)

        Else

            ' Rows 0 and 5 get empty strings, and UpdateStruct never reads either row back.
            dg_table(0, 1) = ""
            dg_table(1, 1) = Me.Maxlevels
            dg_table(2, 1) = Me.CycleTimeSec
            dg_table(3, 1) = Me.HighLevelDelay
            dg_table(4, 1) = Me.LowLevelDelay
            dg_table(5, 1) = ""
            dg_table(6, 1) = Me.FirstTunnelLevel
            dg_table(7, 1) = Me.MaxFanToTunnel
            dg_table(8, 1) = Me.m_intTunnelExitDelay
            dg_table(9, 1) = DiffToView(Me.DiffToExitTunnel)
            dg_table(10, 1) = DiffToView(Me.TOutToExitTunnel)
            dg_table(11, 1) = Me.EnableWindChill
            dg_table(12, 1) = DiffToView(Me.WindChillLimit)
            dg_table(13, 1) = DiffToView(Me.RHEffect)

        End If


        ' help_array is what CheckValidation restores a rejected cell from, so it is refreshed
        ' here from the grid just filled.
        Me.UpdateHelpArray(dg_table)
    End Sub


    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        If Me.Table_Version = 1 Then

            ' CByte and CShort throw on text that is not numeric or is out of range; for example,
            ' CByte of "300" raises an OverflowException, so range checks must run before this.
            Me.Maxlevels = CByte(dg_table(0, 1))
            Me.FirstTunnelLevel = CByte(dg_table(4, 1))
            Me.MaxFanToTunnel = CByte(dg_table(5, 1))
            ' CSng first turns the cell text into a number, and DiffToTransmit then takes it back
            ' to the stored form, the reverse direction of the DiffToView used when filling the
            ' grid.
            Me.DiffToExitTunnel = DiffToTransmit(CSng(dg_table(7, 1)))
            Me.TOutToExitTunnel = DiffToTransmit(CSng(dg_table(8, 1)))
            Me.HighLevelDelay = CShort(dg_table(2, 1))
            Me.LowLevelDelay = CShort(dg_table(3, 1))
            Me.CycleTimeSec = CShort(dg_table(1, 1))
            Me.m_intTunnelExitDelay = CShort(dg_table(6, 1))

        Else

            ' Rows 0 and 5 head the groups, as ConvertDataFromStructureToDataTable shows them.
            Me.Maxlevels = CByte(dg_table(1, 1))
            Me.CycleTimeSec = CShort(dg_table(2, 1))
            Me.HighLevelDelay = CShort(dg_table(3, 1))
            Me.LowLevelDelay = CShort(dg_table(4, 1))
            Me.FirstTunnelLevel = CByte(dg_table(6, 1))
            Me.MaxFanToTunnel = CByte(dg_table(7, 1))
            Me.m_intTunnelExitDelay = CShort(dg_table(8, 1))
            Me.DiffToExitTunnel = DiffToTransmit(CSng(dg_table(9, 1)))
            Me.TOutToExitTunnel = DiffToTransmit(CSng(dg_table(10, 1)))

            'Ver2
            Me.EnableWindChill = CByte(dg_table(11, 1))
            Me.WindChillLimit = DiffToTransmit(CSng(dg_table(12, 1)))
            Me.RHEffect = DiffToTransmit(CSng(dg_table(13, 1)))


        End If


    End Sub


    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject

        ' Any version below 2, including 0, uses the version 1 limits; version 2 and above also
        ' get limits for the wind chill limit and RH effect rows.
        If Table_Version < 2 Then	   'Just for Ver 1

            Return GetMinMaxValueVer1(row_num, col_num, dt_table)
        Else
            Return GetMinMaxValueVer2(row_num, col_num, dt_table)
        End If

    End Function

    Public Function GetMinMaxValueVer1(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable) As NumricMinMaxValueObject

        Dim retVal As Object = 0
        Dim DefaultVal As Object = 0

        ' These are the defaults returned for any row not named in the Select below: limits "0"
        ' and "0" and an empty message.
        Me.m_objNumricMinMaxValue.MaxValue = CStr(0)
        Me.m_objNumricMinMaxValue.MinValue = CStr(0)
        Me.m_objNumricMinMaxValue.Message = ""

        ' The key is the column 0 text before the first dot; for "SysPar_VentLvls_RHEffect.x" it
        ' is "SysPar_VentLvls_RHEffect", and text with no dot is used whole.
        Dim strChkTbl() As String = CStr(dt_table.Rows(row_num).Item(0)).Split(CChar("."))
        Select Case strChkTbl(0)

            Case "SysPar_VentLvls_TunExitDifBelowTun"
                ' The helper returns a new object that replaces m_objNumricMinMaxValue, so the
                ' defaults set above apply only when no case matches.
                Me.m_objNumricMinMaxValue = GetSysLevelsOfVentTunnelExitDiffBelowTunnelBoundaries()

            Case "SysPar_VentLvls_TunExitOutDifFromTun"
                Me.m_objNumricMinMaxValue = GetSysLevelsOfVentTunnelExitOutTempDiffFromTunnelBoundaries()

        End Select

        Return Me.m_objNumricMinMaxValue

    End Function

    Public Function GetMinMaxValueVer2(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable) As NumricMinMaxValueObject

        Me.m_objNumricMinMaxValue.MaxValue = CStr(0)
        Me.m_objNumricMinMaxValue.MinValue = CStr(0)
        Me.m_objNumricMinMaxValue.Message = ""

        ' Same key rule as in GetMinMaxValueVer1, with two more cases for the version 2 rows.
        Dim strChkTbl() As String = CStr(dt_table.Rows(row_num).Item(0)).Split(CChar("."))
        Select Case strChkTbl(0)

            Case "SysPar_VentLvls_TunExitDifBelowTun"
                Me.m_objNumricMinMaxValue = GetSysLevelsOfVentTunnelExitDiffBelowTunnelBoundaries()

            Case "SysPar_VentLvls_TunExitOutDifFromTun"
                Me.m_objNumricMinMaxValue = GetSysLevelsOfVentTunnelExitOutTempDiffFromTunnelBoundaries()

            ' These two cases exist only here, because version 1 grids have no such rows.
            Case "SysPar_VentLvls_WindChillLimit"
                Me.m_objNumricMinMaxValue = GetSysLevelsOfVentWindChillLimitBoundaries()

            Case "SysPar_VentLvls_RHEffect"
                Me.m_objNumricMinMaxValue = GetSysLevelsOfVentRHEffectBoundaries()

        End Select

        Return Me.m_objNumricMinMaxValue

    End Function

    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult

        Dim objNumricMinMaxValue As NumricMinMaxValueObject
        Dim lowerLimit As Single = 0
        Dim highLimit As Single = 0

        ' Works on a copy of the data from before the change, so the caller's table stays
        ' untouched and gets back either the new value or the restored one.
        Me.m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        Me.m_objCheckValidationResult.ErrorCode = 0
        Me.m_objCheckValidationResult.ErrorMsg = ""

        ' A value that fails CheckDefaultValidation is replaced with the help_array value, and the
        ' range checks below are skipped.
        If CheckDefaultValidation(value) <> 0 Then
            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
            Return Me.m_objCheckValidationResult
        End If

        ' Uses the same key rule as GetMinMaxValue, read from the copied table rather than from a
        ' separate one.
        Select Case CStr(Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(0)).Split(CChar("."))(0)

            ' Example: a value of "0" on this row falls below the lower limit of 1 and is
            ' rejected.
            Case "SysPar_VentLvls_MaxLvlVent".ToString
                highLimit = 30
                lowerLimit = 1

            Case "SysPar_VentLvls_FirstTunLvl".ToString
                highLimit = 30
                lowerLimit = 0

            Case "SysPar_VentLvls_MaxFansSwTun".ToString
                highLimit = 50
                lowerLimit = 0

            ' Both delay rows share the range 10 to 300, so "5" is rejected and "10" is accepted.
            Case "SysPar_VentLvls_IncLvlDelayTime", "SysPar_VentLvls_DecLvlDelayTime"
                highLimit = 300
                lowerLimit = 10

            ' The cycle time may be 0, unlike the delay rows.
            Case "SysPar_VentLvls_FanCycleTime"
                highLimit = 9999
                lowerLimit = 0

            Case "SysPar_VentLvls_TunExitDelay"
                highLimit = 300
                lowerLimit = 1

            ' The limits come from the same helper that GetMinMaxValue uses, turned from the
            ' stored strings into Singles so that the displayed range and the enforced range
            ' agree.
            Case "SysPar_VentLvls_TunExitDifBelowTun"
                objNumricMinMaxValue = GetSysLevelsOfVentTunnelExitDiffBelowTunnelBoundaries()
                highLimit = CSng(objNumricMinMaxValue.MaxValue)
                lowerLimit = CSng(objNumricMinMaxValue.MinValue)

            Case "SysPar_VentLvls_TunExitOutDifFromTun"
                objNumricMinMaxValue = GetSysLevelsOfVentTunnelExitOutTempDiffFromTunnelBoundaries()
                highLimit = CSng(objNumricMinMaxValue.MaxValue)
                lowerLimit = CSng(objNumricMinMaxValue.MinValue)

            Case "SysPar_VentLvls_WindChillLimit"
                objNumricMinMaxValue = GetSysLevelsOfVentWindChillLimitBoundaries()
                highLimit = CSng(objNumricMinMaxValue.MaxValue)
                lowerLimit = CSng(objNumricMinMaxValue.MinValue)

            Case "SysPar_VentLvls_RHEffect"
                objNumricMinMaxValue = GetSysLevelsOfVentRHEffectBoundaries()
                highLimit = CSng(objNumricMinMaxValue.MaxValue)
                lowerLimit = CSng(objNumricMinMaxValue.MinValue)

            ' The enable value is accepted as typed with no range check; it is written to
            ' help_array and to the result, and the method returns early.
            Case "SysPar_VentLvls_EnableWindChill"
                If help_array IsNot Nothing Then help_array(row_num, col_num) = value
                Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
                Return Me.m_objCheckValidationResult

        End Select

        ' Rows that match no case reach this check with both limits still 0.
        If Not (CheckMinMaxValue(value, lowerLimit, highLimit)) Then
            ' When help_array is Nothing, a rejected value is not written, so the copy keeps the
            ' value it had before the change.
            If help_array IsNot Nothing Then Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = help_array(row_num, col_num)
        Else
            ' An accepted value is also stored in help_array, so a later rejection on this cell
            ' restores this value rather than the original one.
            If help_array IsNot Nothing Then help_array(row_num, col_num) = value
            Me.m_objCheckValidationResult.CheckValidationChanges.Rows(row_num).Item(col_num) = value
        End If

        ' ErrorCode and ErrorMsg keep the 0 and empty values set at the start, because nothing in
        ' this method sets them again; a rejection shows only as the restored cell.
        Return Me.m_objCheckValidationResult

    End Function

    ''' <summary>
    ''' The limits are 0.5 and 20 passed through DiffToView, the same conversion the grid uses, so
    ''' they compare against the values the user sees.
    ''' </summary>
    Private Function GetSysLevelsOfVentTunnelExitDiffBelowTunnelBoundaries() As NumricMinMaxValueObject
        Dim objNumricMinMaxValue As New NumricMinMaxValueObject

        objNumricMinMaxValue.MaxValue = DiffToView(20)
        objNumricMinMaxValue.MinValue = DiffToView(0.5)
        Return objNumricMinMaxValue

    End Function

    Private Function GetSysLevelsOfVentTunnelExitOutTempDiffFromTunnelBoundaries() As NumricMinMaxValueObject
        Dim objNumricMinMaxValue As New NumricMinMaxValueObject

        ' The range is symmetric, from -50 to 50, both passed through DiffToView.
        objNumricMinMaxValue.MaxValue = DiffToView(50.0)
        objNumricMinMaxValue.MinValue = DiffToView(-50.0)
        Return objNumricMinMaxValue

    End Function

    Private Function GetSysLevelsOfVentWindChillLimitBoundaries() As NumricMinMaxValueObject
        Dim objNumricMinMaxValue As New NumricMinMaxValueObject

        ' The range runs from 0 to 20, both passed through DiffToView.
        objNumricMinMaxValue.MaxValue = DiffToView(20)
        objNumricMinMaxValue.MinValue = DiffToView(0)
        Return objNumricMinMaxValue

    End Function

    Private Function GetSysLevelsOfVentRHEffectBoundaries() As NumricMinMaxValueObject
        Dim objNumricMinMaxValue As New NumricMinMaxValueObject

        ' The range runs from 0 to 2, both passed through DiffToView.
        objNumricMinMaxValue.MaxValue = DiffToView(2)
        objNumricMinMaxValue.MinValue = DiffToView(0)
        Return objNumricMinMaxValue

    End Function

    ''' <summary>
    ''' Adds one grid row per parameter, with its name in column 0 and its value in column 1.
    ''' row_num is ByRef, so the caller gets back the index as Utilities.increase leaves it and can
    ''' keep adding rows after this block.
    ''' </summary>
    Public Overrides Sub InsertDataToTableRows(ByRef dg_table As datagridTable, ByRef row_num As Integer, ByRef combo_row_index As Integer, ByRef header_row_index As Integer, ByRef Decimal_row_index As Integer, Optional ByVal combo_strings As List(Of String) = Nothing)

        With dg_table

            ' Version 1 lists the tunnel settings before the delays, which is a different order
            ' from the version 2 branch below.
            If Table_Version < 2 Then

                dg_table.AddRow()
                ' The name is written at row_num, and the value at the index that
                ' Utilities.increase(row_num) yields, which also moves row_num on for the next
                ' pair.
                .Item(row_num, 0) = "SysPar_VentLvls_MaxLvlVent" : .Item(Utilities.increase(row_num), 1) = Me.Maxlevels
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_FirstTunLvl" : .Item(Utilities.increase(row_num), 1) = Me.FirstTunnelLevel
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_MaxFansSwTun" : .Item(Utilities.increase(row_num), 1) = Me.MaxFanToTunnel
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_TunExitDifBelowTun" : .Item(Utilities.increase(row_num), 1) = DiffToView(DiffToExitTunnel)
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_TunExitOutDifFromTun" : .Item(Utilities.increase(row_num), 1) = DiffToView(TOutToExitTunnel)

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_IncLvlDelayTime" : .Item(Utilities.increase(row_num), 1) = Me.HighLevelDelay
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_DecLvlDelayTime" : .Item(Utilities.increase(row_num), 1) = Me.LowLevelDelay
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_FanCycleTime" : .Item(Utilities.increase(row_num), 1) = Me.CycleTimeSec
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_TunExitDelay" : .Item(Utilities.increase(row_num), 1) = Me.m_intTunnelExitDelay
            Else

                ' Twelve rows and no blank group rows, with the three version 2 parameters last.
                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_MaxLvlVent" : .Item(Utilities.increase(row_num), 1) = Me.Maxlevels

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_FanCycleTime" : .Item(Utilities.increase(row_num), 1) = Me.CycleTimeSec

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_IncLvlDelayTime" : .Item(Utilities.increase(row_num), 1) = Me.HighLevelDelay

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_DecLvlDelayTime" : .Item(Utilities.increase(row_num), 1) = Me.LowLevelDelay


                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_FirstTunLvl" : .Item(Utilities.increase(row_num), 1) = Me.FirstTunnelLevel

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_MaxFansSwTun" : .Item(Utilities.increase(row_num), 1) = Me.MaxFanToTunnel

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_TunExitDelay" : .Item(Utilities.increase(row_num), 1) = Me.m_intTunnelExitDelay

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_TunExitDifBelowTun" : .Item(Utilities.increase(row_num), 1) = DiffToView(Me.DiffToExitTunnel)

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_TunExitOutDifFromTun" : .Item(Utilities.increase(row_num), 1) = DiffToView(Me.TOutToExitTunnel)

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_EnableWindChill" : .Item(Utilities.increase(row_num), 1) = Me.EnableWindChill

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_WindChillLimit" : .Item(Utilities.increase(row_num), 1) = DiffToView(Me.WindChillLimit)

                dg_table.AddRow()
                .Item(row_num, 0) = "SysPar_VentLvls_RHEffect" : .Item(Utilities.increase(row_num), 1) = DiffToView(Me.RHEffect)

            End If


        End With

    End Sub

    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)


        ' readonly_direct is never assigned before these calls, so it goes in as 0.
        Dim readonly_direct As Integer

        ' Each value is found by its name in column 0, so this method works for either row order
        ' that InsertDataToTableRows uses.
        If Table_Version < 2 Then
            ' The same CByte and CShort overflow rules apply here as in UpdateStruct.
            Me.Maxlevels = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_MaxLvlVent", 0, readonly_direct))
            Me.FirstTunnelLevel = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_FirstTunLvl", 0, readonly_direct))
            Me.MaxFanToTunnel = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_MaxFansSwTun", 0, readonly_direct))
            Me.DiffToExitTunnel = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_TunExitDifBelowTun", 0, readonly_direct)))
            Me.TOutToExitTunnel = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_TunExitOutDifFromTun", 0, readonly_direct)))
            Me.HighLevelDelay = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_IncLvlDelayTime", 0, readonly_direct))
            Me.LowLevelDelay = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_DecLvlDelayTime", 0, readonly_direct))
            Me.CycleTimeSec = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_FanCycleTime", 0, readonly_direct))
            Me.TunnelExitDelay = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_TunExitDelay", 0, readonly_direct))
        Else

            Me.Maxlevels = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_MaxLvlVent", 0, readonly_direct))
            Me.FirstTunnelLevel = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_FirstTunLvl", 0, readonly_direct))
            Me.MaxFanToTunnel = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_MaxFansSwTun", 0, readonly_direct))
            ' Read only in version 2, because version 1 grids have no EnableWindChill row.
            Me.EnableWindChill = CByte(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_EnableWindChill", 0, readonly_direct))
            Me.DiffToExitTunnel = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_TunExitDifBelowTun", 0, readonly_direct)))
            Me.TOutToExitTunnel = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_TunExitOutDifFromTun", 0, readonly_direct)))
            Me.HighLevelDelay = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_IncLvlDelayTime", 0, readonly_direct))
            Me.LowLevelDelay = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_DecLvlDelayTime", 0, readonly_direct))
            Me.CycleTimeSec = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_FanCycleTime", 0, readonly_direct))
            Me.TunnelExitDelay = CShort(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_TunExitDelay", 0, readonly_direct))

            ' The Single rows go through DiffToTransmit, which matches the DiffToView used when
            ' InsertDataToTableRows filled them.
            Me.WindChillLimit = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_WindChillLimit", 0, readonly_direct)))
            Me.RHEffect = DiffToTransmit(CSng(Utilities.GetValueFromGridByName(dg_table, "SysPar_VentLvls_RHEffect", 0, readonly_direct)))

        End If


    End Sub


End Class
