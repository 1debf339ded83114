''' <summary>
''' Controller configuration settings. Record sizes depend on MemoryVersion.
''' </summary>
Public Class cProgramConfigData

    ''' <summary>
    ''' Scratch value that each size getter overwrites. It holds only the last computed size.
    ''' </summary>
    Private m_intDataSize As Short
    ''' <summary>
    ''' SwitchChangeFlag and TempReminderFlag count the controller's changes; None (0) means none.
    ''' </summary>
    Public Enum GlobalSwitchChangeFlag As Byte
        ''' <summary>
        ''' The SwitchChangeFlag and TempReminderFlag properties are typed Byte, not this enum, so
        ''' checking them against None needs a conversion such as
        ''' CByte(GlobalSwitchChangeFlag.None).
        ''' </summary>
        None = 0
    End Enum
#Region "Structures"
    ''' <summary>
    ''' Setup table fields. The measured size of this object is the base of
    ''' ControllerSetupTableSize.
    ''' </summary>
    Public Class ControllerSetupTableData
        ''' <summary>
        ''' The TemperatureUnit, PressureUnit, WeightUnit, CapacityUnit and LengthUnit properties
        ''' read and write these fields in place through m_stuctConfigData, so they all act on this
        ''' one object.
        ''' </summary>
        Public m_enumTemperatureUnit As TempUnits
        Public m_enumPressureUnit As PressureUnits
        Public m_intGrowingZone As Byte
        Public m_enumMinimumVentilation As YES_NO
        Public m_enumNaturalVentilation As NaturalVent
        Public m_enumTunnelVentilation As YES_NO
        ''' <summary>
        ''' Exposed through HistoryResolution. It sits in the object that ControllerSetupTableSize
        ''' hands to Utilities.sizeof, together with the unit fields and the three ventilation
        ''' settings.
        ''' </summary>
        Public m_enumHistoryResolution As CONTROLLER_HISTORY_RESULOTION

        ''' <summary>
        ''' LengthUnit is the only input to the read-only VolumeUnit, so this field also decides
        ''' between LT and GL.
        ''' </summary>
        Public m_enumLengthUnit As LengthUnits
        Public m_enumCapcityUnit As CapcityUnits
        Public m_enumWeightUnit As WeightUnits

    End Class

    ''' <summary>
    ''' All per-controller settings. The public properties below read and write these fields.
    ''' </summary>
    Protected Class structConfigData

        ''' <summary>
        ''' Created along with the config record, so the setup-table properties work right after
        ''' either constructor without a Nothing check. FansCapacity can replace its sibling list,
        ''' but nothing in the class replaces this object.
        ''' </summary>
        Public m_objControllerSetupTableData As New ControllerSetupTableData
        Public m_enumVentMode As VentMode
        Public m_boolFeedCycleInCycle As Boolean
        Public m_enumCurveSelector As CurveSelector
        Public m_enumScaleMode As ScaleMode
        Public m_enumLevelControl As LevelControl
        ''' <summary>
        ''' ThermostatTemperature stores and returns this Short as given. This class does no
        ''' conversion when TemperatureUnit changes.
        ''' </summary>
        Public m_intThermostatTemperature As Short
        Public m_enumZoneInletOpMode As ZoneInletOperationMode
        Public m_enumEmptyHouse As YES_NO
        Public m_intZeroPressure As Single
        Public m_intReminder As Single
        Public m_intExtensionFirstCardNumber As Byte
        Public m_intFirstTunnelLevel As Byte
        Public m_intFeedByQuantity As Byte
        ''' <summary>
        ''' Starts empty. FanCapacityRecordSize reads item 0, so it needs at least one entry.
        ''' </summary>
        Public m_listObjFanCapacity As New List(Of ControllerFanAirCapacityData)
        ''' <summary>
        ''' New instances default to the second curve point.
        ''' </summary>
        Public m_enumByWeightCurvePoint As CurvePoint = CurvePoint.CURVEPOINT_2
        ''' <summary>
        ''' SpeedUnit's setter always writes here. Its getter hides this value behind 255 while
        ''' MemoryVersion is in the VER0 To VER5 range.
        ''' </summary>
        Public m_enumWinSpeedUnit As SpeedUnits
        Public m_enumHeatMode As VarHeatMode
        Public m_enumHeatCycle As YES_NO
        ''' <summary>
        ''' Counted in every branch of ControllerSetupTableSize: alone for VER15 To VER19, and
        ''' together with m_enumFeedAreaFlag for all other versions. Exposed as ExternalDevice.
        ''' </summary>
        Public m_intExtDev As Byte
        Public m_sngWODReduce As Single
        ''' <summary>
        ''' InitBirds writes an Integer here through an implicit widening to Single and reads it
        ''' back with CInt.
        ''' </summary>
        Public m_initBirds As Single
        ''' <summary>
        ''' Exposed as a plain Byte through SwitchChangeFlag. Nothing in this class restricts it to
        ''' GlobalSwitchChangeFlag values.
        ''' </summary>
        Public m_intSwitchChangeFlag As Byte
        Public m_intTempReminderFlag As Byte


        ''' <summary>
        ''' FeedScaleFlag and WindChillFlag pass these two Booleans straight through with no version
        ''' check.
        ''' </summary>
        Public m_enumFeedScaleFlag As Boolean
        Public m_enumWindChillFlag As Boolean
        ''' <summary>
        ''' Its size is added to ControllerSetupTableSize for VER20 and for every version the Select
        ''' sends to Case Else, but not for VER15 To VER19.
        ''' </summary>
        Public m_enumFeedAreaFlag As YES_NO
        Public m_boolAdvanceFeed As Boolean
        ' Read from memory version 24 on (breeder curves, broiler scale) and 29 on (THI, as-broiler).
        Public m_enumScaleModeBro As ScaleModeBro
        Public m_enumCurveSelectorBre As CurveSelectorBre
        Public m_enumThiMode As THI_Mode
        Public m_enumAsBroBre As BroAsBre
        ' Read from memory version 29 on, after AsBroBre (cool pad ramping on or off).
        Public m_intCoolRamping As Byte


    End Class
