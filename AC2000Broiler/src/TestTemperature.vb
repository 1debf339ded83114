' Shows six raw temperature readings as a grid of sensor number, converted value, and that value
' with the sensor's calibration added from a related TestTemperatureHelper. InitializeTable
' replaces the helper created in the constructor with the shared related object, so it should run
' before the grid is built. Only Table_Version 1 is handled: CopyData,
' ConvertDataFromStructureToDataTable and UpdateStruct do nothing for any other version.
Imports SolnoLio

Imports DalnoMex
Public Class TestTemperature
    Inherits cAC2000Table
    Public Temp_Struct As test_Temp_Struct

    Private m_objTestTempHelper As TestTemperatureHelper
    Private m_objConfiguration As Configuration
    Public Sub New()
        m_intTableCommandID = 55
        Temp_Struct.init()
        m_objTestTempHelper = New TestTemperatureHelper
    End Sub
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, _
    Optional RelatedObjects As List(Of Object) = Nothing)

        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)

        m_objTestTempHelper = CreateObjectReference("TestTemperatureHelper", True, True)
        m_objConfiguration = CreateObjectReference("Configuration", True, True)

    End Sub
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case Table_Version
            Case 1
                CopyDataVer1(data_direction)
                Exit Select

        End Select

    End Sub
    ''' <summary>
    ''' Starts at offset 1 of conv_buf and converts the six Shorts in order using the controller's
    ''' byte order.
    ''' </summary>
    Private Sub CopyDataVer1(ByVal data_direction As DataDirection)
        Dim i As Integer

        offset = 1
        For i = 0 To Temp_Struct.Temp.Length - 1
            ElementConverter(conv_buf, Temp_Struct.Temp(i), data_direction, offset, IsBigEndian)
        Next
    End Sub
    ''' <summary>
    ''' UpdateDataGridVer1 fills the third column with the converted value plus that sensor's
    ''' calibration.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 3 'column 1: sensor number, 2: current value , 3: default value
        m_intTableTotalRows = 6 'all sensors
    End Sub

    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)

        Select Case Table_Version
            Case 1
                UpdateDataGridVer1(dg_table)
                Exit Select

        End Select
    End Sub
    ''' <summary>
    ''' Raw readings outside a valid window show Disabled and N/A. Type 8 accepts 25 to 1020 and
    ''' other controllers accept 10 to 1020, so raw 15 is disabled on type 8 only. Row i reads
    ''' Calib(i + 1), so the first sensor uses Calib(1).
    ''' </summary>
    Private Sub UpdateDataGridVer1(ByRef dg_table As datagridTable)
        Dim i As Integer

        For i = 0 To m_intTableTotalRows - 1
            dg_table(i, 0, -1) = i + 1
            If ControllerType = 8 Then
                If Temp_Struct.Temp(i) < 25 Then
                    dg_table(i, 1, -1) = "LangKey_Disabled"
                    dg_table(i, 2, -1) = DalnoMex.Utilities.LANG_KEY_NA
                ElseIf Temp_Struct.Temp(i) > 1020 Then
                    dg_table(i, 1, -1) = "LangKey_Disabled"
                    dg_table(i, 2, -1) = DalnoMex.Utilities.LANG_KEY_NA
                Else
                    dg_table(i, 1, -1) = Me.TempToView(Me.A_D_Temp_AC2000HP(Temp_Struct.Temp(i)))
                    dg_table(i, 2, -1) = Me.TempToView(Me.A_D_Temp_AC2000HP(Temp_Struct.Temp(i)) + m_objTestTempHelper.CalibrationTemperature.Calib(i + 1))
                End If
            Else
                If Temp_Struct.Temp(i) > 1020 Or Temp_Struct.Temp(i) < 10 Then
                    dg_table(i, 1, -1) = "LangKey_Disabled"
                    dg_table(i, 2, -1) = DalnoMex.Utilities.LANG_KEY_NA
                Else

                    'sen 16 checked for thailand
                    If ControllerVersionMajor = 7 And ControllerType = 2 Then
                        ' With SensorTemperatureLimit 0, the calibration is added to the raw
                        ' reading before A_D_Convert, while every other branch adds it to the
                        ' converted temperature. The A_D_Convert_Thai results are formatted to one
                        ' decimal directly instead of going through TempToView. Both converters
                        ' take A_D_multiplier, 5.1.
                        If SensorTemperatureLimit = 0 Then
                            dg_table(i, 1, -1) = Me.TempToView(A_D_Convert(Temp_Struct.Temp(i), A_D_multiplier))
                            dg_table(i, 2, -1) = Me.TempToView(A_D_Convert(Temp_Struct.Temp(i) + m_objTestTempHelper.CalibrationTemperature.Calib(i + 1), A_D_multiplier))
                        Else
                            dg_table(i, 1, -1) = Format(A_D_Convert_Thai(Temp_Struct.Temp(i), A_D_multiplier), "0.0")
                            dg_table(i, 2, -1) = Format(A_D_Convert_Thai(Temp_Struct.Temp(i), A_D_multiplier) + _
                                                  m_objTestTempHelper.CalibrationTemperature.Calib(i + 1), "0.0")
                        End If
                    Else
                        ' The remaining controllers use A_D_Temp and add the calibration after
                        ' conversion.
                        dg_table(i, 1, -1) = Me.TempToView(A_D_Temp(Temp_Struct.Temp(i)))
                        dg_table(i, 2, -1) = Me.TempToView(A_D_Temp(Temp_Struct.Temp(i)) + m_objTestTempHelper.CalibrationTemperature.Calib(i + 1))
                    End If
                End If

            End If

        Next
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)

        Select Case Table_Version
            Case 1
                UpdateStructVer1(dg_table)
                Exit Select

        End Select
    End Sub
    ''' <summary>
    ''' Writes column 1 of each row back into Temp by index. The Single from CSng is converted to
    ''' Short on assignment, rounding to a whole number.
    ''' </summary>
    Private Sub UpdateStructVer1(ByVal dg_table As datagridTable)

        For i As Integer = 0 To m_intTableTotalRows - 1
            Temp_Struct.Temp(i) = CSng(dg_table(i, 1, -1))
        Next
    End Sub
    ''' <summary>
    ''' ReDim Temp(5) gives six elements, one for each grid row set in SetRowsAndColsNum.
    ''' </summary>
    Public Structure test_Temp_Struct
        Public Temp As Short()

        Public Sub init()
            ReDim Temp(5)
        End Sub
    End Structure

End Class
