/*
 * Holds a controller's program configuration in memory. Most public properties read and write
 * fields of one shared structConfigData instance, and the unit, zone, ventilation and
 * history-resolution properties go one level deeper into its nested setup table object, so a
 * change made through any property is seen by all the others. Side vent selection, memory version
 * and brooding zone sit directly on the outer object instead. The memory version, given to the
 * constructor or set later, decides how ControllerSetupTableSize is computed, so set it before
 * reading that size.
 */
using System;
using System.Linq;
using System.Collections.Generic;

namespace DalnoMex
{
    public class cProgramConfigData
    {
        /// <summary>
        /// A class rather than a value type, so every forwarding property changes this one instance
        /// in place; the constructor creates the fan list and the setup table up front so that
        /// property reads into them don't meet null.
        /// </summary>
        protected class structConfigData
        {
            public ControllerSetupTableData m_objControllerSetupTableData;
            public VentMode m_enumVentMode;
            public bool m_boolFeedCycleInCycle;
            public CurveSelector m_enumCurveSelector;
            public ScaleMode m_enumScaleMode;
            /// <summary>
            /// The only field given a start value here: CurvePoint reads CURVEPOINT_2 until it is
            /// set, while every other field starts at its type's default.
            /// </summary>
            public CurvePoint m_enumByWeightCurvePoint = CurvePoint.CURVEPOINT_2;
            public LevelControl m_enumLevelControl;
            public short m_intThermostatTemperature;
            public ZoneInletOperationMode m_enumZoneInletOpMode;
            public YES_NO m_enumEmptyHouse;
            public float m_intZeroPressure;
            public float m_intReminder;
            public byte m_intExtensionFirstCardNumber;
            public byte m_intFirstTunnelLevel;
            public byte m_intFeedByQuantity;
            public List<ControllerFanAirCapacityData> m_listObjFanCapacity;
            public SpeedUnits m_enumWinSpeedUnit;
            public VarHeatMode m_enumHeatMode;
            public YES_NO m_enumHeatCycle;
            public byte m_intExtDev;
            public float m_sngWODReduce;
            /// <summary>
            /// Stored as a float although InitBirds exposes an int, so every read goes through a
            /// rounding conversion.
            /// </summary>
            public float m_initBirds;
            public byte m_intSwitchChangeFlag;
            public byte m_intTempReminderFlag;
            public structConfigData()
            {
                m_listObjFanCapacity = new List<ControllerFanAirCapacityData>();
                m_objControllerSetupTableData = new ControllerSetupTableData();
            }
        }
        /// <summary>
        /// Scratch storage for ControllerSetupTableSize, overwritten on every read of that
        /// property, so no earlier value carries over.
        /// </summary>
        private short m_intDataSize;
        protected structConfigData m_stuctConfigData;
        /// <summary>
        /// Kept on the outer object, outside m_stuctConfigData, as are the memory version and
        /// brooding zone below.
        /// </summary>
        private SIDE_VENT m_enumSideVentSelection;

        protected TableVersion ConrollerMainVersion;
        protected Memory_Version m_enumMemoryVersion;
        protected byte m_intBroodinZone;
        
        /// <summary>Represent the setup table</summary>
        public class ControllerSetupTableData
        {
            /// <summary>
            /// Unit, zone, ventilation and history-resolution settings reached through
            /// TemperatureUnit, PressureUnit, LengthUnit and the other forwarding properties; the
            /// size of this object is the base for ControllerSetupTableSize.
            /// </summary>
            public TempUnits m_enumTemperatureUnit;
            public PressureUnits m_enumPressureUnit;
            public byte m_intGrowingZone;
            public YES_NO m_enumMinimumVentilation;
            public YES_NO m_enumNaturalVentilation;
            public YES_NO m_enumTunnelVentilation;
            public CONTROLLER_HISTORY_RESULOTION m_enumHistoryResolution;
            public LengthUnits m_enumLengthUnit;
            public CapcityUnits m_enumCapcityUnit;
            public WeightUnits m_enumWeightUnit;

