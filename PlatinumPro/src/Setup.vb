' Moves a controller's setup record between m_objProgramSetup, a two-column datagridTable and the
' transmit buffer conv_buf. The record holds measurement units, ventilation options, growing
' zones, history resolution and a feed-area flag. InitializeTable has to run before the other
' methods, because it is the only place that sets the row fields they read and write through. It
' picks each setting's row from Table_Version, PlatinumType and m_intMemoryVersion, and
' SetRowsAndColsNum sizes the table for the same combination. Each public entry point dispatches
' on Table_Version: version 1 uses the _Ver_1 helpers, versions 2 and 3 share the others, and
' version 3 adds a feed-area row for four controller types.
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System.Timers
Imports System.Threading.Thread
Imports System
Imports DalnoMex

''' <summary>
''' The row-index fields are Byte and start at zero. InitializeTable overwrites only the ones that
''' apply to the current version and controller type, so any field it skips keeps its earlier value.
''' </summary>
Public Class Setup
    Inherits cPlatinumProIOBaseTable

    ''' <summary>
    ''' Each Row field is the table row of one setting. The setting's value always sits in column 1
    ''' of that row, and every read and write in this class uses column 1.
    ''' </summary>
    Protected m_intVentilationModeRow As Byte
    Protected m_intLanguageRow As Byte
    Protected m_intTemperatureUnitRow As Byte
    Protected m_intStaticPressureUnitRow As Byte
    Protected m_intFanAirCapacityUnitRow As Byte
    Protected m_intLengthUnitRow As Byte
    Protected m_intWeightUnitRow As Byte
    Protected m_intGrowingZonesRow As Byte
    Protected m_intMinimumVentRow As Byte
    Protected m_intNaturalVentilationRow As Byte
    Protected m_intTunnelRow As Byte
    Protected m_intHistoryResolutionRow As Byte
    Protected m_intWindSpeedRow As Byte
    Protected m_intVolumeUnitRow As Byte
    ''' <summary>
    ''' Assigned only under Table_Version 3 for P_022, PS_054, PWMA_066 and F5_COMP.
    ''' SetRowsAndColsNum, ConvertDataFromStructureToDataTableVer and UpdateStructVer test the same
    ''' four types before adding a row or touching FeedAreaFlag.
    ''' </summary>
    Protected m_intFeedAreaRow As Byte
    ''' <summary>
    ''' Eleven string keys, PP_Instl_Setup1 through PP_Instl_Setup11, in numeric order.
    ''' </summary>
    Protected m_strListParamLanguage As List(Of String) = New List(Of String)(New String() {"PP_Instl_Setup1", "PP_Instl_Setup2", "PP_Instl_Setup3", "PP_Instl_Setup4", "PP_Instl_Setup5", "PP_Instl_Setup6", "PP_Instl_Setup7", "PP_Instl_Setup8", "PP_Instl_Setup9", "PP_Instl_Setup10", "PP_Instl_Setup11"})
    ''' <summary>
    ''' Eleven keys: PP_Instl_Setup12 is inserted after the third key and PP_Instl_Setup7 is left
    ''' out.
    ''' </summary>
    Protected m_strListParamLanguage_Pig As List(Of String) = New List(Of String)(New String() {"PP_Instl_Setup1", "PP_Instl_Setup2", "PP_Instl_Setup3", "PP_Instl_Setup12", "PP_Instl_Setup4", "PP_Instl_Setup5", "PP_Instl_Setup6", "PP_Instl_Setup8", "PP_Instl_Setup9", "PP_Instl_Setup10", "PP_Instl_Setup11"})
    ''' <summary>
    ''' The only list with all twelve keys, with PP_Instl_Setup12 placed after PP_Instl_Setup3.
    ''' </summary>
    Protected m_strListParamLanguage_ALL As List(Of String) = New List(Of String)(New String() {"PP_Instl_Setup1", "PP_Instl_Setup2", "PP_Instl_Setup3", "PP_Instl_Setup12", "PP_Instl_Setup4", "PP_Instl_Setup5", "PP_Instl_Setup6", "PP_Instl_Setup7", "PP_Instl_Setup8", "PP_Instl_Setup9", "PP_Instl_Setup10", "PP_Instl_Setup11"})
    ''' <summary>
    ''' Same order as the twelve-key list but without PP_Instl_Setup9, giving eleven keys.
    ''' </summary>
    Protected m_strListParamLanguage_STD As List(Of String) = New List(Of String)(New String() {"PP_Instl_Setup1", "PP_Instl_Setup2", "PP_Instl_Setup3", "PP_Instl_Setup12", "PP_Instl_Setup4", "PP_Instl_Setup5", "PP_Instl_Setup6", "PP_Instl_Setup7", "PP_Instl_Setup8", "PP_Instl_Setup10", "PP_Instl_Setup11"})

    ''' <summary>
    ''' Holds one action that takes a datagridDisplay per Short key; a Dictionary rejects a second
    ''' Add with the same key.
    ''' </summary>
    Protected m_listObjValidate As New Dictionary(Of Short, Action(Of datagridDisplay))
    ''' <summary>
    ''' SortedSet keeps its Short entries unique and ascending, so adding a value that is already
    ''' present changes nothing.
    ''' </summary>
    Protected m_listIntModifyRows As New SortedSet(Of Short)


    ''' <summary>
    ''' Sets the table identity and shape: command ID 49, a record size of 1, no column header, and
    ''' change monitoring from column 1, the only data column. m_boolDataHasChange starts False, so
    ''' a new table begins unchanged.
    ''' </summary>
    Sub New()
        MyBase.New()
        m_intTableCommandID = 49
        _ShowColumnsHeader = False
        m_boolDataHasChange = False
        m_intRecordSize = 1
        m_intFirstDataColumnToMonitor = 1
    End Sub

    ''' <summary>
    ''' Runs the base initialization first, then fills the row fields for the current Table_Version
    ''' and PlatinumType. The convert and update methods address cells only through these fields.
    ''' </summary>
    Public Overrides Sub InitializeTable(ByVal TablePreferncesSet As Object, Optional ByVal RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' Set before the version check, so version 1 and unknown versions also get their total
        ' data size from the setup object.
        m_intTotalTableDataSize = m_objProgramSetup.ControllerSetupTableSize
        Select Case Table_Version
            Case 1
                ' Version 1 leaves this method without assigning any row field.
                Return
            Case 2
                Select Case Me.PlatinumType
                    Case ControllerType.PS_032, ControllerType.PS_050, ControllerType.P_022, ControllerType.PS_056
                    Case ControllerType.PS_034, ControllerType.PS_052, ControllerType.PS_054
                        ' At memory version 17 and above, a natural-ventilation row is placed at
                        ' 9, pushing tunnel to 10 and history resolution to 11. Below 17 there is
                        ' no natural-ventilation row and the rows end at 10.
                        If Me.m_intMemoryVersion >= 17 Then
                            m_intVentilationModeRow = 0
                            m_intTemperatureUnitRow = 1
                            m_intStaticPressureUnitRow = 2
                            m_intWindSpeedRow = 3
                            m_intFanAirCapacityUnitRow = 4
                            m_intLengthUnitRow = 5
                            m_intWeightUnitRow = 6
                            m_intGrowingZonesRow = 7
                            m_intMinimumVentRow = 8
                            m_intNaturalVentilationRow = 9
                            m_intTunnelRow = 10
                            m_intHistoryResolutionRow = 11
                        Else
                            m_intVentilationModeRow = 0
                            m_intTemperatureUnitRow = 1
                            m_intStaticPressureUnitRow = 2
                            m_intWindSpeedRow = 3
                            m_intFanAirCapacityUnitRow = 4
                            m_intLengthUnitRow = 5
                            m_intWeightUnitRow = 6
                            m_intGrowingZonesRow = 7
                            m_intMinimumVentRow = 8
                            m_intTunnelRow = 9
                            m_intHistoryResolutionRow = 10
                        End If
                    Case ControllerType.PM_022, ControllerType.PM_050
                        ' PM layouts have no growing-zones row. At memory version 17 and above,
                        ' minimum ventilation is at 7 and natural ventilation at 8. Below 17 these
                        ' two swap places, while tunnel and history stay at 9 and 10.
                        If Me.m_intMemoryVersion >= 17 Then
                            m_intVentilationModeRow = 0
                            m_intTemperatureUnitRow = 1
                            m_intStaticPressureUnitRow = 2
                            m_intWindSpeedRow = 3
                            m_intFanAirCapacityUnitRow = 4
                            m_intLengthUnitRow = 5
                            m_intWeightUnitRow = 6
                            m_intMinimumVentRow = 7
                            m_intNaturalVentilationRow = 8
                            m_intTunnelRow = 9
                            m_intHistoryResolutionRow = 10
                        Else
                            m_intVentilationModeRow = 0
                            m_intTemperatureUnitRow = 1
                            m_intStaticPressureUnitRow = 2
                            m_intWindSpeedRow = 3
                            m_intFanAirCapacityUnitRow = 4
                            m_intLengthUnitRow = 5
                            m_intWeightUnitRow = 6
                            m_intNaturalVentilationRow = 7
                            m_intMinimumVentRow = 8
                            m_intTunnelRow = 9
                            m_intHistoryResolutionRow = 10
                        End If
                    ' These types use one twelve-row layout, rows 0 to 11, with no memory-version
                    ' check.
                    Case ControllerType.P_008, ControllerType.C_088, ControllerType.X_088, ControllerType.F5_2015, ControllerType.F5_COMP, ControllerType.PWMA_066
                        m_intVentilationModeRow = 0
                        m_intTemperatureUnitRow = 1
                        m_intStaticPressureUnitRow = 2
                        m_intWindSpeedRow = 3
                        m_intFanAirCapacityUnitRow = 4
                        m_intLengthUnitRow = 5
                        m_intWeightUnitRow = 6
                        m_intGrowingZonesRow = 7
                        m_intMinimumVentRow = 8
                        m_intNaturalVentilationRow = 9
                        m_intTunnelRow = 10
                        m_intHistoryResolutionRow = 11
                    ' There is no wind-speed row, so every later setting moves up by one. For
                    ' example, fan capacity sits at 3 instead of 4, and history resolution ends at
                    ' 10.
                    Case ControllerType.C_063, ControllerType.HotCat
                        m_intVentilationModeRow = 0
                        m_intTemperatureUnitRow = 1
                        m_intStaticPressureUnitRow = 2
                        m_intFanAirCapacityUnitRow = 3
                        m_intLengthUnitRow = 4
                        m_intWeightUnitRow = 5
                        m_intGrowingZonesRow = 6
                        m_intMinimumVentRow = 7
                        m_intNaturalVentilationRow = 8
                        m_intTunnelRow = 9
                        m_intHistoryResolutionRow = 10
                End Select
                ' Leaving here keeps version 2 from reaching the version 3 layout below.
                Return

            ' The version 3 case has no statements, so control leaves the Select and continues to
            ' the layout choice that follows.
            Case 3

            Case Else
                ' Versions other than 1, 2 and 3 get no row assignments.
                Return
        End Select

        ' Version 3 layouts do not depend on m_intMemoryVersion.
        Select Case Me.PlatinumType
            ' The feed-area row takes index 11 and pushes history resolution to 12, giving
            ' thirteen rows, 0 to 12.
            Case ControllerType.P_022, ControllerType.PS_054, ControllerType.PWMA_066, ControllerType.F5_COMP
                m_intVentilationModeRow = 0
                m_intTemperatureUnitRow = 1
                m_intStaticPressureUnitRow = 2
                m_intWindSpeedRow = 3
                m_intFanAirCapacityUnitRow = 4
                m_intLengthUnitRow = 5
                m_intWeightUnitRow = 6
                m_intGrowingZonesRow = 7
                m_intMinimumVentRow = 8
                m_intNaturalVentilationRow = 9
                m_intTunnelRow = 10
                m_intFeedAreaRow = 11
                m_intHistoryResolutionRow = 12
            ' The same order as the version 2 PM layout at memory version 17 and above, now used
            ' for every memory version.
            Case ControllerType.PM_022, ControllerType.PM_050
                m_intVentilationModeRow = 0
                m_intTemperatureUnitRow = 1
                m_intStaticPressureUnitRow = 2
                m_intWindSpeedRow = 3
                m_intFanAirCapacityUnitRow = 4
                m_intLengthUnitRow = 5
                m_intWeightUnitRow = 6
                m_intMinimumVentRow = 7
                m_intNaturalVentilationRow = 8
                m_intTunnelRow = 9
                m_intHistoryResolutionRow = 10
            ' The same as the version 2 layout for these types: no wind-speed row, eleven rows
            ' from 0 to 10.
            Case ControllerType.C_063, ControllerType.HotCat
                m_intVentilationModeRow = 0
                m_intTemperatureUnitRow = 1
                m_intStaticPressureUnitRow = 2
                m_intFanAirCapacityUnitRow = 3
                m_intLengthUnitRow = 4
                m_intWeightUnitRow = 5
                m_intGrowingZonesRow = 6
                m_intMinimumVentRow = 7
                m_intNaturalVentilationRow = 8
                m_intTunnelRow = 9
                m_intHistoryResolutionRow = 10
            ' All remaining types get the twelve-row layout with growing zones at 7 and history
            ' resolution at 11.
            Case Else
                m_intVentilationModeRow = 0
                m_intTemperatureUnitRow = 1
                m_intStaticPressureUnitRow = 2
                m_intWindSpeedRow = 3
                m_intFanAirCapacityUnitRow = 4
                m_intLengthUnitRow = 5
                m_intWeightUnitRow = 6
                m_intGrowingZonesRow = 7
                m_intMinimumVentRow = 8
                m_intNaturalVentilationRow = 9
                m_intTunnelRow = 10
                m_intHistoryResolutionRow = 11
        End Select

    End Sub

    ''' <summary>
    ''' Versions outside 1 to 3 write nothing into conv_buf.
    ''' </summary>
    Protected Overrides Sub CopyDataForTransmit()
        Select Case Table_Version
            Case 1
                CopyDataForTransmitVer_1()
                Return
            Case 2, 3
                CopyDataForTransmitVer()
                Return
        End Select
    End Sub

    Protected Sub CopyDataForTransmitVer_1()
        ' Writing starts at address 1. The same intStartAddress variable is passed to every call,
        ' so the order of these calls is the order of the fields in conv_buf; reordering them
        ' changes the layout that is sent.
        Dim intStartAddress As Int16 = 1
        ' The transmit order differs from the table row order: growing zone, the ventilation
        ' options and history resolution come before length, capacity and weight. VentMode is not
        ' sent at all.
        With m_objProgramSetup
            Utilities.ElementConverterA(conv_buf, .TemperatureUnit, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .PressureUnit, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .GrowingZone, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .MinimumVentilation, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .NaturalVentilation, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .TunnelVentilation, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .HistoryResolution, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .LengthUnit, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .CapacityUnit, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .WeightUnit, DataDirection.Transmit, intStartAddress)
        End With
    End Sub

    ''' <summary>
    ''' Sends the same ten leading fields in the same order as version 1, so both versions share
    ''' that prefix, and then appends the fields that exist only in later versions.
    ''' </summary>
    Protected Sub CopyDataForTransmitVer()
        Dim intStartAddress As Int16 = 1

        With m_objProgramSetup
            Utilities.ElementConverterA(conv_buf, .TemperatureUnit, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .PressureUnit, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .GrowingZone, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .MinimumVentilation, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .NaturalVentilation, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .TunnelVentilation, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .HistoryResolution, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .LengthUnit, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .CapacityUnit, DataDirection.Transmit, intStartAddress)
            Utilities.ElementConverterA(conv_buf, .WeightUnit, DataDirection.Transmit, intStartAddress)
            ' SpeedUnit follows WeightUnit and is sent for every controller type, including C_063
            ' and HotCat, which have no wind-speed row.
            Utilities.ElementConverterA(conv_buf, .SpeedUnit, DataDirection.Transmit, intStartAddress)

            ' FeedAreaFlag is appended as the last field whenever Table_Version is 3, whatever
            ' PlatinumType is.
            If Table_Version = 3 Then
                Utilities.ElementConverterA(conv_buf, .FeedAreaFlag, DataDirection.Transmit, intStartAddress)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sets the table dimensions from the same version, type and memory-version combination that
    ''' InitializeTable used to place the rows.
    ''' </summary>
    Public Overrides Sub SetRowsAndColsNum()
        ' Column 0 is not written by this class; every value goes into column 1.
        m_intTableTotalColumns = 2

        Select Case Table_Version
            Case 1
                ' Version 1 always has eleven rows.
                m_intTableTotalRows = 11
            Case 2, 3
                Select Case Me.PlatinumType
                    ' These four types always get twelve rows, whatever the memory version.
                    Case ControllerType.PM_022, ControllerType.PS_056, ControllerType.PM_050, ControllerType.PM_052
                        m_intTableTotalRows = 12
                    ' At memory version 17 and above, C_063 and HotCat still get eleven rows,
                    ' matching their rows 0 to 10 without wind speed. The other four types in this
                    ' group get twelve. Below 17 the whole group gets eleven.
                    Case ControllerType.C_063, ControllerType.PS_034, ControllerType.P_022, ControllerType.HotCat, ControllerType.PS_052, ControllerType.PS_054
                        If Me.m_intMemoryVersion >= 17 Then
                            If Me.PlatinumType = ControllerType.HotCat Or Me.PlatinumType = ControllerType.C_063 Then
                                m_intTableTotalRows = 11
                            Else
                                m_intTableTotalRows = 12
                            End If
                        Else
                            m_intTableTotalRows = 11
                        End If
                    Case Else
                        m_intTableTotalRows = 12
                End Select
        End Select

        ' Adds the feed-area row for the same four types that InitializeTable gives an
        ' m_intFeedAreaRow. Example: PS_054 on version 3 with memory version 17 gets 12 + 1 = 13
        ' rows, covering indices 0 to 12.
        If Table_Version = 3 AndAlso
            (Me.PlatinumType = ControllerType.F5_COMP Or Me.PlatinumType = ControllerType.PS_054 Or
            Me.PlatinumType = ControllerType.P_022 Or Me.PlatinumType = ControllerType.PWMA_066) Then
            m_intTableTotalRows += 1
        End If

    End Sub

    ''' <summary>
    ''' Only Table_Version is used to pick the helper. Versions outside 1 to 3 leave dg_table
    ''' untouched.
    ''' </summary>
    Public Overrides Sub ConvertDataFromStructureToDataTable( _
        ByRef dg_table As datagridTable, ByVal SelectedLanguage As Lang)

        Select Case Table_Version
            Case 1
                ConvertDataFromStructureToDataTableVer_1(dg_table)
                Return
            Case 2, 3
                ConvertDataFromStructureToDataTableVer(dg_table)
                Return
        End Select
    End Sub

    ''' <summary>
    ''' Fills column 1 from m_objProgramSetup at the rows chosen by InitializeTable, then refreshes
    ''' the help and change-tracking data.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer_1(ByRef dg_table As datagridTable)

        ' The ventilation mode is stored as a text key built from its byte value, not as a number.
        ' For example, a VentMode of 3 becomes "LangKey_VentMode3".
        dg_table.AddData("LangKey_VentMode" & CByte(m_objProgramSetup.VentMode), m_intVentilationModeRow, 1)
        ' CType to Short stores the numeric value of each unit or option enum, which
        ' UpdateStructVer_1 converts back.
        dg_table.AddData(CType(m_objProgramSetup.TemperatureUnit, Short), m_intTemperatureUnitRow, 1)
        dg_table.AddData(CType(m_objProgramSetup.PressureUnit, Short), m_intStaticPressureUnitRow, 1)
        dg_table.AddData(CType(m_objProgramSetup.CapacityUnit, Short), m_intFanAirCapacityUnitRow, 1)
        dg_table.AddData(CType(m_objProgramSetup.LengthUnit, Short), m_intLengthUnitRow, 1)
        dg_table.AddData(CType(m_objProgramSetup.WeightUnit, Short), m_intWeightUnitRow, 1)
        dg_table.AddData(CType(m_objProgramSetup.GrowingZone, Short), m_intGrowingZonesRow, 1)
        dg_table.AddData(CType(m_objProgramSetup.MinimumVentilation, Short), m_intMinimumVentRow, 1)
        dg_table.AddData(CType(m_objProgramSetup.NaturalVentilation, Short), m_intNaturalVentilationRow, 1)
        dg_table.AddData(CType(m_objProgramSetup.TunnelVentilation, Short), m_intTunnelRow, 1)
        dg_table.AddData(CType(m_objProgramSetup.HistoryResolution, Short), m_intHistoryResolutionRow, 1)

        ' Both calls come after every cell has been written, so they work on the complete table;
        ' moving them earlier would leave later rows out.
        UpdateHelpArray(dg_table)
        UpdateChangesMonitorTracker(dg_table)
    End Sub

    ''' <summary>
    ''' Each PlatinumType branch writes only the settings that have a row in that type's layout. It
    ''' then adds the optional feed-area value and always writes history resolution last.
    ''' </summary>
    Public Sub ConvertDataFromStructureToDataTableVer(ByRef dg_table As datagridTable)
        Select Case Me.PlatinumType
            ' PM layouts have no growing-zones row, so GrowingZone is not shown.
            Case ControllerType.PM_022, ControllerType.PM_050
                ' VentMode goes in raw to the literal row 0, which is where every version 2 and 3
                ' layout places m_intVentilationModeRow.
                dg_table.AddData(m_objProgramSetup.VentMode, 0, 1)
                dg_table.AddData(CType(m_objProgramSetup.TemperatureUnit, Short), m_intTemperatureUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.PressureUnit, Short), m_intStaticPressureUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.SpeedUnit, Short), m_intWindSpeedRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.CapacityUnit, Short), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.LengthUnit, Short), m_intLengthUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.WeightUnit, Short), m_intWeightUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.MinimumVentilation, Short), m_intMinimumVentRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.NaturalVentilation, Short), m_intNaturalVentilationRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.TunnelVentilation, Short), m_intTunnelRow, 1)
            Case ControllerType.PS_034, ControllerType.PS_052, ControllerType.PS_054
                If Me.m_intMemoryVersion >= 17 Then
                    dg_table.AddData(m_objProgramSetup.VentMode, 0, 1)
                    dg_table.AddData(CType(m_objProgramSetup.TemperatureUnit, Short), m_intTemperatureUnitRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.PressureUnit, Short), m_intStaticPressureUnitRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.SpeedUnit, Short), m_intWindSpeedRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.CapacityUnit, Short), m_intFanAirCapacityUnitRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.LengthUnit, Short), m_intLengthUnitRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.WeightUnit, Short), m_intWeightUnitRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.GrowingZone, Short), m_intGrowingZonesRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.MinimumVentilation, Short), m_intMinimumVentRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.NaturalVentilation, Short), m_intNaturalVentilationRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.TunnelVentilation, Short), m_intTunnelRow, 1)
                Else
                    ' Below memory version 17 there is no natural-ventilation row, so
                    ' NaturalVentilation is not shown.
                    dg_table.AddData(m_objProgramSetup.VentMode, 0, 1)
                    dg_table.AddData(CType(m_objProgramSetup.TemperatureUnit, Short), m_intTemperatureUnitRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.PressureUnit, Short), m_intStaticPressureUnitRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.SpeedUnit, Short), m_intWindSpeedRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.CapacityUnit, Short), m_intFanAirCapacityUnitRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.LengthUnit, Short), m_intLengthUnitRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.WeightUnit, Short), m_intWeightUnitRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.GrowingZone, Short), m_intGrowingZonesRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.MinimumVentilation, Short), m_intMinimumVentRow, 1)
                    dg_table.AddData(CType(m_objProgramSetup.TunnelVentilation, Short), m_intTunnelRow, 1)
                End If
            ' There is no SpeedUnit here. History resolution is written in this branch and again
            ' after the Select, with the same value at the same row.
            Case ControllerType.C_063, ControllerType.HotCat
                dg_table.AddData(m_objProgramSetup.VentMode, 0, 1)
                dg_table.AddData(CType(m_objProgramSetup.TemperatureUnit, Short), m_intTemperatureUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.PressureUnit, Short), m_intStaticPressureUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.CapacityUnit, Short), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.LengthUnit, Short), m_intLengthUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.WeightUnit, Short), m_intWeightUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.GrowingZone, Short), m_intGrowingZonesRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.MinimumVentilation, Short), m_intMinimumVentRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.NaturalVentilation, Short), m_intNaturalVentilationRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.TunnelVentilation, Short), m_intTunnelRow, 1)

                dg_table.AddData(CType(m_objProgramSetup.HistoryResolution, Short), m_intHistoryResolutionRow, 1)

            Case Else
                dg_table.AddData(m_objProgramSetup.VentMode, 0, 1)
                dg_table.AddData(CType(m_objProgramSetup.TemperatureUnit, Short), m_intTemperatureUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.PressureUnit, Short), m_intStaticPressureUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.SpeedUnit, Short), m_intWindSpeedRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.CapacityUnit, Short), m_intFanAirCapacityUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.LengthUnit, Short), m_intLengthUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.WeightUnit, Short), m_intWeightUnitRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.GrowingZone, Short), m_intGrowingZonesRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.MinimumVentilation, Short), m_intMinimumVentRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.NaturalVentilation, Short), m_intNaturalVentilationRow, 1)
                dg_table.AddData(CType(m_objProgramSetup.TunnelVentilation, Short), m_intTunnelRow, 1)

        End Select

        ' The same four-type, version-3 test as in SetRowsAndColsNum, so the feed-area cell exists
        ' whenever it is written.
        If Table_Version = 3 AndAlso
            (Me.PlatinumType = ControllerType.F5_COMP Or Me.PlatinumType = ControllerType.PS_054 Or
            Me.PlatinumType = ControllerType.P_022 Or Me.PlatinumType = ControllerType.PWMA_066) Then
            dg_table.AddData(CType(m_objProgramSetup.FeedAreaFlag, Short), m_intFeedAreaRow, 1)
        End If

        ' Written for every branch. Its position in the table comes from
        ' m_intHistoryResolutionRow, not from the order of these calls.
        dg_table.AddData(CType(m_objProgramSetup.HistoryResolution, Short), m_intHistoryResolutionRow, 1)

        UpdateHelpArray(dg_table)
        UpdateChangesMonitorTracker(dg_table)
    End Sub

    ''' <summary>
    ''' Writes edited cells back into m_objProgramSetup for the current Table_Version. Versions
    ''' outside 1 to 3 change nothing.
    ''' </summary>
    Public Overrides Sub UpdateStruct(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Table_Version
            Case 1
                UpdateStructVer_1(dg_table)
                Return
            Case 2, 3
                UpdateStructVer(dg_table)
                Return
        End Select
    End Sub


    Public Sub UpdateStructVer_1(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        ' Each cell is converted explicitly with CType to its setting's enum or Byte type.
        ' VentMode and SpeedUnit are never read back, so their table cells are display-only in
        ' version 1.
        m_objProgramSetup.TemperatureUnit = CType(dg_table.item(m_intTemperatureUnitRow, 1), TempUnits)
        m_objProgramSetup.PressureUnit = CType(dg_table.item(m_intStaticPressureUnitRow, 1), PressureUnits)
        m_objProgramSetup.GrowingZone = CType(dg_table.item(m_intGrowingZonesRow, 1), Byte)
        m_objProgramSetup.MinimumVentilation = CType(dg_table.item(m_intMinimumVentRow, 1), YES_NO)
        m_objProgramSetup.NaturalVentilation = CType(dg_table.item(m_intNaturalVentilationRow, 1), NaturalVent)
        m_objProgramSetup.TunnelVentilation = CType(dg_table.item(m_intTunnelRow, 1), YES_NO)
        m_objProgramSetup.HistoryResolution = CType(dg_table.item(m_intHistoryResolutionRow, 1), CONTROLLER_HISTORY_RESULOTION)
        m_objProgramSetup.LengthUnit = CType(dg_table.item(m_intLengthUnitRow, 1), LengthUnits)
        m_objProgramSetup.CapacityUnit = CType(dg_table.item(m_intFanAirCapacityUnitRow, 1), CapcityUnits)
        m_objProgramSetup.WeightUnit = CType(dg_table.item(m_intWeightUnitRow, 1), WeightUnits)
    End Sub

    ''' <summary>
    ''' Cells are assigned without CType, so each conversion follows Visual Basic's implicit
    ''' conversion to the property's type. VentMode is never read back, so row 0 is display-only.
    ''' </summary>
    Public Sub UpdateStructVer(ByRef dg_table As datagridTable, Optional ByRef AbortTransmit As Boolean = False)
        Select Case Me.PlatinumType
            ' GrowingZone is not read for PM types and keeps its previous value, which
            ' CopyDataForTransmitVer still sends.
            Case ControllerType.PM_022, ControllerType.PM_050, ControllerType.PM_052
                m_objProgramSetup.TemperatureUnit = dg_table.item(m_intTemperatureUnitRow, 1)
                m_objProgramSetup.PressureUnit = dg_table.item(m_intStaticPressureUnitRow, 1)
                m_objProgramSetup.MinimumVentilation = dg_table.item(m_intMinimumVentRow, 1)
                m_objProgramSetup.NaturalVentilation = dg_table.item(m_intNaturalVentilationRow, 1)
                m_objProgramSetup.TunnelVentilation = dg_table.item(m_intTunnelRow, 1)
                m_objProgramSetup.HistoryResolution = dg_table.item(m_intHistoryResolutionRow, 1)
                m_objProgramSetup.LengthUnit = dg_table.item(m_intLengthUnitRow, 1)
                m_objProgramSetup.CapacityUnit = dg_table.item(m_intFanAirCapacityUnitRow, 1)
                m_objProgramSetup.WeightUnit = dg_table.item(m_intWeightUnitRow, 1)
                m_objProgramSetup.SpeedUnit = dg_table.item(m_intWindSpeedRow, 1)
            Case ControllerType.PS_034, ControllerType.PS_052, ControllerType.PS_054
                If Me.m_intMemoryVersion >= 17 Then
                    m_objProgramSetup.TemperatureUnit = dg_table.item(m_intTemperatureUnitRow, 1)
                    m_objProgramSetup.PressureUnit = dg_table.item(m_intStaticPressureUnitRow, 1)
                    m_objProgramSetup.GrowingZone = dg_table.item(m_intGrowingZonesRow, 1)
                    m_objProgramSetup.MinimumVentilation = dg_table.item(m_intMinimumVentRow, 1)
                    m_objProgramSetup.NaturalVentilation = dg_table.item(m_intNaturalVentilationRow, 1)
                    m_objProgramSetup.TunnelVentilation = dg_table.item(m_intTunnelRow, 1)
                    m_objProgramSetup.HistoryResolution = dg_table.item(m_intHistoryResolutionRow, 1)
                    m_objProgramSetup.LengthUnit = dg_table.item(m_intLengthUnitRow, 1)
                    m_objProgramSetup.CapacityUnit = dg_table.item(m_intFanAirCapacityUnitRow, 1)
                    m_objProgramSetup.WeightUnit = dg_table.item(m_intWeightUnitRow, 1)
                    m_objProgramSetup.SpeedUnit = dg_table.item(m_intWindSpeedRow, 1)
                Else
                    m_objProgramSetup.TemperatureUnit = dg_table.item(m_intTemperatureUnitRow, 1)
                    m_objProgramSetup.PressureUnit = dg_table.item(m_intStaticPressureUnitRow, 1)
                    m_objProgramSetup.GrowingZone = dg_table.item(m_intGrowingZonesRow, 1)
                    m_objProgramSetup.MinimumVentilation = dg_table.item(m_intMinimumVentRow, 1)
                    m_objProgramSetup.TunnelVentilation = dg_table.item(m_intTunnelRow, 1)
                    m_objProgramSetup.HistoryResolution = dg_table.item(m_intHistoryResolutionRow, 1)
                    m_objProgramSetup.LengthUnit = dg_table.item(m_intLengthUnitRow, 1)
                    m_objProgramSetup.CapacityUnit = dg_table.item(m_intFanAirCapacityUnitRow, 1)
                    m_objProgramSetup.WeightUnit = dg_table.item(m_intWeightUnitRow, 1)
                    m_objProgramSetup.SpeedUnit = dg_table.item(m_intWindSpeedRow, 1)
                End If
            ' C_063 and HotCat have no wind-speed row, so SpeedUnit keeps its previous value.
            Case ControllerType.C_063, ControllerType.HotCat
                m_objProgramSetup.TemperatureUnit = dg_table.item(m_intTemperatureUnitRow, 1)
                m_objProgramSetup.PressureUnit = dg_table.item(m_intStaticPressureUnitRow, 1)
                m_objProgramSetup.CapacityUnit = dg_table.item(m_intFanAirCapacityUnitRow, 1)
                m_objProgramSetup.LengthUnit = dg_table.item(m_intLengthUnitRow, 1)
                m_objProgramSetup.WeightUnit = dg_table.item(m_intWeightUnitRow, 1)
                m_objProgramSetup.GrowingZone = dg_table.item(m_intGrowingZonesRow, 1)
                m_objProgramSetup.MinimumVentilation = dg_table.item(m_intMinimumVentRow, 1)
                m_objProgramSetup.NaturalVentilation = dg_table.item(m_intNaturalVentilationRow, 1)
                m_objProgramSetup.TunnelVentilation = dg_table.item(m_intTunnelRow, 1)
                m_objProgramSetup.HistoryResolution = dg_table.item(m_intHistoryResolutionRow, 1)
            ' Every other type reads all eleven settings, including SpeedUnit.
            Case Else
                m_objProgramSetup.TemperatureUnit = dg_table.item(m_intTemperatureUnitRow, 1)
                m_objProgramSetup.PressureUnit = dg_table.item(m_intStaticPressureUnitRow, 1)
                m_objProgramSetup.GrowingZone = dg_table.item(m_intGrowingZonesRow, 1)
                m_objProgramSetup.MinimumVentilation = dg_table.item(m_intMinimumVentRow, 1)
                m_objProgramSetup.NaturalVentilation = dg_table.item(m_intNaturalVentilationRow, 1)
                m_objProgramSetup.TunnelVentilation = dg_table.item(m_intTunnelRow, 1)
                m_objProgramSetup.HistoryResolution = dg_table.item(m_intHistoryResolutionRow, 1)
                m_objProgramSetup.LengthUnit = dg_table.item(m_intLengthUnitRow, 1)
                m_objProgramSetup.CapacityUnit = dg_table.item(m_intFanAirCapacityUnitRow, 1)
                m_objProgramSetup.WeightUnit = dg_table.item(m_intWeightUnitRow, 1)
                m_objProgramSetup.SpeedUnit = dg_table.item(m_intWindSpeedRow, 1)
        End Select
        If Table_Version = 3 AndAlso
            (Me.PlatinumType = ControllerType.F5_COMP Or Me.PlatinumType = ControllerType.PS_054 Or
            Me.PlatinumType = ControllerType.P_022 Or Me.PlatinumType = ControllerType.PWMA_066) Then
            ' The only explicit conversion in this method turns the feed-area cell into a YES_NO
            ' value.
            m_objProgramSetup.FeedAreaFlag = CType(dg_table.item(m_intFeedAreaRow, 1), YES_NO)
        End If
    End Sub

    ''' <summary>
    ''' Adds m_objProgramSetup, the object that every read, write and transmit step in this class
    ''' uses, to the caller's list.
    ''' </summary>
    Public Overrides Sub UpdateVariables(ByRef VariablesList As List(Of Object))
        VariablesList.Add(m_objProgramSetup)
    End Sub

End Class
