' Holds one curtain calibration record and moves it between a byte buffer, a typed structure and a
' two-column grid. InitializeTable must run first: it picks a version 1 structure (six fields) or
' a version 2 structure (versions 2 and 3, which add PositionAccuracy) and sets the record size
' from it. CopyData then reads or writes the structure's fields through conv_buf in a fixed order,
' depending on the direction passed in. The grid methods map the fields to rows 0 to 5, plus row 6
' when the version is at least 2 and VentMode is not 1. CheckValidation checks each edited cell
' against a range looked up by the row's name.
Imports DalnoMex


Public Class Sys_CurtainCalibration
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Typed as Object so it can hold either structure version, and every member access on it is
    ''' resolved at run time. It stays Nothing until InitializeTable assigns it.
    ''' </summary>
    Private Sys_structCurtainCalibration As Object
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 249
        _ShowColumnsHeader = False
    End Sub
    'Sys_CurtainCalibration
    Public Property Position_Accuracy As Byte
        Get
            Return Sys_structCurtainCalibration.PositionAccuracy
        End Get
        Set(value As Byte)
            Sys_structCurtainCalibration.PositionAccuracy = value
        End Set
    End Property
    ''' <summary>
    ''' Holds the value in transmit units: callers convert with TempToTransmit before setting it and
    ''' with TempToView when showing it.
    ''' </summary>
    Public Property Close_Below_Out_Temp As Single
        Get
            Return Sys_structCurtainCalibration.CloseBelowOutTemp
        End Get
        Set(ByVal value As Single)
            Sys_structCurtainCalibration.CloseBelowOutTemp = value
        End Set
    End Property


    ''' <summary>
    ''' Holds the numeric form made by Utilities.FromTimeToNum, not the displayed time text.
    ''' </summary>
    Public Property From_Time As Short
        Get
            Return Sys_structCurtainCalibration.FromTime
        End Get
        Set(ByVal value As Short)
            Sys_structCurtainCalibration.FromTime = value
        End Set
    End Property


    Public Property To_Time As Short
        Get
            Return Sys_structCurtainCalibration.ToTime
        End Get
        Set(ByVal value As Short)
            Sys_structCurtainCalibration.ToTime = value
        End Set
    End Property


    Public Property Curtain_Step As Byte
        Get
            Return Sys_structCurtainCalibration.CurtainStep
        End Get
        Set(ByVal value As Byte)
            Sys_structCurtainCalibration.CurtainStep = value
        End Set
    End Property


    Public Property Power_Up_Calib As Byte
        Get
            Return Sys_structCurtainCalibration.PowerUpCalib
        End Get
        Set(ByVal value As Byte)
            Sys_structCurtainCalibration.PowerUpCalib = value
        End Set
    End Property


    Public Property Prox2_Edge As Byte
        Get
            Return Sys_structCurtainCalibration.Prox2Edge
        End Get
        Set(ByVal value As Byte)
            Sys_structCurtainCalibration.Prox2Edge = value
        End Set
    End Property

    ''' <summary>
    ''' The base initialization runs first, and Table_Version is only read after it. The whole table
    ''' is a single record, so the total data size equals the record size.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        Select Case Table_Version
            Case 1
                Sys_structCurtainCalibration = New Sys_CurtainCalibration_Struct_Ver1
            Case 2, 3
                Sys_structCurtainCalibration = New Sys_CurtainCalibration_Struct_Ver2
        End Select
        ' The version 2 structure has one more Byte field than version 1, so its record size comes
        ' out larger.
        m_intRecordSize = Utilities.sizeof(Me.Sys_structCurtainCalibration)
        m_intTotalTableDataSize = CInt(m_intRecordSize)
    End Sub

    ''' <summary>
    ''' Versions other than 1, 2 and 3 copy nothing.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
            Case 2, 3
                CopyDataVer2(data_direction)
            Case Else
                Exit Sub
        End Select
    End Sub

    ''' <summary>
    ''' The field order here matches the order of calls in CopyDataVer2, and the two must change
    ''' together.
    ''' </summary>
    Private Structure Sys_CurtainCalibration_Struct_Ver2
        Dim CloseBelowOutTemp As Single
        Dim FromTime As Short
        Dim ToTime As Short
        Dim CurtainStep As Byte
        Dim PowerUpCalib As Byte
        Dim Prox2Edge As Byte
        Dim PositionAccuracy As Byte

    End Structure

    ''' <summary>
    ''' Same layout as version 2 but without PositionAccuracy, matching the six calls in
    ''' CopyDataVer1.
    ''' </summary>
    Private Structure Sys_CurtainCalibration_Struct_Ver1
        Dim CloseBelowOutTemp As Single
        Dim FromTime As Short
        Dim ToTime As Short
        Dim CurtainStep As Byte
        Dim PowerUpCalib As Byte
        Dim Prox2Edge As Byte

    End Structure


    Sub CopyDataVer1(ByVal data_direction As DataDirection)
        ' Starts at 1, not 0. The same variable is handed to each converter call in field order,
        ' so the call order sets the buffer layout.
        Dim offset = 1
        Try
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.CloseBelowOutTemp, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.FromTime, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.ToTime, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.CurtainStep, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.PowerUpCalib, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.Prox2Edge, data_direction, offset)
        Catch ex As Exception
            ' The new exception carries only this version-specific message, not ex.
            Throw New Exception("In Sys Curtain Calibration CopyData Ver1")
        End Try
    End Sub


    Sub CopyDataVer2(ByVal data_direction As DataDirection)
        Dim offset = 1
        Try
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.CloseBelowOutTemp, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.FromTime, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.ToTime, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.CurtainStep, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.PowerUpCalib, data_direction, offset)
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.Prox2Edge, data_direction, offset)
            ' Comes last, after Prox2Edge, the same place it takes in the version 2 structure.
            Utilities.ElementConverterA(conv_buf, Sys_structCurtainCalibration.PositionAccuracy, data_direction, offset)
        Catch ex As Exception
            Throw New Exception("In Sys Curtain Calibration CopyData Ver2")
        End Try
    End Sub


    ''' <summary>
    ''' Reads cells by row name rather than by index and writes through the properties. Times go
    ''' through FromTimeToNum and the temperature through TempToTransmit, the same conversions
    ''' UpdateStruct uses.
    ''' </summary>
    Public Overrides Sub UpdateStructFromDataTable(ByRef dg_table As datagridTable)
        From_Time = Utilities.FromTimeToNum(Utilities.GetValueFromGridByName(dg_table, "SysPar_Curts_FromTime"))
        To_Time = Utilities.FromTimeToNum(Utilities.GetValueFromGridByName(dg_table, "SysPar_Curts_ToTime"))
        Curtain_Step = Utilities.GetValueFromGridByName(dg_table, "SysPar_Curts_NumStepsVentCalibration")
        Power_Up_Calib = Utilities.GetValueFromGridByName(dg_table, "SysPar_Curts_VentCalobratePowerUp")
        Prox2_Edge = Utilities.GetValueFromGridByName(dg_table, "SysPar_Curts_Prox2_Edge")
        Close_Below_Out_Temp = TempToTransmit(Utilities.GetValueFromGridByName(dg_table, "SysPar_Curts_Close_Below_Out_Temp"))
        ' Uses the same condition that gives the grid its seventh row in SetRowsAndColsNum.
        If Table_Version >= 2 AndAlso VentMode <> 1 Then Position_Accuracy = Utilities.GetValueFromGridByName(dg_table, "CurtainCalib_PositionAccuracy")
    End Sub


    ''' <summary>
    ''' The If/Else that follows always assigns the row count. For example, version 1 gives 6 rows,
    ''' version 3 with VentMode 1 gives 6, and version 2 with VentMode 0 gives 7.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        If Table_Version = 1 Then m_intTableTotalRows = 6
        If Table_Version >= 2 And VentMode <> 1 Then
            m_intTableTotalRows = 7
        Else
            m_intTableTotalRows = 6
        End If
        m_intTableTotalColumns = 2
    End Sub

    ''' <summary>
    ''' Values go to column 1 in a fixed row order that UpdateStruct reads back by index.
    ''' UpdateHelpArray runs after filling, so help_array holds the shown values that
    ''' CheckValidation restores on a rejected edit.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, ByVal SelectedLanguage As DalnoMex.Lang)
        dg_table.Item(0, 1) = Utilities.FromNumToTime(Sys_structCurtainCalibration.FromTime)
        dg_table.Item(1, 1) = Utilities.FromNumToTime(Sys_structCurtainCalibration.ToTime)
        dg_table.Item(2, 1) = Sys_structCurtainCalibration.CurtainStep
        dg_table.Item(3, 1) = Sys_structCurtainCalibration.PowerUpCalib
        dg_table.Item(4, 1) = Sys_structCurtainCalibration.Prox2Edge
        dg_table.Item(5, 1) = TempToView(Sys_structCurtainCalibration.CloseBelowOutTemp, True)
        If Table_Version >= 2 AndAlso VentMode <> 1 Then
            dg_table.Item(6, 1) = Sys_structCurtainCalibration.PositionAccuracy
        End If
        UpdateHelpArray(dg_table)
    End Sub

    ''' <summary>
    ''' This is the index-based inverse of ConvertDataFromStructureToDataTable, so the row numbers
    ''' here must follow that method's order. It writes the structure directly and never sets
    ''' AbortTransmit.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Sys_structCurtainCalibration.FromTime = Utilities.FromTimeToNum(dg_table.Item(0, 1))
        Sys_structCurtainCalibration.ToTime = Utilities.FromTimeToNum(dg_table.Item(1, 1))
        Sys_structCurtainCalibration.CurtainStep = dg_table.Item(2, 1)
        ' Only this row is converted explicitly with CByte. The others rely on implicit conversion
        ' from the cell value.
        Sys_structCurtainCalibration.PowerUpCalib = CByte(dg_table.Item(3, 1))
        Sys_structCurtainCalibration.Prox2Edge = dg_table.Item(4, 1)
        Sys_structCurtainCalibration.CloseBelowOutTemp = TempToTransmit(dg_table.Item(5, 1))
        If Table_Version >= 2 AndAlso VentMode <> 1 Then
            Sys_structCurtainCalibration.PositionAccuracy = dg_table.Item(6, 1)
        End If
    End Sub

    ''' <summary>
    ''' Works on a copy of the table as it was before the change. The checked cell ends up holding
    ''' either the new value or the earlier value from help_array.
    ''' </summary>
    Public Overrides Function CheckValidation(ByVal value As String, ByVal row_num As Integer, ByVal col_num As Integer, ByVal TableDataBeforeChange As DataTable) As CheckValidationResult
        Dim minValue As Object = 0
        Dim maxValue As Object = 0
        Dim objMinMaxValueForTempDiff = New NumricMinMaxValueObject
        m_objCheckValidationResult.CheckValidationChanges = TableDataBeforeChange.Copy
        m_objCheckValidationResult.ErrorCode = 0
        m_objCheckValidationResult.ErrorMsg = ""

        'validate default validations of the table.
        If CheckDefaultValidation(value) Then
            ' When the default validation catches the value, the previous value is restored and
            ' the result returns with ErrorCode still 0.
            m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = help_array(row_num, col_num)
            Return m_objCheckValidationResult
        End If

        ' The key is the column 0 text up to the first dot, so "SysPar_Curts_Prox2_Edge.x" selects
        ' the Prox2 case. Both the SysPar_Curts_ and the CurtainCalib_ names are accepted.
        Select Case m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(0).ToString.Split(".")(0)
            Case "SysPar_Curts_Close_Below_Out_Temp", "CurtainCalib_CloseBelowOutTemp"
                Dim objCloseBelowOutTempRange = GetCloseBelowOutTempBoundaries()
                minValue = objCloseBelowOutTempRange.MinValue
                maxValue = objCloseBelowOutTempRange.MaxValue

            ' 0 to 255 is the full Byte range of these fields.
            Case "SysPar_Curts_VentCalobratePowerUp", "CurtainCalib_PowerUp", "CurtainCalib_PositionAccuracy"
                minValue = 0
                maxValue = 255

            ' Times are accepted without a range check.
            Case "SysPar_Curts_FromTime", "SysPar_Curts_ToTime", _
            "CurtainCalib_ToTime", "CurtainCalib_FromTime"
                ' The value is stored and returned with no error code.
                If help_array IsNot Nothing Then
                    help_array(row_num, col_num) = value
                End If
                m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = value
                Return m_objCheckValidationResult

            ' Step counts from 0 to 99 are allowed; for example, 100 is rejected and the cell
            ' reverts.
            Case "SysPar_Curts_NumStepsVentCalibration", "CurtainCalib_Steps"
                minValue = 0
                maxValue = 99
            Case "SysPar_Curts_Prox2_Edge", "CurtainCalib_Prox2Edge"
                minValue = 0
                maxValue = 50

            ' Unlisted rows keep the starting bounds of 0 and 0.
            Case Else

        End Select

        ' An accepted value updates both help_array and the result table. A rejected value sets a
        ' general error with a language key message and restores the cell from help_array, when
        ' help_array exists.
        If Utilities.CheckMinMaxValue(value, minValue, maxValue) Then
            If help_array IsNot Nothing Then
                help_array(row_num, col_num) = value
            End If
            m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = value

        Else
            m_objCheckValidationResult.ErrorCode = CheckValidErrorCodes.General_Error
            m_objCheckValidationResult.ErrorMsg = "LangKey_CheckValidMsg"
            If help_array IsNot Nothing Then
                m_objCheckValidationResult.CheckValidationChanges.Rows.Item(row_num).Item(col_num) = help_array(row_num, col_num)
            End If
        End If

        Return m_objCheckValidationResult
    End Function

    ''' <summary>
    ''' The limits of -20 and 50 are converted with TempToView, so the range the user sees is in the
    ''' same units as the displayed temperature.
    ''' </summary>
    Private Function GetCloseBelowOutTempBoundaries() As NumricMinMaxValueObject
        Dim objMinMaxValue = New NumricMinMaxValueObject
        Dim minValue = -20
        Dim maxValue = 50
        objMinMaxValue.MinValue = TempToView(minValue, False)
        objMinMaxValue.MaxValue = TempToView(maxValue, False)
        Return objMinMaxValue
    End Function

    ''' <summary>
    ''' Only the outdoor temperature row gets non-zero limits. That case replaces
    ''' m_objNumricMinMaxValue with the new object from GetCloseBelowOutTempBoundaries, so later
    ''' calls reset the fields of that object.
    ''' </summary>
    Public Overrides Function GetMinMaxValue(ByVal row_num As Integer, ByVal col_num As Integer, ByVal dt_table As DataTable, ByVal UserUnitSettings As Object) As NumricMinMaxValueObject
        m_objNumricMinMaxValue.MaxValue = 0
        m_objNumricMinMaxValue.MinValue = 0
        m_objNumricMinMaxValue.Message = ""

        Dim result As String = dt_table.Rows.Item(row_num).Item(0).ToString.Split(".")(0)

        Select Case result
            Case "SysPar_Curts_Close_Below_Out_Temp", "CurtainCalib_CloseBelowOutTemp"
                m_objNumricMinMaxValue = GetCloseBelowOutTempBoundaries()
            Case Else

        End Select

        Return (m_objNumricMinMaxValue)
    End Function
End Class