#End Region

    ''' <summary>
    ''' Protected and not ReadOnly, so a derived type can swap the whole record. Every property
    ''' below dereferences this reference on each call, so a Nothing here makes them throw
    ''' NullReferenceException.
    ''' </summary>
    Protected m_stuctConfigData As New structConfigData

    ''' <summary>
    ''' Held on the outer class, like m_intBroodinZone, so it is not part of the object DataSize
    ''' passes to Utilities.sizeof.
    ''' </summary>
    Private m_enumSideVentSelection As SIDE_VENT
    Protected ConrollerMainVersion As TableVersion
    ''' <summary>
    ''' Backing field of MemoryVersion. The version-dependent getters read it through that property
    ''' each time they run.
    ''' </summary>
    Protected m_enumMemoryVersion As Memory_Version

    ''' <summary>
    ''' Kept outside m_stuctConfigData.
    ''' </summary>
    Protected m_intBroodinZone As Byte

#Region "Constructors"
    ''' <summary>
    ''' MemoryVersion stays at its enum zero value until it is set.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Goes through the MemoryVersion property, so DataSize, ControllerSetupTableSize and SpeedUnit
    ''' reflect this version as soon as the constructor returns.
    ''' </summary>
    Public Sub New(memory_version As Memory_Version)
        MemoryVersion = memory_version
    End Sub
#End Region

