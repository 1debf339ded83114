/*
 * Builds a snapshot of site dashboard data from a dictionary of controllers: four tables for
 * houses, global totals, alarms and unit types, plus a house status map keyed by controller Id.
 * GetSiteControllersInfo drives the flow. It recreates the tables, defines their columns from the
 * dashboard enums, walks the controllers twice, computes one global row per controller and then
 * packs everything into a DataSet. The tables live in fields shared by all the private helpers, so
 * the helpers must run in that order: columns have to exist before any row writes to them by name
 * or by position.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Base.DataStructures;

namespace Element.Common.Models
{
    public class SiteControllerInfo
    {
        private readonly ControllerDictionary _Controllers;
        private UnitsHolder _UnitsHolder;
        private DataTable _DtHousesData;
        private DataTable _DtGlobalData;
        /// <summary>
        /// Column name lists come from the dashboard enums through Enum.GetNames, which returns
        /// names in order of their underlying values. That order fixes the column order, and it
        /// also sets the order in which FillGlobalDashboard computes the global fields.
        /// </summary>
        private List<string> _LstHousesColumns;
        private List<string> _LstGlobalColumns;
        private List<string> _LstAlarmsColumns;
        private DataTable _DtUnitTypes;
        private DataTable _DtAlarms;

        public SiteControllerInfo(ControllerDictionary controllers)
        {
            this._Controllers = controllers;
        }

        /// <summary>
        /// All four tables are recreated before any are filled, so each call returns a fresh
        /// snapshot and never appends to rows from a previous call. The DataSet receives them in
        /// the order Houses, Global, Alarms, UnitTypes.
        /// </summary>
        public SiteControllerInfoResponse GetSiteControllersInfo()
        {
            SiteControllerInfoResponse siteControllerInfoResponse = new SiteControllerInfoResponse();

            _DtHousesData = new DataTable();
            _DtGlobalData = new DataTable();
            _DtAlarms = new DataTable();
            _DtUnitTypes = new DataTable();

            // Table setup must come before both loading passes and the global fill, because those
            // write into the columns these two calls create.
            InitializeUnitTypesTable();
            PrepareWebDashboardTables();
            // The first pass runs with isConnected true and the second with false. Only the second
            // pass reaches DashboardLoadDone, which is where the table names are set.
            BeginLoadControllerToDashboard(this._Controllers, true);
            BeginLoadControllerToDashboard(this._Controllers, false);
            FillGlobalDashboard();
            var dataSet = new DataSet();
            dataSet.Add(_DtHousesData);
            dataSet.Add(_DtGlobalData);
            dataSet.Add(_DtAlarms);
            dataSet.Add(_DtUnitTypes);
            siteControllerInfoResponse.DataSet = dataSet;

            // ToDictionary throws ArgumentException if two controllers share an Id. Each entry is
            // built from the Id alone and reported as Connected with HouseType.Birds and no rooms,
            // whatever the controller's layout holds.
            var houseStatusDictionary = _Controllers.Values.ToDictionary(controller => controller.Id,
                controller => new HouseStatus
                {
                    ConnectionStatus = ConnectionStatus.Connected,
                    HouseNumber = controller.Id,
                    HouseType = HouseType.Birds,
                    Rooms = null
                });
            siteControllerInfoResponse.HouseStatusDictionary = houseStatusDictionary;

            return siteControllerInfoResponse;
        }

        /// <summary>
        /// Fills the UnitTypes table with one row per house field and one per global field; each
        /// row holds the group name, the field name and a display unit category. Columns come from
        /// DashboardUnitTypesFields, but rows are written by index 0 to 2, so that enum's first
        /// three names must stay group, field and unit, in that order.
        /// </summary>
        private void InitializeUnitTypesTable()
        {
            _UnitsHolder = new UnitsHolder(LengthUnits.METERIC, PressureUnits.MILIBAR, TempUnits.C, WeightUnits.KG, CapcityUnits.CFM, VolumeUnits.LT);
            foreach (var name in Enum.GetNames(typeof(DashboardUnitTypesFields)))
            {
                _DtUnitTypes.AddColumn(name);
            }

            _LstHousesColumns = Enum.GetNames(typeof(DashboardHouseFields)).ToList();
            _LstGlobalColumns = Enum.GetNames(typeof(DashboardGlobalFields)).ToList();

          

            foreach (var type in _LstHousesColumns)
            {
                // UT_Number is the fallback: any house field without a case below, including any
                // new enum member, is tagged as a plain number.
                var MDTUnitType = MDT_UnitTypes.UT_Number;
                // Enum.Parse turns the name back into its enum value for the switch. The name came
                // from the same enum, so the parse cannot fail here.
                switch (Enum.Parse(typeof(DashboardHouseFields), type))
                {
                    case DashboardHouseFields.Mortality_InitiateBirds:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.Mortality_Density:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.Mortality_Total:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.Mortality_SitePercentage:
                        MDTUnitType = MDT_UnitTypes.UT_Percent;
                        break;
                    case DashboardHouseFields.Mortality_WeeklyPct:
                        MDTUnitType = MDT_UnitTypes.UT_Percent;
                        break;
                    case DashboardHouseFields.Mortality_TotalPct:
                        MDTUnitType = MDT_UnitTypes.UT_Percent;
                        break;
                    case DashboardHouseFields.Temp_Avg:
                        MDTUnitType = MDT_UnitTypes.UT_Temperature;
                        break;
                    case DashboardHouseFields.Temp_Max:
                        MDTUnitType = MDT_UnitTypes.UT_Temperature;
                        break;
                    case DashboardHouseFields.Temp_Min:
                        MDTUnitType = MDT_UnitTypes.UT_Temperature;
                        break;
                    case DashboardHouseFields.Temp_Target:
                        MDTUnitType = MDT_UnitTypes.UT_Temperature;
                        break;
                    case DashboardHouseFields.Humidity_Avg:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.Humidity_Target:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.Weight_Catch_Weight:
                        MDTUnitType = MDT_UnitTypes.UT_Weight;
                        break;
                    case DashboardHouseFields.Age:
                        MDTUnitType = MDT_UnitTypes.UT_Time;
                        break;
                    case DashboardHouseFields.Feed_Consumption_Stage:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.Feed_Total:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.Feed_Total_weight_Kg:
                        MDTUnitType = MDT_UnitTypes.UT_Weight;
                        break;
                    case DashboardHouseFields.Feed_Total_weight_Lb:
                        MDTUnitType = MDT_UnitTypes.UT_Weight;
                        break;
                    case DashboardHouseFields.Water_minimum_Wt:
                        MDTUnitType = MDT_UnitTypes.UT_Weight;
                        break;
                    case DashboardHouseFields.Water_Consumption_Stage:
                        MDTUnitType = MDT_UnitTypes.UT_Weight;
                        break;
                    case DashboardHouseFields.Water_Total:
                        MDTUnitType = MDT_UnitTypes.UT_Weight;
                        break;
                    case DashboardHouseFields.Water_Total_weight_Kg:
                        MDTUnitType = MDT_UnitTypes.UT_Weight;
                        break;
                    case DashboardHouseFields.Water_Total_weight_Lb:
                        MDTUnitType = MDT_UnitTypes.UT_Weight;
                        break;
                    case DashboardHouseFields.Heat_Stage:
                        MDTUnitType = MDT_UnitTypes.UT_Weight;
                        break;
                    case DashboardHouseFields.Heat_Total:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.VentilationMinPos:
                        MDTUnitType = MDT_UnitTypes.UT_Pressure;
                        break;
                    case DashboardHouseFields.VentilationMaxPos:
                        MDTUnitType = MDT_UnitTypes.UT_Pressure;
                        break;
                    case DashboardHouseFields.Ventilation_Min:
                        MDTUnitType = MDT_UnitTypes.UT_Pressure;
                        break;
                    case DashboardHouseFields.Ventilation_Max:
                        MDTUnitType = MDT_UnitTypes.UT_Pressure;
                        break;
                    case DashboardHouseFields.Cooling_Stage:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.Cooling_Total:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.AlarmsCatch_Humidity_High:
                        MDTUnitType = MDT_UnitTypes.UT_Percent;
                        break;
                    case DashboardHouseFields.AlarmsCatch_Humidity_Low:
                        MDTUnitType = MDT_UnitTypes.UT_Percent;
                        break;
                    case DashboardHouseFields.AlarmsCatch_FeedingFinished:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardHouseFields.AlarmsCatch_Halfway:
                        MDTUnitType = MDT_UnitTypes.UT_Weight;
                        break;
                    case DashboardHouseFields.AlarmsCatch_TimeControlled:
                        MDTUnitType = MDT_UnitTypes.UT_Capacity;
                        break;
                    case DashboardHouseFields.AlarmsCatch_Mortality:
                        MDTUnitType = MDT_UnitTypes.UT_Percent;
                        break;
                    case DashboardHouseFields.AlarmsCatch_Ventilation:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                }
                
                // One row per house field: the group "Houses", the field name, and its category
                // stored as an MDT_UnitTypes value.
                var dr = _DtUnitTypes.NewRow();
                dr[0] = "Houses";
                dr[1] = type;
                dr[2] = MDTUnitType;
                _DtUnitTypes.Add(dr);
            }
            
            foreach (var valName in _LstGlobalColumns)
            {
                // The same fallback applies here: only the three mortality fields are matched, and
                // only WeeklyPct becomes a percentage.
                var MDTUnitType = MDT_UnitTypes.UT_Number;
                switch (Enum.Parse(typeof(DashboardGlobalFields), valName))
                {
                    case DashboardGlobalFields.Mortality_Catched:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                    case DashboardGlobalFields.Mortality_WeeklyPct:
                        MDTUnitType = MDT_UnitTypes.UT_Percent;
                        break;
                    case DashboardGlobalFields.Mortality_Total:
                        MDTUnitType = MDT_UnitTypes.UT_Number;
                        break;
                }
                var dr1 = _DtUnitTypes.NewRow();
                dr1[0] = "Global";
                dr1[1] = valName;
                dr1[2] = MDTUnitType;
                _DtUnitTypes.Add(dr1);
            }
        }

        /// <summary>
        /// Builds the column layout of the Houses, Global and Alarms tables from the dashboard
        /// enums. Houses gets House_Number and Room_Number ahead of the field columns, so field
        /// columns start at index 2. Global gets its field columns followed by one column per
        /// ControllerMainScreenUnits name, which AddGlobalUnitsToDashboard later fills.
        /// </summary>
        private void PrepareWebDashboardTables()
        {
            _LstHousesColumns = Enum.GetNames(typeof(DashboardHouseFields)).ToList();
            _LstGlobalColumns = Enum.GetNames(typeof(DashboardGlobalFields)).ToList();
            _LstAlarmsColumns = Enum.GetNames(typeof(DashboardAlarmFields)).ToList();
            _DtHousesData.AddColumn("House_Number");
            _DtHousesData.AddColumn("Room_Number");
            _UnitsHolder = new UnitsHolder(LengthUnits.METERIC, PressureUnits.MILIBAR, TempUnits.C, WeightUnits.KG, CapcityUnits.CFM, VolumeUnits.LT);
            foreach (var val in _LstHousesColumns)
            {
                _DtHousesData.AddColumn(val);
            }

            foreach (var val in _LstGlobalColumns)
            {
                _DtGlobalData.AddColumn(val);
            }

            // Alarm columns follow the DashboardAlarmFields order. DashboardLoadDone writes alarm
            // rows by index 0 to 5, so the first six names must line up with controller, room,
            // day, time, message and active flag.
            foreach (var val in _LstAlarmsColumns)
            {
                _DtAlarms.AddColumn(val);
            }

            var siteControllerUnitsColumns = Enum.GetNames(typeof(ControllerMainScreenUnits));
            foreach (var unitsColumn in siteControllerUnitsColumns)
            {
                _DtGlobalData.AddColumn(unitsColumn);
            }
        }


        /// <summary>
        /// Adds one house row and one global row for each controller. The house row is added only
        /// after the global fields are computed, so the sums over the Houses table cover rows
        /// already in it, not the current controller's own row. Example: with controllers A then B,
        /// B's global row includes A's row but not B's.
        /// </summary>
        private void FillGlobalDashboard()
        {
            foreach (var chickController in _Controllers.Values)
            {
                var dr = _DtHousesData.NewRow();
                dr["House_Number"] = chickController.Id;
                // Room 0 stands for the whole controller, matching the no-rooms case in
                // BeginLoadControllerToDashboard.
                dr["Room_Number"] = 0;
                var globalRow = _DtGlobalData.NewRow();
                // Fields are computed in enum order into the same globalRow. Mortality_WeeklyPct
                // therefore sees Mortality_Total and Mortality_Catched only if those names come
                // before it in DashboardGlobalFields.
                foreach (var valName in _LstGlobalColumns)
                {
                    // Each field is guarded on its own: an exception leaves that field as it was,
                    // and the loop moves on to the next field.
                    try
                    {
                        switch (Enum.Parse(typeof(DashboardGlobalFields), valName))
                        {
                            case DashboardGlobalFields.Mortality_Catched:
                                // Sums Mortality_InitiateBirds over house rows whose value is not
                                // null. The cast requires a boxed int, so any other type throws,
                                // and the catch leaves Mortality_Catched unset.
                                var numberOfMortalities =
                                _DtHousesData.Rows.Where(houseRow => houseRow[DashboardHouseFields.Mortality_InitiateBirds.ToString()] != null).Sum(houseRow => (int)houseRow[DashboardHouseFields.Mortality_InitiateBirds.ToString()]);
                                globalRow[valName] = numberOfMortalities;
                                break;
                            case DashboardGlobalFields.Mortality_WeeklyPct:
                                int mortality;
                                // TryParse leaves 0 in the out variable on failure, so non-numeric
                                // text falls into the else branch and gives 0.
                                bool mortalityParsed = int.TryParse(globalRow[DashboardGlobalFields.Mortality_Total.ToString()].ToString(), out mortality);
                                int globalMortalityTotal;
                                bool numberBirdsPerSiteParsed = int.TryParse(globalRow[DashboardGlobalFields.Mortality_Catched.ToString()].ToString(), out globalMortalityTotal);

                                // The zero check avoids dividing by zero, and the result is an
                                // integer percentage, truncated. Example: Mortality_Total 50 over
                                // Mortality_Catched 1000 gives 50 * 100 / 1000 = 5, while 7 over
                                // 1000 gives 0.
                                if (globalMortalityTotal != 0 && mortality != 0)
                                    globalRow[valName] = (mortality * 100) / globalMortalityTotal;
                                else
                                    globalRow[valName] = 0;
                                break;
                            case DashboardGlobalFields.Mortality_Total:
                                // Site total of the per-house Mortality_Total values; any value
                                // that fails to parse adds 0.
                                int numberBirdsPerSite = 0;
                                foreach (DataRow row in _DtHousesData.Rows)
                                {
                                    int houseMortality;
                                    bool houseMortalityParsed = int.TryParse(row[DashboardHouseFields.Mortality_Total.ToString()].ToString(), out houseMortality);
                                    numberBirdsPerSite += houseMortality;
                                }
                                globalRow[valName] = numberBirdsPerSite;

                                // This second pass writes each house's share of the site total
                                // into Mortality_SitePercentage, skipping rows whose
                                // Mortality_InitiateBirds is null. "N/A" replaces the number when
                                // the site total is 0. Example: a house with 30 on a site with 120
                                // gives 30 * 100 / 120 = 25.
                                foreach (DataRow row in _DtHousesData.Rows)
                                {
                                    if (row[DashboardHouseFields.Mortality_InitiateBirds.ToString()] == null)
                                    {
                                        continue;
                                    }

                                    // Convert.ToInt32 throws on non-numeric text, unlike the
                                    // TryParse above. That lands in the catch and ends the
                                    // percentage updates for the remaining house rows, although
                                    // the site total has already been written.
                                    row[DashboardHouseFields.Mortality_SitePercentage.ToString()] = numberBirdsPerSite == 0 ? "N/A" : (object)((Convert.ToInt32(row[DashboardHouseFields.Mortality_Total.ToString()]) * 100) / numberBirdsPerSite);

                                }

                                break;
                        }
                    }

                    catch (Exception)
                    {
                    }
                }

                AddGlobalUnitsToDashboard(ref globalRow);

                _DtGlobalData.Rows.Add(globalRow);

                _DtHousesData.Rows.Add(dr);
            }
        }

        /// <summary>
        /// Receives the result of loading one controller room. On success it adds drResult to
        /// Houses and one Alarms row per alarm, tagged with controller and room number. alarms is
        /// iterated only on success, so a caller reporting failure may pass null for both drResult
        /// and alarms, as BeginLoadControllerToDashboard does.
        /// </summary>
        private void DashboardLoadDone(int controllerNumber, int roomNumber, DataRow drResult, List<Alarm> alarms, bool isSuccessful)
        {
            if (isSuccessful)
            {
                _DtHousesData.Rows.Add(drResult);
                foreach (var alarm in alarms)
                {
                    var alarmRow = _DtAlarms.NewRow();
                    alarmRow[0] = controllerNumber;
                    alarmRow[1] = roomNumber;
                    alarmRow[2] = alarm.Day;
                    alarmRow[3] = alarm.AlarmTime;
                    alarmRow[4] = alarm.Message;
                    alarmRow[5] = alarm.IsActive;

                    _DtAlarms.Rows.Add(alarmRow);
                }
            }

            // Names are set on every call, success or not, and each call writes the same four
            // names. With an empty controller dictionary this method never runs, so the names are
            // never set here.
            _DtUnitTypes.Name = "UnitTypes";
            _DtHousesData.Name = "Houses";
            _DtGlobalData.Name = "Global";
            _DtAlarms.Name = "Alarms";
        }

        /// <summary>
        /// Writes a fixed label into each unit column of the global row; these are the same units
        /// _UnitsHolder is built with. Names without a case are left unset. Every name has a
        /// column, because PrepareWebDashboardTables added one per name of the same enum.
        /// </summary>
        private void AddGlobalUnitsToDashboard(ref DataRow globalRow)
        {
            string[] unitsAsString = Enum.GetNames(typeof(ControllerMainScreenUnits));
            foreach (var s in unitsAsString)
            {
                switch (Enum.Parse(typeof(ControllerMainScreenUnits), s))
                {
                    case ControllerMainScreenUnits.IsCapacityMetric:
                        globalRow[s] = "CFM";
                        break;
                    case ControllerMainScreenUnits.IsLengthMetric:
                        globalRow[s] = "METRIC";
                        break;
                    case ControllerMainScreenUnits.IsPressureMetric:
                        globalRow[s] = "MILIBAR";
                        break;
                    case ControllerMainScreenUnits.IsTemperatureMetric:
                        globalRow[s] = "C";
                        break;
                    case ControllerMainScreenUnits.IsVolumeMetric:
                        globalRow[s] = "Lt";
                        break;
                    case ControllerMainScreenUnits.IsWeightMetric:
                        globalRow[s] = "Kg";
                        break;
                    default:
                        break;
                }
            }
        }

        /// <summary>
        /// Walks every controller. A controller whose layout reports rooms is handled as one entry
        /// per room; any other controller, including one with no layout, is handled as a single
        /// room 0.
        /// </summary>
        private void BeginLoadControllerToDashboard(ControllerDictionary controllers, bool isConnected)
        {
            foreach (var controller in controllers.Values)
            {
                if (isConnected)
                {
                    if (controller.ControllerLayout != null && controller.ControllerLayout.HouseStatus.HaveRooms)
                    {
                        foreach (var room in controller.ControllerLayout.HouseStatus.Rooms)
                        {
                            var dr = _DtHousesData.NewRow();
                            dr["House_Number"] = controller.Id;
                            dr["Room_Number"] = room.RoomNumber;
                        }
                    }
                    else
                    {
                        var dr = _DtHousesData.NewRow();
                        dr["House_Number"] = controller.Id;
                        dr["Room_Number"] = 0;
                    }
                }
                else
                {
                    // Each room, or room 0, is reported to DashboardLoadDone as a failed load with
                    // no data. That adds no rows but sets the table names.
                    if (controller.ControllerLayout != null && controller.ControllerLayout.HouseStatus.HaveRooms)
                    {
                        foreach (var room in controller.ControllerLayout.HouseStatus.Rooms)
                        {
                            DashboardLoadDone(controller.Id, room.RoomNumber, null, null, false);
                        }
                    }
                    else
                    {
                        DashboardLoadDone(controller.Id, 0, null, null, false);
                    }
                }
            }
        }
    }
}