            public ControllerSetupTableData()
            { }
        }

        /// <summary>
        /// Leaves MemoryVersion at the enum's default value, which then selects the
        /// ControllerSetupTableSize branch; use the other constructor or set MemoryVersion before
        /// asking for that size.
        /// </summary>
        public cProgramConfigData()
        {
            m_stuctConfigData = new structConfigData();
        }
        /// <summary>
        /// Builds the same empty data as the default constructor, then stores the version through
        /// the MemoryVersion property.
        /// </summary>
        public cProgramConfigData(Memory_Version memory_version)
        {
            m_stuctConfigData = new structConfigData();
            MemoryVersion = memory_version;

        }
        public short FanCapacityRecordSize
        {
            get
            {
                // Measures only the first list entry with Visual Basic's Strings.Len, so the list
                // needs at least one entry: an empty list makes the List indexer throw
                // ArgumentOutOfRangeException, and a null list set through FansCapacity throws as
                // well.
                return (short)(Microsoft.VisualBasic.Strings.Len(m_stuctConfigData.m_listObjFanCapacity[0]));
            }
        }
        public short ControllerSetupTableSize
        {
            get
            {
                // Starts from the size Utilities.sizeof reports for the setup table object; the
                // switch below then adds the size of the speed unit field for some versions.
                m_intDataSize = (short)(Utilities.@sizeof(m_stuctConfigData.m_objControllerSetupTableData));
                // Range cases compare the enum values by order, so every version from VER1 to VER4
                // shares one branch, and a value matched by no case falls to default. Example: if
                // the table reports 20 and the speed unit 2, VER5 returns 20 and VER9 returns 22.
                switch (MemoryVersion)
                {
                    case var @case when Memory_Version.VER1 <= @case && @case <= Memory_Version.VER4:
                            {
                                m_intDataSize = (short)(m_intDataSize);
                                break;
                            }

                    // VER5 keeps the base size unchanged.
                    case var case1 when case1 == Memory_Version.VER5:
                            {
                                m_intDataSize = (short)(m_intDataSize);
                                break;
                            }

                    // VER6 is the first version whose size includes the speed unit.
                    case var case2 when case2 == Memory_Version.VER6:
                            {
                                m_intDataSize = (short)(m_intDataSize + (short)(Utilities.@sizeof(m_stuctConfigData.m_enumWinSpeedUnit)));
                                break;
                            }

                    // VER7 keeps only the base size, although VER6 and VER8 onward both add the
                    // speed unit.
                    case var case3 when case3 == Memory_Version.VER7:
                            {
                                m_intDataSize = (short)(m_intDataSize);
                                break;
                            }

                    case var case4 when Memory_Version.VER8 <= case4 && case4 <= Memory_Version.VER10:
                            {
                                m_intDataSize = (short)(m_intDataSize + (short)(Utilities.@sizeof(m_stuctConfigData.m_enumWinSpeedUnit)));
                                break;
                            }

                    // The explicit int casts compare the same underlying values as the enum
                    // comparisons in the cases above.
                    case var case5 when (int)Memory_Version.VER11 <= (int)case5 && (int)case5 <= (int)Memory_Version.VER12:
                            {
                                m_intDataSize = (short)(m_intDataSize + (short)(Utilities.@sizeof(m_stuctConfigData.m_enumWinSpeedUnit)));
                                break;
                            }

                    default:
                            {
                                m_intDataSize = (short)(m_intDataSize + (short)(Utilities.@sizeof(m_stuctConfigData.m_enumWinSpeedUnit)));
                                break;
                            }
                }

                // The result is a short; each addition is cast back to short before it is stored.
                return m_intDataSize;
            }
        }
        public SIDE_VENT SideVentSelection { get => m_enumSideVentSelection; set => m_enumSideVentSelection = value; }
        /// <summary>
        /// Always returns 0, whatever the configuration holds.
        /// </summary>
        public short DataSizeTouch
        {
            get
            {
                return 0;
            }
        }
        public TempUnits TemperatureUnit { get => m_stuctConfigData.m_objControllerSetupTableData.m_enumTemperatureUnit; set => m_stuctConfigData.m_objControllerSetupTableData.m_enumTemperatureUnit = value; }
        public PressureUnits PressureUnit { get => m_stuctConfigData.m_objControllerSetupTableData.m_enumPressureUnit; set => m_stuctConfigData.m_objControllerSetupTableData.m_enumPressureUnit = value; }
        public WeightUnits WeightUnit { get => m_stuctConfigData.m_objControllerSetupTableData.m_enumWeightUnit; set => m_stuctConfigData.m_objControllerSetupTableData.m_enumWeightUnit = value; }
        /// <summary>
        /// Has no setter and follows LengthUnit: a length unit whose underlying value is 0 gives LT
        /// and any other value gives GL, so changing LengthUnit also changes this result.
        /// </summary>
        public VolumeUnits VolumeUnit { get => (m_stuctConfigData.m_objControllerSetupTableData.m_enumLengthUnit == 0 ? VolumeUnits.LT : VolumeUnits.GL); }
        public CapcityUnits CapacityUnit { get => m_stuctConfigData.m_objControllerSetupTableData.m_enumCapcityUnit; set => m_stuctConfigData.m_objControllerSetupTableData.m_enumCapcityUnit = value; }
        public LengthUnits LengthUnit { get => m_stuctConfigData.m_objControllerSetupTableData.m_enumLengthUnit; set => m_stuctConfigData.m_objControllerSetupTableData.m_enumLengthUnit = value; }
        public byte GrowingZone { get => m_stuctConfigData.m_objControllerSetupTableData.m_intGrowingZone; set => m_stuctConfigData.m_objControllerSetupTableData.m_intGrowingZone = value; }
        public YES_NO TunnelVentilation { get => m_stuctConfigData.m_objControllerSetupTableData.m_enumTunnelVentilation; set => m_stuctConfigData.m_objControllerSetupTableData.m_enumTunnelVentilation = value; }
        public YES_NO NaturalVentilation { get => m_stuctConfigData.m_objControllerSetupTableData.m_enumNaturalVentilation; set => m_stuctConfigData.m_objControllerSetupTableData.m_enumNaturalVentilation = value; }
        public YES_NO MinimumVentilation { get => m_stuctConfigData.m_objControllerSetupTableData.m_enumMinimumVentilation; set => m_stuctConfigData.m_objControllerSetupTableData.m_enumMinimumVentilation = value; }
        public YES_NO EmptyHouseMode { get => m_stuctConfigData.m_enumEmptyHouse; set => m_stuctConfigData.m_enumEmptyHouse = value; }
        public float ZeroPressure { get => m_stuctConfigData.m_intZeroPressure; set => m_stuctConfigData.m_intZeroPressure = value; }
        public float Reminder { get => m_stuctConfigData.m_intReminder; set => m_stuctConfigData.m_intReminder = value; }
        public float WodReduce { get => m_stuctConfigData.m_sngWODReduce; set => m_stuctConfigData.m_sngWODReduce = value; }
        /// <summary>
        /// Convert.ToInt32 rounds the stored float to the nearest integer, sending halves to the
        /// even neighbour, so 2.5 reads back as 2 and 3.5 as 4; the setter widens the int to float,
        /// so counts above 16,777,216 may not be held exactly.
        /// </summary>
        public int InitBirds { get => Convert.ToInt32(m_stuctConfigData.m_initBirds); set => m_stuctConfigData.m_initBirds = value; }
        public VentMode VentMode { get => m_stuctConfigData.m_enumVentMode; set => m_stuctConfigData.m_enumVentMode = value; }
        public bool FeedCycleInCycle { get => m_stuctConfigData.m_boolFeedCycleInCycle; set => m_stuctConfigData.m_boolFeedCycleInCycle = value; }
        public CurveSelector CurveSelector { get => m_stuctConfigData.m_enumCurveSelector; set => m_stuctConfigData.m_enumCurveSelector = value; }
        public ScaleMode ScaleMode { get => m_stuctConfigData.m_enumScaleMode; set => m_stuctConfigData.m_enumScaleMode = value; }
        public CurvePoint CurvePoint { get => m_stuctConfigData.m_enumByWeightCurvePoint; set => m_stuctConfigData.m_enumByWeightCurvePoint = value; }
        public YES_NO HeatCycle { get => m_stuctConfigData.m_enumHeatCycle; set => m_stuctConfigData.m_enumHeatCycle = value; }
        public byte ExternalDevice { get => m_stuctConfigData.m_intExtDev; set => m_stuctConfigData.m_intExtDev = value; }
        public VarHeatMode HeatMode { get => m_stuctConfigData.m_enumHeatMode; set => m_stuctConfigData.m_enumHeatMode = value; }
        public SpeedUnits SpeedUnit { get => m_stuctConfigData.m_enumWinSpeedUnit; set => m_stuctConfigData.m_enumWinSpeedUnit = value; }
        public LevelControl LevelControl { get => m_stuctConfigData.m_enumLevelControl; set => m_stuctConfigData.m_enumLevelControl = value; }
        public short ThermostatTemperature { get => m_stuctConfigData.m_intThermostatTemperature; set => m_stuctConfigData.m_intThermostatTemperature = value; }
        public ZoneInletOperationMode ZoneInletOpMode { get => m_stuctConfigData.m_enumZoneInletOpMode; set => m_stuctConfigData.m_enumZoneInletOpMode = value; }
        public byte ExtensionFirstCardNumber { get => m_stuctConfigData.m_intExtensionFirstCardNumber; set => m_stuctConfigData.m_intExtensionFirstCardNumber = value; }
        public CONTROLLER_HISTORY_RESULOTION HistoryResolution { get => m_stuctConfigData.m_objControllerSetupTableData.m_enumHistoryResolution; set => m_stuctConfigData.m_objControllerSetupTableData.m_enumHistoryResolution = value; }
        public byte FirstTunnelLevel { get => m_stuctConfigData.m_intFirstTunnelLevel; set => m_stuctConfigData.m_intFirstTunnelLevel = value; }
        public byte FeedByQuantity { get => m_stuctConfigData.m_intFeedByQuantity; set => m_stuctConfigData.m_intFeedByQuantity = value; }
        /// <summary>
        /// The setter stores the caller's list reference itself, and the getter hands out the live
        /// list, so changes made through either reference show up here and in get_FanCapacity.
        /// </summary>
        public List<ControllerFanAirCapacityData> FansCapacity { get => m_stuctConfigData.m_listObjFanCapacity; set => m_stuctConfigData.m_listObjFanCapacity = value; }
        /// <summary>
        /// Returns the AirCapacity of the first entry whose DeviceID equals FanID, so any later
        /// duplicates are ignored. When no entry matches, First throws InvalidOperationException,
        /// and that, like any other exception here, including a null list, becomes 0, so a missing
        /// fan and a fan with zero capacity look the same to the caller.
        /// </summary>
        public float get_FanCapacity(int FanID)
        {
            try
            {
                return m_stuctConfigData.m_listObjFanCapacity.First(x => (x.DeviceID == FanID)).AirCapacity;
            }
            catch (Exception)
            {
                return 0;
            }
        }
        /// <summary>
        /// Changing this after construction changes what ControllerSetupTableSize returns on its
        /// next read.
        /// </summary>
        public Memory_Version MemoryVersion { get => m_enumMemoryVersion; set => m_enumMemoryVersion = value; }
        public byte BroodinZone { get => m_intBroodinZone; set => m_intBroodinZone = value; }

        /// <summary>
        /// Like the other byte settings, passed straight through to structConfigData with no range
        /// check.
        /// </summary>
        public byte SwitchChangeFlag { get => m_stuctConfigData.m_intSwitchChangeFlag; set => m_stuctConfigData.m_intSwitchChangeFlag = value; }
        public byte TempReminderFlag { get => m_stuctConfigData.m_intTempReminderFlag; set => m_stuctConfigData.m_intTempReminderFlag = value; }

    }

}
