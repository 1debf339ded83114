' Maps the program configuration table between conv_buf and a cProgramConfigData object, choosing
' the field layout by memory version. InitializeTable builds that data object for the current
' MemoryVersion and sizes the table from it, so it has to run before CopyData or ConfigData are
' used. CopyData picks one of four copy routines by version range. Each routine passes the fields
' through Utilities.ElementConverterA in a fixed order and then refreshes inherited cached
' members, such as vent mode, heat mode and the feed flags, from the data object. Each newer
' layout keeps the older field order and inserts its added fields just before SwitchChangeFlag and
' TempReminderFlag, which stay last.
Imports DalnoMex

Public Class ProgramConfig
    Inherits cPlatinumProTable

    ''' <summary>
    ''' Holds the configuration values for this table. It is Nothing until InitializeTable runs, so
    ''' every copy routine and ConfigData depend on that call having happened first.
    ''' </summary>
    Protected m_objInstallationData As cProgramConfigData
#Region "Properties"
    ''' <summary>
    ''' Returns the instance created by InitializeTable, so callers see whatever values the most
    ''' recent CopyData left in it. Before initialization it returns Nothing.
    ''' </summary>
    Public ReadOnly Property ConfigData As cProgramConfigData
        Get
            ConfigData = m_objInstallationData
        End Get
    End Property
