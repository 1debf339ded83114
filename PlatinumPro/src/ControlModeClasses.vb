' Provides the two concrete control-mode tables that ControlMode.CreateTable builds,
' ControlModeBroiler and ControlModePigs. In each, SetRowsAndColsNum sets the row count,
' ConvertDataFromStructureToDataTable fills column 1 of the grid from the structures, and
' UpdateStruct writes the grid back. All three must agree row for row for the same MemoryVersion
' and vent mode. The broiler table switches between a VentMode Off layout and a five-row layout
' for other vent modes, while the pig table has no House_Mode row and ignores vent mode.
' MinMaxLevel turns the stored Min_Max byte into a LevelControl through a fixed lookup list.
Imports System.Collections.Generic

Imports DalnoMex
Imports SolnoLio
Imports System
Imports DevicesGroupsManager
Imports DevicesGroupsManager.VelvonoUnitsConverterClass
Imports PlatinumPro.modConsts

Public Class ControlModeBroiler
    Inherits ControlMode
    ''' <summary>
    ''' Uses the Min_Max byte as an index into Level_Control, so 0 gives CM_ByDay and 4 gives
    ''' CM_ByWeight; a value above 4 makes List.Item throw ArgumentOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property MinMaxLevel As LevelControl
        Get
            Return Level_Control.Item(m_structControlMode.Min_Max)
        End Get
    End Property

    Public ReadOnly Property EmptyHouseMode As Byte
        Get
            Return m_structControlMode.Empty_House
        End Get
    End Property
    Public ReadOnly Property HouseMode As Byte
        Get
            Return m_structControlMode.House_Mode
        End Get
    End Property

    ''' <summary>
    ''' LevelControlStrings and Level_Control are filled in the same order, so one index names the
    ''' same level-control choice in both lists.
    ''' </summary>
    Private LevelControlStrings As New List(Of String)
    Private HeatModeStrings As New List(Of String)
    Private Level_Control As New List(Of LevelControl)
    Public Sub New()
        HeatModeStrings.AddRange(New String() {"Proportional",
                                               "Linear"})


        LevelControlStrings.AddRange(New String() _
                                     {"LevelControlByDays",
                                      "LevelControlByDaysCurve",
                                      "LevelControlByTime",
                                      "LevelControlSoftMin",
                                      "LevelControlByWeight"})


        Level_Control.AddRange(New LevelControl() _
                                   {DalnoMex.LevelControl.CM_ByDay,
                                     DalnoMex.LevelControl.CM_ByDayCurve,
                                     DalnoMex.LevelControl.CM_ByTime,
                                     DalnoMex.LevelControl.CM_SoftMin,
                                      DalnoMex.LevelControl.CM_ByWeight})

    End Sub
    ''' <summary>
    ''' With VentMode Off, versions 1 to 10 get 4 rows, 11 to 26 get 6 (adding Heat_Cycle and
    ''' VarHeatMode), and 27 and 28 get 7 (adding enable_THI). Any other version, including 0 or
    ''' below, gets 8 (adding CoolRamping). Every other vent mode gets 5 rows whatever the version.
    ''' Each count equals the highest row index used in the two methods below plus one.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.Off Then
            Select Case MemoryVersion
                Case 1 To 10
                    m_intTableTotalRows = 4
                Case 11 To 26
                    m_intTableTotalRows = 6
                Case 27 To 28
                    m_intTableTotalRows = 7
                Case Else
                    m_intTableTotalRows = 8
            End Select
        Else
            m_intTableTotalRows = 5
        End If
    End Sub

    ''' <summary>
    ''' Writes each value into column 1 at a fixed row. The row order is House_Mode, Empty_House,
    ''' Temp_Curve, Min_Max, Heat_Cycle, VarHeatMode, enable_THI, CoolRamping, which differs from
    ''' the conv_buf order, so rows are tied to fields only by these indices. UpdateHelpArray runs
    ''' once all rows are filled.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.Off Then
            Select Case MemoryVersion
                Case 1 To 10
                    dg_table.AddData(m_structControlMode.House_Mode, 0, 1)
                    dg_table.AddData(m_structControlMode.Empty_House, 1, 1)
                    dg_table.AddData(m_structControlMode.Temp_Curve, 2, 1)
                    dg_table.AddData(m_structControlMode.Min_Max, 3, 1)
                Case 11 To 26
                    dg_table.AddData(m_structControlMode.House_Mode, 0, 1)
                    dg_table.AddData(m_structControlMode.Empty_House, 1, 1)
                    dg_table.AddData(m_structControlMode.Temp_Curve, 2, 1)
                    dg_table.AddData(m_structControlMode.Min_Max, 3, 1)
                    dg_table.AddData(m_structControlModeVer2.Heat_Cycle, 4, 1)
                    dg_table.AddData(m_structControlModeVer2.VarHeatMode, 5, 1)
                Case 27 To 28
                    dg_table.AddData(m_structControlMode.House_Mode, 0, 1)
                    dg_table.AddData(m_structControlMode.Empty_House, 1, 1)
                    dg_table.AddData(m_structControlMode.Temp_Curve, 2, 1)
                    dg_table.AddData(m_structControlMode.Min_Max, 3, 1)
                    dg_table.AddData(m_structControlModeVer2.Heat_Cycle, 4, 1)
                    dg_table.AddData(m_structControlModeVer2.VarHeatMode, 5, 1)
                    dg_table.AddData(m_structControlModeVer4.enable_THI, 6, 1)
                Case Else
                    dg_table.AddData(m_structControlMode.House_Mode, 0, 1)
                    dg_table.AddData(m_structControlMode.Empty_House, 1, 1)
                    dg_table.AddData(m_structControlMode.Temp_Curve, 2, 1)
                    dg_table.AddData(m_structControlMode.Min_Max, 3, 1)
                    dg_table.AddData(m_structControlModeVer2.Heat_Cycle, 4, 1)
                    dg_table.AddData(m_structControlModeVer2.VarHeatMode, 5, 1)
                    dg_table.AddData(m_structControlModeVer4.enable_THI, 6, 1)
                    dg_table.AddData(m_structControlModeVer5.CoolRamping, 7, 1)
            End Select
        Else
            dg_table.AddData(m_structControlMode.House_Mode, 0, 1)
            dg_table.AddData(m_structControlMode.Empty_House, 1, 1)
            dg_table.AddData(m_structControlMode.Temp_Curve, 2, 1)
            dg_table.AddData(m_structControlMode.Min_Vent, 3, 1)
            dg_table.AddData(m_structControlMode.Tunnel, 4, 1)
        End If
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Reverses ConvertDataFromStructureToDataTable: each row's column-1 cell goes back into the
    ''' same field under the same version and vent-mode branches, so moving a field's row means
    ''' changing both methods. Each cell is assigned straight into a Byte field, and AbortTransmit
    ''' is left unchanged.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        If m_objProgramSetup.VentMode = DalnoMex.VentMode.Off Then
            Select Case MemoryVersion
                Case 1 To 10
                    m_structControlMode.House_Mode = dg_table(0, 1)
                    m_structControlMode.Empty_House = dg_table(1, 1)
                    m_structControlMode.Temp_Curve = dg_table(2, 1)
                    m_structControlMode.Min_Max = dg_table(3, 1)
                Case 11 To 26
                    m_structControlMode.House_Mode = dg_table(0, 1)
                    m_structControlMode.Empty_House = dg_table(1, 1)
                    m_structControlMode.Temp_Curve = dg_table(2, 1)
                    m_structControlMode.Min_Max = dg_table(3, 1)
                    m_structControlModeVer2.Heat_Cycle = dg_table(4, 1)
                    m_structControlModeVer2.VarHeatMode = dg_table(5, 1)
                Case 27 To 28
                    m_structControlMode.House_Mode = dg_table(0, 1)
                    m_structControlMode.Empty_House = dg_table(1, 1)
                    m_structControlMode.Temp_Curve = dg_table(2, 1)
                    m_structControlMode.Min_Max = dg_table(3, 1)
                    m_structControlModeVer2.Heat_Cycle = dg_table(4, 1)
                    m_structControlModeVer2.VarHeatMode = dg_table(5, 1)
                    m_structControlModeVer4.enable_THI = dg_table(6, 1)
                Case Else
                    m_structControlMode.House_Mode = dg_table(0, 1)
                    m_structControlMode.Empty_House = dg_table(1, 1)
                    m_structControlMode.Temp_Curve = dg_table(2, 1)
                    m_structControlMode.Min_Max = dg_table(3, 1)
                    m_structControlModeVer2.Heat_Cycle = dg_table(4, 1)
                    m_structControlModeVer2.VarHeatMode = dg_table(5, 1)
                    m_structControlModeVer4.enable_THI = dg_table(6, 1)
                    m_structControlModeVer5.CoolRamping = dg_table(7, 1)
            End Select
        Else
            m_structControlMode.House_Mode = dg_table(0, 1)
            m_structControlMode.Empty_House = dg_table(1, 1)
            m_structControlMode.Temp_Curve = dg_table(2, 1)
            m_structControlMode.Min_Vent = dg_table(3, 1)
            ' Tunnel is read back only when TunnelVentilation is Yes; otherwise the structure
            ' keeps its previous Tunnel value even though row 4 was filled for display.
            If m_objProgramSetup.TunnelVentilation = YES_NO.Yes Then
                m_structControlMode.Tunnel = dg_table(4, 1)
            End If
        End If
    End Sub


