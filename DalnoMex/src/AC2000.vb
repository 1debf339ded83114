''' <summary>
''' Values are implicit and None comes last at 47, so inserting a member moves None and every entry
''' after the insertion point.
''' </summary>
Public Enum table_index
	Main_Screen
	General
	TemperatureCurve
	HumidityTreatment
	MinMaxLevelDay
	MinMaxLevelByTime
	MinMaxLevelByWieght
	HistoryTemperature
	HistoryHumidity
	HistoryMortality
	HistoryHeaters
	HistoryRadiantHeaters
	HistoryWater
	HistoryFeed
	HistoryDigitalCounters
	ScaleHistory
	HistoryView
	BirdCurve
	FeedConversion
	AnalogSensorTest
	DigitalSensorTest
	PressureTest
	RelayTest
	MinimumVentTimer
	TemperatureAndHumidity
	EggRoomTemperature    'new 125 version
	EggRoomHumidity       'new 125 version
	HistoryPowerConsumption 'new 125 version
	CalibrationTemperature
	CalibrationHumidity
	CalibrationScalesFactor 'new 125 version
	CalibrationScalesRef  'new 125 version
	CalibrationFeedPulseRatio
	CalibrationWaterPulseRatio
	ControlTemperature
	TemperatureTest
	HumidityTest
	PulseTest
	ScaleTest
	Last100Weight
	Last24
	HistorySensors 'new 32 version
	HistoryEggs
	MaleConsumption
	FemaleConsumption  'New v64
	SiloInventory1
	SiloInventory2
	None
End Enum


''' <summary>
''' Values are implicit (Temperature = 2, WaterMeter = 10, Scale = 18, TotalSensors = 20), so
''' inserting a member shifts every later value, including the group markers.
''' </summary>
Public Enum SensorsTypes
	None
	ANALOG_SENSORS_START
	Temperature
	HumidityIn
	HumidityOut
	Co2
	Light 'Ver 2.1

	CircuitBreaker 'Ver 2.2
	Potentiometer  'Ver 2.2
	PowerSense  'Ver 2.2

	DIGITAL_SENSORS_START 'Ver 2.2

	WaterMeter
	CoolPadWaterMeter
	FoggerWaterMeter
	FeedCount
	Auger
	AuxAlarm 'Ver 2.2
	LowWaterPressure 'Ver 2.2

	WEIGHT_SENSORS_START 'Ver 3.3
	Scale  'Ver 3.3
	FeedBin 'Ver 3.3
	TotalSensors
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	AnalogInput_LeakDetection = 22
	Flow_Pulse = 23
End Enum

Public Enum SwitchesStatus As Byte
	OFF
	_ON
	AUTO
	_NOT_CONNECTED
End Enum

Public Enum WeatherStationStatus As Byte
	TRANSMIT ' first time after power up or change per case setup
	TRANMIT_IN_PROCESS
	TRANSMIT_DONE
End Enum

''' <summary>
''' Sunday is 1 here, while System.DayOfWeek numbers Sunday as 0, so a direct cast between the two
''' is off by one.
''' </summary>
Public Enum WeekDays As Byte
	Daily = 0
	Sunday = 1
	Monday
	Tuesday
	Wednesday
	Thursday
	Friday
	Saturday
End Enum