#Region "Read only properties"
    ''' <summary>
    ''' Unlike the other two size getters, it uses Len instead of Utilities.sizeof and leaves
    ''' m_intDataSize untouched.
    ''' </summary>
    Public ReadOnly Property FanCapacityRecordSize As Short
        Get
            ' Measures the first fan record only. An empty list throws
            ' ArgumentOutOfRangeException.
            Return Len(m_stuctConfigData.m_listObjFanCapacity(0))
        End Get
    End Property
    ''' <summary>
    ''' Base setup table size plus version-dependent extras.
    ''' </summary>
    Public ReadOnly Property ControllerSetupTableSize As Short
        Get
            'capabilits from version 15
            m_intDataSize = Utilities.sizeof(m_stuctConfigData.m_objControllerSetupTableData)
            ' VER20 and Case Else add the same two terms, so only VER15 To VER19 give a different
            ' total. For example, VER16 gets the base plus the ExtDev size, while VER20 and any
            ' version below VER15 both get the base plus ExtDev plus FeedAreaFlag.
            Select Case MemoryVersion
                ' The range relies on the numeric order of Memory_Version members.
                Case Memory_Version.VER15 To Memory_Version.VER19
                    m_intDataSize += Utilities.sizeof(m_stuctConfigData.m_intExtDev)
                ' VER20 adds FeedAreaFlag on top of the ExtDev byte.
                Case Memory_Version.VER20
                    m_intDataSize += Utilities.sizeof(m_stuctConfigData.m_intExtDev) + Utilities.sizeof(m_stuctConfigData.m_enumFeedAreaFlag)

                ' Also reached by versions below VER15, which get the same two extras as
                ' VER20.
                Case Else
                    m_intDataSize += Utilities.sizeof((m_stuctConfigData.m_intExtDev)) + Utilities.sizeof(m_stuctConfigData.m_enumFeedAreaFlag)

            End Select


            ' The total also stays in m_intDataSize until the next DataSize or
            ' ControllerSetupTableSize call overwrites it.
            Return m_intDataSize

        End Get
    End Property

#End Region

    ''' <summary>
    ''' Plain accessor over m_enumSideVentSelection, with no version check or validation.
    ''' </summary>
    Property SideVentSelection As SIDE_VENT
        Get
            Return m_enumSideVentSelection
        End Get
        Set(value As SIDE_VENT)
            m_enumSideVentSelection = value
        End Set
    End Property

    ''' <summary>
    ''' Returns a fixed record length chosen by MemoryVersion alone. For example, VER19 falls into
    ''' the second case and returns 40, and VER21 falls into the third and returns 42.
    ''' </summary>
    Public ReadOnly Property DataSize As Short
        Get
            'capabilits from version 15

            m_intDataSize = Utilities.sizeof(m_stuctConfigData)
            Select Case MemoryVersion
                ' Record sizes by version: 39 for VER15–VER17, 40 for VER18–VER19, 42 for
                ' VER20–VER21, 43 otherwise. Every branch assigns a fixed number, so the
                ' result does not follow the fields of structConfigData.
                Case Memory_Version.VER15 To Memory_Version.VER17
                    m_intDataSize = 39

                ' VER18 and VER19 are listed one by one rather than as a range, so only those two
                ' values return 40.
                Case Memory_Version.VER18, Memory_Version.VER19
                    m_intDataSize = 40

                Case Memory_Version.VER20 To Memory_Version.VER21

                    m_intDataSize = 42

                ' Versions below VER15 land here too and get 43.
                Case Else
                    m_intDataSize = 43
            End Select

            Return m_intDataSize

        End Get
    End Property

    ''' <summary>
    ''' Each unit property below forwards to the nested setup table object. Stored readings are not
    ''' converted when a unit changes.
    ''' </summary>
    Property TemperatureUnit As TempUnits
        Set(value As TempUnits)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumTemperatureUnit = value
        End Set
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumTemperatureUnit
        End Get
    End Property
    Property PressureUnit As PressureUnits
        Set(value As PressureUnits)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumPressureUnit = value
        End Set
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumPressureUnit
        End Get
    End Property
    Property WeightUnit As WeightUnits
        Set(value As WeightUnits)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumWeightUnit = value
        End Set
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumWeightUnit
        End Get
    End Property

    Public ReadOnly Property VolumeUnit As VolumeUnits
        Get
            ' Derived from LengthUnit rather than stored: METERIC gives LT, and any other
            ' value gives GL. There is no setter.
            Return IIf(Me.m_stuctConfigData.m_objControllerSetupTableData.m_enumLengthUnit = LengthUnits.METERIC, VolumeUnits.LT, VolumeUnits.GL)
        End Get
    End Property

    Property CapacityUnit As CapcityUnits
        Set(value As CapcityUnits)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumCapcityUnit = value
        End Set
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumCapcityUnit
        End Get
    End Property
    ''' <summary>
    ''' Changing LengthUnit also changes VolumeUnit, which has no field of its own.
    ''' </summary>
    Property LengthUnit As LengthUnits
        Set(value As LengthUnits)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumLengthUnit = value
        End Set
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumLengthUnit
        End Get
    End Property

    Property GrowingZone As Byte
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_intGrowingZone
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_objControllerSetupTableData.m_intGrowingZone = value
        End Set
    End Property

    Property TunnelVentilation As YES_NO
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumTunnelVentilation
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumTunnelVentilation = value
        End Set
    End Property

    Property NaturalVentilation As NaturalVent
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumNaturalVentilation
        End Get
        Set(value As NaturalVent)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumNaturalVentilation = value
        End Set
    End Property
    Property MinimumVentilation As YES_NO
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumMinimumVentilation
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumMinimumVentilation = value
        End Set
    End Property
    Property EmptyHouseMode As YES_NO
        Get
            Return m_stuctConfigData.m_enumEmptyHouse
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_enumEmptyHouse = value
        End Set
    End Property
    Property ZeroPressure As Single
        Get
            ' Stored as Single, so fractional values are kept.
            Return m_stuctConfigData.m_intZeroPressure
        End Get
        Set(value As Single)
            m_stuctConfigData.m_intZeroPressure = value
        End Set
    End Property
    Property Reminder As Single
        Get
            Return m_stuctConfigData.m_intReminder
        End Get
        Set(value As Single)
            m_stuctConfigData.m_intReminder = value
        End Set
    End Property
    Property WodReduce As Single
        Get
            Return m_stuctConfigData.m_sngWODReduce
        End Get
        Set(value As Single)
            m_stuctConfigData.m_sngWODReduce = value
        End Set
    End Property
    Property InitBirds As Integer
        Get
            ' The value is stored as Single. Whole numbers above 16,777,216 lose precision, so
            ' 16,777,217 reads back as 16,777,216.
            Return CInt(m_stuctConfigData.m_initBirds)
        End Get
        Set(value As Integer)
            ' Assigning an Integer to the Single field is a widening conversion, so no Integer
            ' value raises an exception here. Large values lose precision instead, as the getter
            ' note shows.
            m_stuctConfigData.m_initBirds = value
        End Set
    End Property

    Property VentMode As VentMode
        Get
            Return m_stuctConfigData.m_enumVentMode
        End Get
        Set(value As VentMode)
            m_stuctConfigData.m_enumVentMode = value
        End Set
    End Property
    Property FeedCycleInCycle As Boolean
        Get
            Return m_stuctConfigData.m_boolFeedCycleInCycle
        End Get
        Set(value As Boolean)
            m_stuctConfigData.m_boolFeedCycleInCycle = value
        End Set
    End Property
    Property CurveSelector As CurveSelector
        Get
            Return m_stuctConfigData.m_enumCurveSelector
        End Get
        Set(value As CurveSelector)
            m_stuctConfigData.m_enumCurveSelector = value
        End Set
    End Property
    Property ScaleMode As ScaleMode
        Get
            Return m_stuctConfigData.m_enumScaleMode
        End Get
        Set(value As ScaleMode)
            m_stuctConfigData.m_enumScaleMode = value
        End Set
    End Property

    Property CurvePoint As CurvePoint
        Get
            Return m_stuctConfigData.m_enumByWeightCurvePoint
        End Get
        Set(value As CurvePoint)
            m_stuctConfigData.m_enumByWeightCurvePoint = value
        End Set
    End Property

    Property HeatCycle As YES_NO
        Get
            Return m_stuctConfigData.m_enumHeatCycle
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_enumHeatCycle = value
        End Set
    End Property
    Property FeedScaleFlag As Boolean
        Get
            Return m_stuctConfigData.m_enumFeedScaleFlag
        End Get
        Set(value As Boolean)
            m_stuctConfigData.m_enumFeedScaleFlag = value
        End Set
    End Property
    Property WindChillFlag As Boolean
        Get
            Return m_stuctConfigData.m_enumWindChillFlag
        End Get
        Set(value As Boolean)
            m_stuctConfigData.m_enumWindChillFlag = value
        End Set
    End Property
    Property FeedAreaFlag As YES_NO
        Get
            Return m_stuctConfigData.m_enumFeedAreaFlag
        End Get
        Set(value As YES_NO)
            m_stuctConfigData.m_enumFeedAreaFlag = value
        End Set
    End Property

    Property AdvanceFeed As Boolean
        Get
            Return m_stuctConfigData.m_boolAdvanceFeed
        End Get
        Set(value As Boolean)
            m_stuctConfigData.m_boolAdvanceFeed = value
        End Set
    End Property

    ''' <summary>
    ''' Writes the byte whose size ControllerSetupTableSize adds in every branch. The value itself
    ''' does not affect that size.
    ''' </summary>
    Property ExternalDevice As Byte
        Get
            Return m_stuctConfigData.m_intExtDev
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_intExtDev = value
        End Set
    End Property
    Property HeatMode As VarHeatMode
        Get
            Return m_stuctConfigData.m_enumHeatMode
        End Get
        Set(value As VarHeatMode)
            m_stuctConfigData.m_enumHeatMode = value
        End Set
    End Property

    ''' <summary>
    ''' The version guard applies only on read. The write path ignores MemoryVersion.
    ''' </summary>
    Property SpeedUnit As SpeedUnits
        Get
            Select Case MemoryVersion
                Case Memory_Version.VER0 To Memory_Version.VER5
                    ' VER0–VER5 always read 255. The setter still stores the value, and it
                    ' appears once MemoryVersion moves past VER5.
                    Return 255
                ' Every version outside the VER0 To VER5 range returns the stored unit unchanged.
                Case Else
                    Return m_stuctConfigData.m_enumWinSpeedUnit
            End Select
        End Get

        Set(value As SpeedUnits)
            m_stuctConfigData.m_enumWinSpeedUnit = value
        End Set
    End Property
    Property LevelControl As LevelControl
        Get
            Return m_stuctConfigData.m_enumLevelControl
        End Get
        Set(value As LevelControl)
            m_stuctConfigData.m_enumLevelControl = value
        End Set
    End Property

    Property ThermostatTemperature As Short
        Get
            Return m_stuctConfigData.m_intThermostatTemperature
        End Get
        Set(value As Short)
            m_stuctConfigData.m_intThermostatTemperature = value
        End Set
    End Property

    Property ZoneInletOpMode As ZoneInletOperationMode
        Get
            Return m_stuctConfigData.m_enumZoneInletOpMode
        End Get
        Set(value As ZoneInletOperationMode)
            m_stuctConfigData.m_enumZoneInletOpMode = value
        End Set
    End Property

    Property ExtensionFirstCardNumber As Byte
        Get
            Return m_stuctConfigData.m_intExtensionFirstCardNumber
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_intExtensionFirstCardNumber = value
        End Set
    End Property

    Public Property HistoryResolution() As CONTROLLER_HISTORY_RESULOTION
        Get
            Return m_stuctConfigData.m_objControllerSetupTableData.m_enumHistoryResolution
        End Get
        Set(ByVal Value As CONTROLLER_HISTORY_RESULOTION)
            m_stuctConfigData.m_objControllerSetupTableData.m_enumHistoryResolution = Value
        End Set
    End Property

    Property FirstTunnelLevel As Byte
        Get
            Return m_stuctConfigData.m_intFirstTunnelLevel
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_intFirstTunnelLevel = value
        End Set
    End Property
    Public Property FeedByQuantity() As Byte
        Get
            Return m_stuctConfigData.m_intFeedByQuantity
        End Get
        Set(ByVal Value As Byte)
            m_stuctConfigData.m_intFeedByQuantity = Value
        End Set
    End Property

    Public Property FansCapacity() As List(Of ControllerFanAirCapacityData)
        Get

            ' Returns the live list, so adding or removing fans through it changes FanCapacity and
            ' FanCapacityRecordSize at once.
            Return m_stuctConfigData.m_listObjFanCapacity
        End Get
        Set(ByVal Value As List(Of ControllerFanAirCapacityData))
            ' Keeps the caller's list itself rather than a copy, so later changes made by the
            ' caller show up here. A Nothing value makes FanCapacity and FanCapacityRecordSize
            ' throw.
            m_stuctConfigData.m_listObjFanCapacity = Value

        End Set
    End Property
    ''' <summary>
    ''' Default property, so config(3) means config.FanCapacity(3). With fans DeviceID 3 at 1200 and
    ''' DeviceID 3 at 900 in that order, config(3) is 1200, and config(7) is 0 when no fan has ID 7.
    ''' </summary>
    Default Public ReadOnly Property FanCapacity(FanID As Integer) As Single
        Get
            ' An unmatched FanID yields 0. Otherwise the first match's AirCapacity is
            ' returned, and the list is searched twice.
            If IsNothing(m_stuctConfigData.m_listObjFanCapacity.FirstOrDefault(Function(fan) fan.DeviceID = FanID)) Then
                Return 0
            Else
                Return m_stuctConfigData.m_listObjFanCapacity.FirstOrDefault(Function(fan) fan.DeviceID = FanID).AirCapacity
            End If
        End Get
    End Property

    ''' <summary>
    ''' DataSize, ControllerSetupTableSize and SpeedUnit all branch on this value, so set it
    ''' before reading them.
    ''' </summary>
    Public Property MemoryVersion() As Memory_Version
        Get
            Return m_enumMemoryVersion
        End Get
        Set(ByVal Value As Memory_Version)
            ' Setting the version recomputes nothing. The size getters and SpeedUnit consult it
            ' only when they are next read.
            m_enumMemoryVersion = Value
        End Set
    End Property

    ''' <summary>
    ''' Kept on the outer class rather than in the setup table, so it is not in the object that
    ''' ControllerSetupTableSize or DataSize hand to Utilities.sizeof.
    ''' </summary>
    Public Property BroodinZone() As Byte
        Get
            Return m_intBroodinZone
        End Get
        Set(ByVal Value As Byte)
            m_intBroodinZone = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads and writes the record field in place. No conversion to or from GlobalSwitchChangeFlag
    ''' happens here.
    ''' </summary>
    Public Property SwitchChangeFlag() As Byte
        Get
            Return Me.m_stuctConfigData.m_intSwitchChangeFlag
        End Get
        Set(ByVal Value As Byte)
            Me.m_stuctConfigData.m_intSwitchChangeFlag = Value
        End Set
    End Property

    ''' <summary>
    ''' Like the other later-version properties, this reads and writes the field whatever
    ''' MemoryVersion is set.
    ''' </summary>
    Property ScaleModeBro As ScaleModeBro
        Get
            Return m_stuctConfigData.m_enumScaleModeBro
        End Get
        Set(value As ScaleModeBro)
            m_stuctConfigData.m_enumScaleModeBro = value
        End Set
    End Property
    Property CurveSelectorBre As CurveSelectorBre
        Get
            Return m_stuctConfigData.m_enumCurveSelectorBre
        End Get
        Set(value As CurveSelectorBre)
            m_stuctConfigData.m_enumCurveSelectorBre = value
        End Set
    End Property
    Property ThiMode As THI_Mode
        Get
            Return m_stuctConfigData.m_enumThiMode
        End Get
        Set(value As THI_Mode)
            m_stuctConfigData.m_enumThiMode = value
        End Set
    End Property
    Property AsBroBre As BroAsBre
        Get
            Return m_stuctConfigData.m_enumAsBroBre
        End Get
        Set(value As BroAsBre)
            m_stuctConfigData.m_enumAsBroBre = value
        End Set
    End Property
    ''' <summary>
    ''' Any Byte is stored. The on-or-off meaning noted on the field is not enforced by this setter.
    ''' </summary>
    Property CoolRamping As Byte
        Get
            Return m_stuctConfigData.m_intCoolRamping
        End Get
        Set(value As Byte)
            m_stuctConfigData.m_intCoolRamping = value
        End Set
    End Property

    ''' <summary>
    ''' Same pattern as SwitchChangeFlag: a raw Byte stored in the shared record with no range
    ''' check.
    ''' </summary>
    Public Property TempReminderFlag() As Byte
        Get
            Return Me.m_stuctConfigData.m_intTempReminderFlag
        End Get
        Set(ByVal Value As Byte)
            Me.m_stuctConfigData.m_intTempReminderFlag = Value
        End Set
    End Property
End Class