End Class
''' <summary>
''' Pig variant over the same structures. House_Mode is never shown or edited, so Empty_House takes
''' row 0 and every later row moves up by one compared with the broiler table.
''' </summary>
Public Class ControlModePigs
    Inherits ControlMode
    ''' <summary>
    ''' Same lookup as the broiler table but with four entries, so valid Min_Max values are 0 to 3.
    ''' The value 4, which the broiler list maps to CM_ByWeight, throws here.
    ''' </summary>
    Public ReadOnly Property MinMaxLevel As LevelControl
        Get
            Return Level_Control.Item(m_structControlMode.Min_Max)
        End Get
    End Property
    Public ReadOnly Property EmptyHouseMode As Byte
        Get
            Return m_structControlMode.Empty_House
        End Get
    End Property
    Private LevelControlStrings As New List(Of String)
    Private Level_Control As New List(Of LevelControl)
    Public Sub New()
        LevelControlStrings.AddRange(New String() {"LevelControlByDays",
                                               "LevelControlByDaysCurve",
                                               "LevelControlByTime",
                                               "LevelControlSoftMin"})
        Level_Control.AddRange(New LevelControl() _
                                   {DalnoMex.LevelControl.CM_ByDay,
                                   DalnoMex.LevelControl.CM_ByDayCurve,
                                   DalnoMex.LevelControl.CM_ByTime,
                                   DalnoMex.LevelControl.CM_SoftMin})

    End Sub
    ''' <summary>
    ''' Vent mode is not consulted: versions 1 to 10 get 3 rows and every other version gets 5.
    ''' enable_THI and CoolRamping, although copied through conv_buf from versions 27 and 29, have
    ''' no row here.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        m_intTableTotalColumns = 2
        Select Case MemoryVersion
            Case 1 To 10
                m_intTableTotalRows = 3
            Case Else
                m_intTableTotalRows = 5
        End Select
    End Sub

    ''' <summary>
    ''' Outside versions 1 to 10, rows 3 and 4 hold Heat_Cycle and VarHeatMode, including for
    ''' versions that also carry enable_THI and CoolRamping.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable(ByRef dg_table As DalnoMex.datagridTable, SelectedLanguage As DalnoMex.Lang)

        Select Case MemoryVersion
            Case 1 To 10
                dg_table.AddData(m_structControlMode.Empty_House, 0, 1)
                dg_table.AddData(m_structControlMode.Temp_Curve, 1, 1)
                dg_table.AddData(m_structControlMode.Min_Max, 2, 1)
            Case Else
                dg_table.AddData(m_structControlMode.Empty_House, 0, 1)
                dg_table.AddData(m_structControlMode.Temp_Curve, 1, 1)
                dg_table.AddData(m_structControlMode.Min_Max, 2, 1)
                dg_table.AddData(m_structControlModeVer2.Heat_Cycle, 3, 1)
                dg_table.AddData(m_structControlModeVer2.VarHeatMode, 4, 1)
        End Select
        UpdateHelpArray(dg_table)
    End Sub
    ''' <summary>
    ''' Reads the rows back with the same mapping as ConvertDataFromStructureToDataTable. House_Mode
    ''' is never written here, so it keeps whatever value it last held.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As DalnoMex.datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case MemoryVersion
            Case 1 To 10
                m_structControlMode.Empty_House = dg_table(0, 1)
                m_structControlMode.Temp_Curve = dg_table(1, 1)
                m_structControlMode.Min_Max = dg_table(2, 1)
            Case Else
                m_structControlMode.Empty_House = dg_table(0, 1)
                m_structControlMode.Temp_Curve = dg_table(1, 1)
                m_structControlMode.Min_Max = dg_table(2, 1)
                m_structControlModeVer2.Heat_Cycle = dg_table(3, 1)
                m_structControlModeVer2.VarHeatMode = dg_table(4, 1)
        End Select
    End Sub
    ''' <summary>
    ''' Returns True without touching the metadata, so the growing-zone list that
    ''' ControlMode.PrepareMDT builds for ControlMode_House_Mode is not applied to this table, which
    ''' has no House_Mode row.
    ''' </summary>
    Public Overrides Function PrepareMDT(SelectedLanguage As DalnoMex.Lang, Optional ByVal isWeb As Boolean = False) As Boolean

        Return True
    End Function
End Class