Public Enum TableVersion 'Ver 3.0
	Ver_0 = 0
	Ver_1 = 1
	Ver_2 = 2
	Ver_3 = 3
	Ver_4 = 4
	Ver_5 = 5
	Ver_6 = 6
	Ver_7 = 7
	Ver_8 = 8
	Ver_9 = 9
	Ver_10 = 10
	Ver_11 = 11
	Ver_12 = 12
	Ver_13 = 13
	Ver_14 = 14
	Ver_15 = 15
	Ver_16 = 16
	Ver_17 = 17
	Ver_18 = 18
	Ver_19 = 19
	Ver_20 = 20
	Ver_21 = 21
	Ver_22 = 22
	Ver_23 = 23
	Ver_24 = 24
	Ver_25 = 25
	Ver_26 = 26
	Ver_27 = 27
	Ver_28 = 28
	Ver_29 = 29
	Ver_30 = 30
	Ver_31 = 31
	Ver_32 = 32
	Ver_33 = 33
	Ver_34 = 34
	Ver_35 = 35
	Ver_36 = 36
	Ver_37 = 37
	Ver_38 = 38
	Ver_39 = 39
	Ver_40 = 40
	Ver_41 = 41
	Ver_42 = 42
	Ver_43 = 43
	Ver_44 = 44
	Ver_45 = 45
	Ver_46 = 46
	Ver_47 = 47
	Ver_48 = 48
	Ver_49 = 49
	Ver_50 = 50
	Ver_51 = 51
	Ver_52 = 52
	Ver_53 = 53
	Ver_54 = 54
	Ver_55 = 55
	Ver_56 = 56
	Ver_57 = 57
	Ver_58 = 58
	Ver_59 = 59
	Ver_60 = 60
	Ver_61 = 61
	Ver_62 = 62
	Ver_63 = 63
	Ver_64 = 64
	Ver_65 = 65
	Ver_66 = 66
	Ver_67 = 67
	Ver_68 = 68
	Ver_69 = 69
	Ver_70 = 70
	Ver_71 = 71
	''' <summary>
	''' The sequence jumps from 71 to 80 and then to 192; casting a number in the gaps gives an
	''' unnamed value, and Enum.IsDefined returns False for it.
	''' </summary>
	Ver_80 = 80
	Ver_192 = 192
	Ver_Dummy = 999
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	' A, AC and UX300 go over the line as the one-byte message version, so they stay under 256.
	A = &HA
	AC = &HAC
	albelioVer1 = 1002
	ClassV1 = 1003
	eVersion2 = 1004
	MVC311 = 1005
	None = Ver_0
	ticky_V1 = 1007
	ticky_V1_BigMemory = 1008
	ticky_V2 = 1009
	ticky_V3 = 1010
	ticky_V4 = 1011
	ticky_V5 = 1012
	ticky_V6 = 1013
	ticky_V7 = 1014
	ticky_V8 = 1015
	ticky_V9 = 1016
	UX300 = 193
	v1 = 1018
	Ver1 = 1019
	Version1 = 1020
	VERSION_0 = 1021
	Version_1 = Ver_1
	Version_2 = Ver_2
	VERSION_20 = 1024
End Enum
Public Enum TableInterfaceVersion
	Rev_2 = 64
	Rev_3 = 128
	Rev_4 = 192
End Enum

Public Enum SkinFolders
	Velvono = 1
	Jalbera = 2
	CommonIcons
	CommonImages
	CommonAudio
	CommonCursors
End Enum


#Region "Contoller common"

Public Enum TrasportDataStatus As Integer
	TrasportData_OK
	TrasportData_FAILED
End Enum

#End Region

Public Enum TransmitingTableProcessStates
	IDLE
	TRANSMIT_DATA_GET_REQUESTED_TABLE_ID
	TRANSMIT_DATA_CONVERT_DATA_TABLE_TO_STRUCTURE
	TRANSMIT_DATA_CONVERT_STRUCTURE_TO_BUFFER
	TRANSMIT_DATA_START_TRANSMIT_TABLE
	TRANSMIT_DATA_CHECK_SIGNATURE
	TRANSMIT_DATA_RELOAD_CONFIGURATION
	TRANSMIT_DATA_TRANSMIT_TABLE_DONE
	TRANSMIT_DATA_TRANSMIT_TABLE_PROCESS_DONE
	TRANSMIT_DATA_TRANSMIT_DATA_FAILED
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	CHECK_SIGNATURE = 10
	EXIT_TRANSMIT_SEQUENCE = 11
	RELOAD_DATA_AFTER_TABLE_UPDATE = 12
	TRANSMIT_DATA_GET_EXIT_IN_ERROR_POINT = 13
	TRANSMIT_DATA_GET_NEXT_TABLE_TO_TRANSMIT = 14
	' The engine (ValbeTix) starts a save here: idle, the next table is taken.
	TransmitingTableReadIdle = TRANSMIT_DATA_GET_NEXT_TABLE_TO_TRANSMIT
	UI_INFO_WAS_UPDATED = 16
End Enum

Public Enum SystemGeneralState
	IDLE
	SCANNING
	MAIN_SCREEN
	TABLE_READING
End Enum

Public Enum VarHeatMode As Byte
	PROPORTIONAL
	LINEAR
	LINEAR_VALVE 'Ver 3.1
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	DirectHeat = 3
	HotWater = 4
	IndirectHeat = 5
	LINEAR_MODE = 6
	ONOFF_MODE = 7
	QuadraticVar = 8
	Tds = 9
End Enum

Public Enum Time_Part As Integer
	Hour
	Minute
	Seconds
End Enum

Public Enum VersionPart As Integer
	ControllerMajor
	ControllerMinor
	ControllerRevision
	CommunicationMajor
	CommunicationMinor
	CommunicationRevision