#End Region
#Region ".ctor"
    ''' <summary>
    ''' Sets the values the base table works with for this table: a record size of 1 and table
    ''' command ID 144.
    ''' </summary>
    Public Sub New()
        m_intRecordSize = 1
        m_intTableCommandID = 144
    End Sub
    ''' <summary>
    ''' Runs the base initialization first and only then builds the data object from MemoryVersion.
    ''' Calling it again replaces m_objInstallationData with a fresh object, which discards values
    ''' copied in earlier.
    ''' </summary>
    Public Overrides Sub InitializeTable(TablePreferncesSet As Object, Optional RelatedObjects As List(Of Object) = Nothing)
        MyBase.InitializeTable(TablePreferncesSet, RelatedObjects)
        ' The data object is constructed for a specific memory version, so its layout and DataSize
        ' follow the same version that CopyData later switches on.
        m_objInstallationData = New cProgramConfigData(MemoryVersion)
        ' The table size is taken from the data object rather than fixed here, so each version's
        ' field set yields its own size.
        TableSize = m_objInstallationData.DataSize
    End Sub
#End Region
#Region "Functions"
    ''' <summary>
    ''' Dispatches on MemoryVersion to the routine whose field list matches that layout. For
    ''' example, 20 goes to CopyDataOld, 25 to CopyDataTableVer9, 28 to CopyDataTableVer10 and 29 to
    ''' CopyDataTableVer11. The routines share no state apart from conv_buf and the data object, so
    ''' only the selected one runs.
    ''' </summary>
    Public Overrides Sub CopyData(ByVal data_direction As DataDirection)
        Select Case MemoryVersion
            Case 1 To 23
                CopyDataOld(data_direction)

            Case 24 To 26
                CopyDataTableVer9(data_direction)

            Case 27 To 28
                CopyDataTableVer10(data_direction)

            ' Any value outside 1 to 28 lands here, not only versions above 28. A MemoryVersion of
            ' 0 or a negative one is therefore also copied with the newest layout.
            Case Else
                CopyDataTableVer11(data_direction)


        End Select

    End Sub
    ''' <summary>
    ''' Handles versions 1 to 23. Within that range it includes or skips four flags according to
    ''' m_intMemoryVersion, so one routine covers several layouts.
    ''' </summary>
    Public Sub CopyDataOld(ByVal data_direction As DataDirection)
        ' Every ElementConverterA call in the routine receives this same variable. The position of
        ' a call in the sequence therefore decides which part of conv_buf it pairs with, so
        ' inserting, removing or reordering a call shifts every field after it.
        Dim var_instance As Integer = 1 'Starting instance

        With m_objInstallationData
            ' Calls that pass the literal 1 as the third argument use that value whatever
            ' data_direction the caller gave. Only the calls passing data_direction follow the
            ' requested direction.
            Utilities.ElementConverterA(conv_buf, .ZeroPressure, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .WodReduce, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .InitBirds, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .LevelControl, 1, var_instance)
            ' Eleven fields, TemperatureUnit through EmptyHouseMode, pass the caller's
            ' data_direction. This grouping is identical in all four copy routines.
            Utilities.ElementConverterA(conv_buf, .TemperatureUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .WeightUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .LengthUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .CapacityUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .PressureUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .VentMode, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .GrowingZone, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .MinimumVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .NaturalVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .TunnelVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .EmptyHouseMode, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedCycleInCycle, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ScaleMode, 1, var_instance)
            ' The old layout converts ScaleMode and CurveSelector in these slots. The newer
            ' routines use ScaleModeBro and CurveSelectorBre in the same positions instead.
            Utilities.ElementConverterA(conv_buf, .CurveSelector, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ZoneInletOpMode, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ExtensionFirstCardNumber, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HistoryResolution, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FirstTunnelLevel, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedByQuantity, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .CurvePoint, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .SpeedUnit, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HeatMode, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HeatCycle, 1, var_instance)

            ' These gates are cumulative. At version 19 only FeedScaleFlag is added after
            ' HeatCycle. At 21 FeedAreaFlag and WindChillFlag follow it. From 22 AdvanceFeed is
            ' added as well, so the position of the last two flags shifts with the version.
            If m_intMemoryVersion >= 18 Then
                Utilities.ElementConverterA(conv_buf, .FeedScaleFlag, 1, var_instance)
            End If

            If m_intMemoryVersion >= 20 Then
                Utilities.ElementConverterA(conv_buf, .FeedAreaFlag, 1, var_instance)
                Utilities.ElementConverterA(conv_buf, .WindChillFlag, 1, var_instance)
            End If

            If m_intMemoryVersion >= 22 Then
                Utilities.ElementConverterA(conv_buf, .AdvanceFeed, 1, var_instance)
            End If
            ' SwitchChangeFlag and TempReminderFlag are converted at every old version, so they
            ' always follow whichever gated flags were included.
            Utilities.ElementConverterA(conv_buf, .SwitchChangeFlag, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .TempReminderFlag, 1, var_instance)


            ' The inherited cached members are refreshed from the data object after the
            ' conversions, whichever direction was requested.
            m_enumVentMode = .VentMode
            m_enumScaleMode = .ScaleMode
            m_enumCurveSelector = .CurveSelector
            ' Any nonzero stored value becomes True, not only 1.
            m_boolFeedCycleInCycle = IIf(.FeedCycleInCycle = 0, False, True)
            ' This flag is read into the cache even when version 17 or lower skipped its
            ' conversion. In that case the cache reflects whatever value the data object already
            ' held.
            m_boolIsFeedScale = IIf(.FeedScaleFlag = 0, False, True)
            m_boolIsWindChillFlag = IIf(.WindChillFlag = 0, False, True)
            ' FeedAreaFlag is compared against YES_NO.NO, and the Boolean result is converted back
            ' to the YES_NO type for the cache.
            m_enumFeedAreaFlag = CType(IIf(.FeedAreaFlag = YES_NO.NO, False, True), YES_NO)

            m_enumLevelControl = CInt(.LevelControl)
            m_enumZoneInletOpMode = .ZoneInletOpMode
            m_enumByWeightCurvePoint = .CurvePoint
            m_enumWinSpeedUnit = .SpeedUnit
            m_enumHeatMode = .HeatMode
            m_enumHeatCycle = .HeatCycle
            m_sngWodReduce = .WodReduce
            ' Like FeedScaleFlag, AdvanceFeed is cached even when the version gate below 22 left
            ' it unconverted.
            m_boolAdvanceFeed = .AdvanceFeed
        End With

    End Sub
    ''' <summary>
    ''' Handles versions 24 to 26. It has the same field order as CopyDataOld at version 22 or
    ''' above, with no version gates, but uses the Bro and Bre scale and curve fields.
    ''' </summary>
    Public Sub CopyDataTableVer9(ByVal data_direction As DataDirection)

        Dim var_instance As Integer = 1 'Starting instance

        With m_objInstallationData
            Utilities.ElementConverterA(conv_buf, .ZeroPressure, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .WodReduce, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .InitBirds, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .LevelControl, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .TemperatureUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .WeightUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .LengthUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .CapacityUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .PressureUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .VentMode, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .GrowingZone, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .MinimumVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .NaturalVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .TunnelVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .EmptyHouseMode, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedCycleInCycle, 1, var_instance)
            ' ScaleModeBro and CurveSelectorBre take the slots that ScaleMode and CurveSelector
            ' hold in the old layout.
            Utilities.ElementConverterA(conv_buf, .ScaleModeBro, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .CurveSelectorBre, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ZoneInletOpMode, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ExtensionFirstCardNumber, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HistoryResolution, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FirstTunnelLevel, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedByQuantity, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .CurvePoint, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .SpeedUnit, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HeatMode, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HeatCycle, 1, var_instance)

            ' These flags are always present from this layout onward, so no version checks are
            ' needed here.
            Utilities.ElementConverterA(conv_buf, .FeedScaleFlag, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedAreaFlag, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .WindChillFlag, 1, var_instance)

            Utilities.ElementConverterA(conv_buf, .AdvanceFeed, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .SwitchChangeFlag, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .TempReminderFlag, 1, var_instance)

            ' Unlike CopyDataOld, this routine does not refresh m_enumScaleMode or
            ' m_enumCurveSelector. Those caches keep their previous values.
            m_enumVentMode = .VentMode
            m_boolFeedCycleInCycle = IIf(.FeedCycleInCycle = 0, False, True)
            m_boolIsFeedScale = IIf(.FeedScaleFlag = 0, False, True)
            m_boolIsWindChillFlag = IIf(.WindChillFlag = 0, False, True)
            m_enumFeedAreaFlag = CType(IIf(.FeedAreaFlag = YES_NO.NO, False, True), YES_NO)
            m_enumLevelControl = CInt(.LevelControl)
            m_enumZoneInletOpMode = .ZoneInletOpMode
            m_enumByWeightCurvePoint = .CurvePoint
            m_enumWinSpeedUnit = .SpeedUnit
            m_enumHeatMode = .HeatMode
            m_enumHeatCycle = .HeatCycle
            m_sngWodReduce = .WodReduce
            m_boolAdvanceFeed = .AdvanceFeed

            ' These three caches are not set by CopyDataOld. FeedByQuantity is converted in every
            ' layout, but it is cached only from this version onward.
            m_enumCurveSelectorBre = .CurveSelectorBre
            m_enumScaleModeBro = .ScaleModeBro
            m_enumFeedByQuantity = .FeedByQuantity
        End With

    End Sub
    ''' <summary>
    ''' Handles versions 27 and 28. Its layout is the Ver9 layout plus ThiMode and AsBroBre.
    ''' </summary>
    Public Sub CopyDataTableVer10(ByVal data_direction As DataDirection)

        Dim var_instance As Integer = 1 'Starting instance

        With m_objInstallationData
            Utilities.ElementConverterA(conv_buf, .ZeroPressure, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .WodReduce, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .InitBirds, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .LevelControl, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .TemperatureUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .WeightUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .LengthUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .CapacityUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .PressureUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .VentMode, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .GrowingZone, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .MinimumVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .NaturalVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .TunnelVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .EmptyHouseMode, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedCycleInCycle, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ScaleModeBro, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .CurveSelectorBre, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ZoneInletOpMode, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ExtensionFirstCardNumber, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HistoryResolution, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FirstTunnelLevel, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedByQuantity, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .CurvePoint, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .SpeedUnit, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HeatMode, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HeatCycle, 1, var_instance)

            Utilities.ElementConverterA(conv_buf, .FeedScaleFlag, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedAreaFlag, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .WindChillFlag, 1, var_instance)

            Utilities.ElementConverterA(conv_buf, .AdvanceFeed, 1, var_instance)
            ' The two fields added in this layout sit between AdvanceFeed and SwitchChangeFlag,
            ' which pushes the final two flags two positions later than in Ver9.
            Utilities.ElementConverterA(conv_buf, .ThiMode, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .AsBroBre, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .SwitchChangeFlag, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .TempReminderFlag, 1, var_instance)

            m_enumVentMode = .VentMode
            m_boolFeedCycleInCycle = IIf(.FeedCycleInCycle = 0, False, True)
            m_boolIsFeedScale = IIf(.FeedScaleFlag = 0, False, True)
            m_boolIsWindChillFlag = IIf(.WindChillFlag = 0, False, True)
            m_enumFeedAreaFlag = CType(IIf(.FeedAreaFlag = YES_NO.NO, False, True), YES_NO)
            m_enumLevelControl = CInt(.LevelControl)
            m_enumZoneInletOpMode = .ZoneInletOpMode
            m_enumByWeightCurvePoint = .CurvePoint
            m_enumWinSpeedUnit = .SpeedUnit
            m_enumHeatMode = .HeatMode
            m_enumHeatCycle = .HeatCycle
            m_sngWodReduce = .WodReduce
            m_boolAdvanceFeed = .AdvanceFeed

            m_enumCurveSelectorBre = .CurveSelectorBre
            m_enumScaleModeBro = .ScaleModeBro
            m_enumFeedByQuantity = .FeedByQuantity
            ' ThiMode and AsBroBre are cached only by this routine and CopyDataTableVer11. For
            ' older versions these caches are left untouched.
            m_enumTHI = .ThiMode
            m_enumAsBroBre = .AsBroBre

        End With

    End Sub
    ''' <summary>
    ''' Handles every version not matched by the earlier cases. Its layout is the Ver10 layout plus
    ''' CoolRamping.
    ''' </summary>
    Public Sub CopyDataTableVer11(ByVal data_direction As DataDirection)

        Dim var_instance As Integer = 1 'Starting instance

        With m_objInstallationData
            Utilities.ElementConverterA(conv_buf, .ZeroPressure, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .WodReduce, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .InitBirds, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .LevelControl, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .TemperatureUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .WeightUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .LengthUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .CapacityUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .PressureUnit, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .VentMode, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .GrowingZone, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .MinimumVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .NaturalVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .TunnelVentilation, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .EmptyHouseMode, data_direction, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedCycleInCycle, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ScaleModeBro, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .CurveSelectorBre, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ZoneInletOpMode, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ExtensionFirstCardNumber, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HistoryResolution, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FirstTunnelLevel, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedByQuantity, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .CurvePoint, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .SpeedUnit, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HeatMode, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .HeatCycle, 1, var_instance)

            Utilities.ElementConverterA(conv_buf, .FeedScaleFlag, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .FeedAreaFlag, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .WindChillFlag, 1, var_instance)

            Utilities.ElementConverterA(conv_buf, .AdvanceFeed, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .ThiMode, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .AsBroBre, 1, var_instance)
            ' CoolRamping is inserted after AsBroBre and ahead of the final two flags. It is
            ' converted only in this layout.
            Utilities.ElementConverterA(conv_buf, .CoolRamping, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .SwitchChangeFlag, 1, var_instance)
            Utilities.ElementConverterA(conv_buf, .TempReminderFlag, 1, var_instance)

            m_enumVentMode = .VentMode
            m_boolFeedCycleInCycle = IIf(.FeedCycleInCycle = 0, False, True)
            m_boolIsFeedScale = IIf(.FeedScaleFlag = 0, False, True)
            m_boolIsWindChillFlag = IIf(.WindChillFlag = 0, False, True)
            m_enumFeedAreaFlag = CType(IIf(.FeedAreaFlag = YES_NO.NO, False, True), YES_NO)
            m_enumLevelControl = CInt(.LevelControl)
            m_enumZoneInletOpMode = .ZoneInletOpMode
            m_enumByWeightCurvePoint = .CurvePoint
            m_enumWinSpeedUnit = .SpeedUnit
            m_enumHeatMode = .HeatMode
            m_enumHeatCycle = .HeatCycle
            m_sngWodReduce = .WodReduce
            m_boolAdvanceFeed = .AdvanceFeed

            m_enumCurveSelectorBre = .CurveSelectorBre
            m_enumScaleModeBro = .ScaleModeBro
            m_enumFeedByQuantity = .FeedByQuantity
            m_enumTHI = .ThiMode
            m_enumAsBroBre = .AsBroBre
            m_enumCoolRamping = .CoolRamping

            ' This is the only routine that copies LengthUnit into m_enumLengthUnit. At versions
            ' handled by the other routines that cache is left unchanged.
            m_enumLengthUnit = .LengthUnit

        End With

    End Sub
#End Region

End Class
