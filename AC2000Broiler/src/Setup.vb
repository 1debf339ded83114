' Holds the controller's installation setup (vent mode, units, zones, ventilation options and
' history setting) as twelve bytes under command 49, and shows and edits it as an 11-row grid.
' Data moves from the buffer into the structure through CopyData, from the structure to the grid
' through ConvertDataFromStructureToDataTable, and back from the grid through UpdateStruct. Only
' table version 5 is handled at each step, so for any other version the structure and row counts
' stay untouched.
Imports DalnoMex
Imports SolnoLio
Imports System
Imports System.Collections.Generic

Public Class Setup
    Inherits cTable
    Private install_setup As Setup_Struct
    Private m_objPressureCard As PressureCard
    Public Sub New()
        MyBase.New()
        m_intTableCommandID = 49
        _ShowColumnsHeader = False
        enable_send_to = True
    End Sub
    Public ReadOnly Property VentMode As VentMode
        Get
            Return install_setup.Vent_Mode
        End Get
    End Property
    Public ReadOnly Property TempUnitSetup As TempUnits
        Get
            ' 0 means Fahrenheit and any other value Celsius.
            If install_setup.Temp_Unit = 0 Then
                Return TempUnits.F
            Else
                Return TempUnits.C
            End If
        End Get
    End Property
    Public ReadOnly Property PressUnitSetup As PressureUnits
        Get
            ' Values 0 to 5 map in the order shown; any other value reaches no Return, so the
            ' property yields the enum's zero value.
            Select Case install_setup.Pressure_Unit
                Case 0
                    Return PressureUnits.mmHG
                Case 1
                    Return PressureUnits.Pa
                Case 2
                    Return PressureUnits.kP
                Case 3
                    Return PressureUnits.inH2O
                Case 4
                    Return PressureUnits.mbar
                Case 5
                    Return PressureUnits.psi
            End Select
        End Get
    End Property
    Public ReadOnly Property WeightUnitSetup As WeightUnits
        Get
            ' 0 means pounds, anything else kilograms.
            If install_setup.Weight_Unit = 0 Then
                Return WeightUnits.lbs
            Else
                Return WeightUnits.kg
            End If
        End Get
    End Property
    Public ReadOnly Property CapacityUnitSetup As CapcityUnits
        Get
            If install_setup.Capacity_unit = 0 Then
                Return CapcityUnits.Cubic
            Else
                Return CapcityUnits.M3
            End If
        End Get
    End Property
    Public ReadOnly Property LengthUnitSetup As LengthUnits
        Get
            ' Unlike the other unit flags here, 0 means metric.
            If install_setup.Length_Unit = 0 Then
                Return LengthUnits.Metric
            Else
                Return LengthUnits.NoneMetric
            End If
        End Get
    End Property
    Public ReadOnly Property GrowingZones As Byte
        Get
            Return install_setup.Growing_Zone
        End Get
    End Property
    Public ReadOnly Property Tunnel As Byte
        Get
            Return install_setup.C_Tunnel
        End Get
    End Property
    Public ReadOnly Property NaturalVent As Byte
        Get
            Return install_setup.C_Natural
        End Get
    End Property
    Public ReadOnly Property MinimumVent As Byte
        Get
            ' MinimumVent reads the Power byte.
            Return install_setup.Power
        End Get
    End Property
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Keeps the last related object whose runtime type name is exactly PressureCard; matching
        ' is by name only, so a subclass would not be picked up.
        For ndx = 0 To _RelatedObjects.Count - 1
            Select Case _RelatedObjects(ndx).GetType.Name
                Case "PressureCard"
                    m_objPressureCard = _RelatedObjects(ndx)
            End Select
        Next
    End Sub

    Public Overrides Sub CopyData(data_direction As DalnoMex.DataDirection)
        Select Case Table_Version
            Case 5
                CopyDataVer5(data_direction)
        End Select
    End Sub
    Private Sub CopyDataVer5(ByVal data_direction As DataDirection)
        Dim Offset As Integer = 1
        ' Twelve bytes from offset 1 in the declaration order of Setup_Struct, including Language,
        ' which the grid never shows.
        Utilities.ElementConverterA(conv_buf, install_setup.Vent_Mode, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.Language, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.Temp_Unit, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.Pressure_Unit, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.Growing_Zone, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.Power, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.C_Natural, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.C_Tunnel, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.History_Setup, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.Length_Unit, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.Capacity_unit, data_direction, Offset)
        Utilities.ElementConverterA(conv_buf, install_setup.Weight_Unit, data_direction, Offset)
    End Sub

    Public Overrides Sub SetRowsAndColsNum()
        Select Case Table_Version
            Case 5
                ' Eleven rows because Language has no row; the values sit in column 1.
                m_intTableTotalColumns = 2
                m_intTableTotalRows = 11
        End Select
    End Sub
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As datagridTable, SelectedLang As Lang)
        Select Case Table_Version
            Case 5
                UpdateDataGridVer5(dg_table)
        End Select
    End Sub
    Private Sub UpdateDataGridVer5(ByRef dg_table As datagridTable)
        ' Grid rows follow a different order from the buffer, with the unit rows before zones and
        ' vent options. Vent mode and history setting become key strings by appending the raw
        ' value, so vent mode 2 gives LangKey_VentMode2.
        dg_table.AddData("LangKey_VentMode" & install_setup.Vent_Mode, 0, 1)
        dg_table.AddData(Utilities.LANG_KEY_TEMP_UNITS(install_setup.Temp_Unit), 1, 1)
        dg_table.AddData(Utilities.LANG_KEY_PRESSURE_UNIT(install_setup.Pressure_Unit), 2, 1)
        dg_table.AddData(Utilities.LANG_KEY_CAPACITY_UNITS(install_setup.Capacity_unit), 3, 1)
        dg_table.AddData(Utilities.LANG_KEY_METRIC_NONE_METRIC(install_setup.Length_Unit), 4, 1)
        dg_table.AddData(Utilities.LANG_KEY_WEIGHT_UNIT(install_setup.Weight_Unit), 5, 1)
        dg_table.AddData(install_setup.Growing_Zone, 6, 1)
        ' Power, C_Natural and C_Tunnel are shown as yes/no keys.
        dg_table.AddData(Utilities.LANG_KEY_YES_NO(install_setup.Power), 7, 1)
        dg_table.AddData(Utilities.LANG_KEY_YES_NO(install_setup.C_Natural), 8, 1)
        dg_table.AddData(Utilities.LANG_KEY_YES_NO(install_setup.C_Tunnel), 9, 1)
        dg_table.AddData("PP_Install_Setup_His_Res" & install_setup.History_Setup, 10, 1)
        UpdateHelpArray(dg_table)
    End Sub
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 5
                UpdateStructVer5(dg_table)
        End Select
    End Sub
    Private Sub UpdateStructVer5(ByVal dg_table As datagridTable)
        ' Reads rows 1 to 10 back. Row 0 (vent mode) and Language are never written from the grid,
        ' so they keep whatever the structure already held.
        install_setup.Temp_Unit = dg_table.Item(1, 1)
        install_setup.Pressure_Unit = dg_table.Item(2, 1)
        install_setup.Capacity_unit = dg_table.Item(3, 1)
        install_setup.Length_Unit = dg_table.Item(4, 1)
        install_setup.Weight_Unit = dg_table.Item(5, 1)
        install_setup.Growing_Zone = dg_table.Item(6, 1)
        install_setup.Power = dg_table.Item(7, 1)
        install_setup.C_Natural = dg_table.Item(8, 1)
        install_setup.C_Tunnel = dg_table.Item(9, 1)
        install_setup.History_Setup = dg_table.Item(10, 1)
    End Sub
    ''' <summary>
    ''' Field order matches the byte order CopyDataVer5 uses, so adding or moving a field means
    ''' changing both.
    ''' </summary>
    Public Structure Setup_Struct
        Public Vent_Mode As Byte
        Public Language As Byte
        Public Temp_Unit As Byte
        Public Pressure_Unit As Byte
        Public Growing_Zone As Byte
        Public Power As Byte
        Public C_Natural As Byte
        Public C_Tunnel As Byte
        Public History_Setup As Byte
        Public Length_Unit As Byte
        Public Capacity_unit As Byte
        Public Weight_Unit As Byte
    End Structure
End Class