End Enum


Public Enum VAR_FAN_BY As Byte
	Cycle
	Speed
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	[NOTHING] = Cycle
End Enum

Public Enum YES_NO As Byte
	No
	Yes
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	Maintenance = 2
	No_optional = 3
	Nop = 4
End Enum

''' <summary>
''' Members start at 2 and NONE takes the top Byte value 255, so a default field of 0 matches no
''' member.
''' </summary>
Public Enum SmartType As Byte 'Ver 99.0
	Controller_Smart_4C = 2
	Controller_Smart_4CV = 3
	Controller_Smart_6C = 4
	Controller_Smart_6CV = 5
	Controller_Smart_8C = 6
	Controller_Smart_8CV = 7
	Controller_Smart_10D = 8
	Controller_Smart_10DV = 9
	NONE = 255
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	ChickHouse = 10
	Pigs_Cold_Climates = 11
	SMART_10 = 12
	SMART_MODULU = 13
	SMART_MODULU_FREEZE = 14
	SMART_TWO_STEP = 15
	SMART_TWO_STEP_BIN = 16
	SMART_TWO_STEP_BIN_FREEZE = 17
	SMART_TWO_STEP_BIN_FRONT = 18
	SMART_TWO_STEP_BIN_FRONT_FREEZE = 19
	SMART_TWO_STEP_FREEZE = 20
	TUNNEL = ChickHouse
End Enum

Public Enum ZoneInletOperationMode As Byte
	PRESSURE
	POSITION
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	Average = 2
	ChooseDevices = 3
	Regular = 4
	TwinMode = 5
	ZONE = 6
End Enum

Public Enum SendToAllOptions
	DenySendToAll
	CheckSetup
	CheckRelays
	CheckProcesor
	CheckNonRelays
	SendToAll
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	All_Option = 6
	ApplyAll = 7
	NOT_IMPLEMENT = 8
	NotAllowed = 9
	NotRelevantGroup = 10
	parameters_pressure = 11
	Relay_Setup_5Rows = 12
	Table = 13
	Tunnel_Temp_Vent_setups = 14
End Enum

#Region "Table Structure"

Public Enum ValidationLevel
	ContainsAtLeastOneTable
	ContainsSepecificTable
End Enum

#End Region

Public Enum eVentType
	PRECISION
	STANDARD
	LAYERS
	NATURAL
	PLUS
	PLUS_SE
	OLD
	OLD_SE
	GP
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	Obviously = 9
	Obviously_FanCurve = 10
	PanelVentilation = 11
	POWER = 12
	RSW = 13
	RSW2 = 14
	RSW2_Tunnel = 15
	[Step] = 16
	Tunnel = 17
	Tunnel_FanCurve = 18
	Ventilation = 19
End Enum

Public Enum eRestrictedFeedType
	BASICFEED
	RESTRICTEDFEED
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	Regular_Feed = 2
	Restricted_Feed = 3
End Enum

Public Enum Vent_Mode_AC2000
	MIN_VENT_MODE
	TUNNEL_MODE
End Enum

''' <summary>
''' Values are single bits and none is 0. In Vent_Mode_AC2000, MIN_VENT_MODE is 0 and TUNNEL_MODE is
''' 1, so casting between the two enums changes the meaning.
''' </summary>
Public Enum VentilationMode
	MIN_VENT_MODE = 1
	TUNNEL_MODE = 2
	NATURAL_MODE = 4
End Enum

''' <summary>
''' PRECISION, STANDARD and LAYERS have the same values 0 to 2 as the first three eVentType members.
''' </summary>
Public Enum VentMode As Byte
	PRECISION
	STANDARD
	LAYERS
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	Cooling = 3
	Curtain_Lvl = 4
	Off = 5
	Open = 6
	OPEN_LAB_MODE = 7
	Pressure = 9
	PRESSURE_MODE = 10
	Temperature = 12
	VENT_MODE_V = 14
	Ventilation = 15
	VENTILATION_LEVELS_MODE = 16
	VENTMODE_MIN = 17
	WITH_VENT_MODE = 18
End Enum


Public Enum TempUnits As Byte
	C
	F
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	Celsius = C
	Fahrenheit = F
End Enum

Public Enum WeightUnits As Byte
	KG
	LB
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	K = KG
	Kilo = KG
	Kilogram = KG
	lbs = LB
	METRIC = KG
	Pound = LB
	US_Lb = LB
End Enum

Public Enum SpeedUnits As Byte
	KM_H
	MILE_H
	METER_SEC
	FEET_SEC
	FEET_MIN
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	FPM = FEET_MIN
	FPS = FEET_SEC
	km = KM_H
	knot = 5
	kph = KM_H
	MetersPerSecond = METER_SEC
	mph = MILE_H
	mps = METER_SEC
End Enum

Public Enum VolumeUnits As Byte
	LT
	GL
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	Liter = LT
	' The web dashboard's metric volume unit.
	LiterPerHour = LT
End Enum

#Region "Programming"

Public Enum SignatureType
	System
	Program
	''' <summary>
	''' MasterDB restarts at 0, so MasterDB equals System and TableDB equals Program; Select Case
	''' and ToString cannot tell either pair apart.
	''' </summary>
	MasterDB = 0
	TableDB
	DeviceMap
	FactoryDefaults
	NONE
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	' The fourth signature the controller gives (after system, program and IO map).
	Alarms = FactoryDefaults
	ControllerFactoryDefaults = FactoryDefaults
	ControllerIOMap = DeviceMap
	ControllerProgram = Program
	ControllerSystem = System
	DATABASE_SIGNATURE = MasterDB
	Hardware = System
	IO = DeviceMap
	IOMAP = DeviceMap
	LastRequestSignature = 7
	PROGRAM_SIGNATURE = Program
	SYSTEM_SIGNATURE = System
	TABLE_SIGNATURE = TableDB
End Enum

#End Region

Public Enum TypeOfIO As Byte
	Input
	Output
	NONE
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	Analog = Input
	Analog_Input = Input
	' The line hopper valves, found by name in either list.
	analog_io = NONE
	Analog_OUT = Output
	Analog_Output = Output
	AnalogInput = Input
	Any = NONE
	AO = NONE
	Command = Output
	' The RDT5 tables' group, an input.
	Defined = Input
	Digital = Output
	Digital_Device = Output
	DIGITAL_INPUT = Input
	DIGITAL_OUT = Output
	Digital_Output = Output
	[DO] = 18
	' The dosing pumps, found by name in either list.
	Dosing = NONE
	enumInput = Input
	eOutput = Output
	eTOI_AI = Input
	eTOI_OUT = Output
	iduDo = Output
	IN_OUT = Input
	Input_Device = Input
	InputOutput = 24
	Inverter = Output
	IO = Output
	IO_DIGITAL = Output
	IO_TYPE_IO = Input
	LOGICAL_DEVICES = Output
	Mega_Output = Output
	NET = Input
	Numbers = Input
	Output_Device = Output
	Output_Digital = Output
	Output_IO = Output
	Outputs = Output
	' Water on demand: its valves (outputs) and its WOD sensors (inputs), found by name.
	Physical = NONE
	Relay = Output
	System = 37
	TCP_IP = Output
	TYPE_OUT = Output
	UNDEFINED = NONE
	Virtual = Output
End Enum

Public Enum TreatmentExhaustFan As Byte
	None
	Level
	Exhaust
	Tunnel
End Enum

'------Added in 3.3 Codes Generics
Public Enum _FEED_DELIVERY_STATE As Byte
	Idle
	PreEmptyingInterHopper
	EmptyingInterHopper
	PostEmptyingInterHopper
	DeliveringLastBatch
	InsertingFeedGap
	Done
	' Names that callers in other parts use: an alias stands for the member it means; no source numbers the rest.
	DELIVERY_STATE_FALLING_ON_SCALE = DeliveringLastBatch
	DELIVERY_STATE_FILL_LINE_HOPPER_AFTER_DELIVERY_1 = 8
	DELIVERY_STATE_FILL_LINE_HOPPER_AFTER_DELIVERY_2 = 9
	DELIVERY_STATE_INSERTING_FEED_GAP = InsertingFeedGap
	DELIVERY_STATE_INTER_HOPPER = EmptyingInterHopper
	DELIVERY_STATE_OFF = Idle
	DELIVERY_STATE_STOP_FOR_FILLING = 13
End Enum

Public Enum eScanUpdateType
	PING
	ANALYZE
	LOAD_CONTROLLER_CONFIG
	LOAD_CONTROLLER_DATA
End Enum

Public Enum eScanUpdateResult
	PASSED
	FAILED
	IN_PROGRESS
	NOT_SUPPORTED
	LOADING
End Enum

Public Enum _FEED_SCALE_STAGES As Byte
	MainCase
	Secondary
End Enum
