/*
 * Turns a HAL response table into this dictionary of RnblDataTable objects keyed by table name.
 * Create picks a subclass from the lowercased table name and then awaits Build on it. Build looks
 * up controller-version metadata, tags the table as Menu or Settings, and adds one CommonDataItem
 * per mapped field and per row ID. Subclasses adjust the result through GetIgnoredFields,
 * BeforeRnblTableInit and BuildCustom. GetSetPointTable reads a room's synchronized cache before
 * falling back to a HAL request.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using Element.Common.Extensions;
using Element.Common.Interfaces;
using Element.Common.Std.Interfaces.Data.Models;
using Element.Common.Std.Services;
using Element.Common.Std.Models;

namespace Element.Common.Models
{
    public class RnblData : Dictionary<string, RnblDataTable>
    {
        /// <summary>
        /// Replaces a HAL value that equals the schema's NaValue for that item.
        /// </summary>
        protected const string NA = "N/A";

        private static IControllerManager _controllerManager;
        /// <summary>
        /// Resolved from the service locator on first access and reused by every instance
        /// afterwards.
        /// </summary>
        protected static IControllerManager ControllerManager =>
            _controllerManager ?? (_controllerManager = RnblServiceLocator.Instance.GetControllerManager());

        /// <summary>
        /// Keys are lowercase because Create lowercases the table name before the lookup. A name
        /// missing from this map falls back to a plain RnblData.
        /// </summary>
        private static readonly Dictionary<string, Func<RnblData>> Constructors =
            new Dictionary<string, Func<RnblData>>
            {
                { "dashboard", () => new DashboardData() },
                { "timers", () => new TimersData() },
                { "minmaxlevels", () => new MinMaxLevelsData() },
                { "heaters", () => new HeatersData() },
                { "heaterssg", () => new HeatersSGData() },
                { "historyalarm", () => new HistoryAlarmsData() },
                { "historyevent", () => new HistoryEventsData() },
                { "historyeventsg", () => new HistoryEventsSGData() },
                { "historyheaters", () => new HistoryHeatersData() },
                { "ventlevelsfulltable", () => new VentLevelsFullTableData() },
                { "ventlevels", () => new VentLevelsData() },
                { "curtainlevels", () => new CurtainLevelsData() },
                { "historyheaterssg", () => new HistoryHeatersSGData() },
                { "varfanlevels", () => new VarFanLevelsData() }
            };

        /// <summary>
        /// A null table name yields an empty RnblData without calling Build. For example, "Heaters"
        /// becomes "heaters" and produces a HeatersData.
        /// </summary>
        public static async Task<RnblData> Create(HalResponseTable halTable, bool isForExportData = false)
        {
            var name = halTable.Name?.ToLower();
            if (name == null)
                return new RnblData();

            var constructor = Constructors.GetOrDefault(name);
            var Data = constructor != null ? Constructors[name]() : new RnblData();
            
            await Data.Build(halTable, isForExportData);
            return Data;
        }

        protected virtual Dictionary<string, string[]> IgnoredFields { get; } = new Dictionary<string, string[]>();
        protected virtual Dictionary<string, string[]> IgnoredFieldsSG { get; } = new Dictionary<string, string[]>();

        /// <summary>
        /// The result holds at most one entry, keyed by RnblTableName. It is added only when the
        /// controller-version metadata knows halTable.Name.
        /// </summary>
        public virtual async Task Build(HalResponseTable halTable, bool isForExportData = false)
        {
            var str_halTable_Name = halTable.Name;
            var dbRow = new RnblDataTable();
            // The base implementation returns null, which means no fields are skipped.
            var tableIgnoredFields = await GetIgnoredFields(halTable.HouseNumber, halTable.RoomNumber);

            dbRow.RnblTableName = str_halTable_Name;
            
            var logger = RnblServiceLocator.Instance.GetLogger();

            var metaDataService = RnblServiceLocator.Instance.GetMetaDataService();

            var controllerManager = RnblServiceLocator.Instance.GetControllerManager();

            var controller = controllerManager.GetController(halTable.HouseNumber);

            // Metadata dictionaries are matched by a key that contains the controller's full MDT
            // version. The menu lookups below match on only its first four characters.
            var totalFields =
              metaDataService
                .MetaDataList
                .FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion))
                .Value;

            var controllerMenuLists =
              metaDataService
                .ControllersMenuList
                .FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4)))
                .Value;

            var controllerMenuPageElements =
              metaDataService
                .ControllersMenuPageElements
                .FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4)))
                .Value;

            var halToRNBL =
              metaDataService
                .RnblToHalDictionaryList
                .FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion))
                .Value;

            var metaData = 
              metaDataService
                .ControllersTableGridsMetaData
                .FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion))
                .Value;

            // Set when the table's first metadata field is RowNum. Every kept field, RowNum
            // included, then also gets a field-only CommonDataItem before its row values.
            var refreshKeyGenerator = false;

            if (metaData.TryGetValue(halTable.Name, out var tableMeta))
            {
                // compute type
                // check in MenuPageElements and MenuList
                if (totalFields.ContainsKey(halTable.Name))
                {
                    // SingleOrDefault throws if two menu entries share this command name. If there
                    // are none, it yields the default menu ID.
                    var menuId = controllerMenuLists.Where(m => m.Value.CommandName == halTable.Name).Select(mid => mid.Value.MenuId).SingleOrDefault();

                    if (controllerMenuPageElements.ContainsKey(menuId))
                    {
                        try
                        {
                            var menuPageElementTable = controllerMenuPageElements[menuId];

                            var settingControl = menuPageElementTable.FirstOrDefault(mpe => mpe.AttributeName == "SettingControl");

                            // A page element named "SettingControl" marks a Settings table;
                            // otherwise the table is a Menu. If either lookup fails, TableType
                            // keeps its default.
                            dbRow.TableType = settingControl == null
                            ? CommonTableType.Menu
                            : CommonTableType.Settings;
                        }
                        catch (Exception e)
                        {
                            logger.Error("error in parsing a MenuPageElements item " + e.Message);
                        }
                    }
                    else
                    {
                        logger.Error("cannot determine table type (SettingControl || Menu) for table " + halTable.Name);
                    }
                }
                else
                {
                    logger.Error("MetaData cannot recognize table " + halTable.Name);
                }

                BeforeRnblTableInit(halTable);
                if (tableMeta[0].FieldName == "RowNum") { refreshKeyGenerator = true; }

                foreach (var field in tableMeta)
                {
                    if (tableIgnoredFields != null && tableIgnoredFields.Contains(field.FieldName))
                        continue;

                    // Fields without a HAL name are skipped, except RowNum, which is handled only
                    // by the header step below.
                    halToRNBL.TryGetValue(field.FieldName, out var halName);

                    if (halName == null && field.FieldName != "RowNum")
                    {
                        continue;
                    }
                    if (refreshKeyGenerator)
                    {
                        dbRow.Add(new CommonDataItem(field));
                    }
                    if (field.FieldName == "RowNum")
                    {
                        continue;
                    }

                    // Rows arrive as name/value items sharing an Id. Grouping by Id gives one
                    // logical row per group, so each field adds one item per row.
                    var halDataGroupedByID = halTable.Rows.GroupBy(
                                                  r => r.Id,
                                                  (key, g) => new { ID = key, Rows = g.ToList() });

                    foreach (var group in halDataGroupedByID)
                    {
                        // Takes the first item in the row whose name matches the mapped HAL name.
                        // A row missing it is logged and skipped, so rows can end up with uneven
                        // item counts.
                        var halItem = group.Rows.FirstOrDefault(x => x.Name.Equals(halName));

                        totalFields.TryGetValue(halTable.Name, out var current);

                        // Format and NaValue come from the table's schema row with the same name.
                        // Both are null when the table or item is absent there.
                        var fieldToFind = current?.Rows.Where(x => halItem != null && x.Name.Equals(halItem.Name)).Select(x => x.Format).SingleOrDefault();
                        var naValue = current?.Rows.Where(x => halItem != null && x.Name.Equals(halItem.Name)).Select(x => x.NaValue).SingleOrDefault();

                        if (halItem != null)
                        {
                            //Temp hack untill Schema is fixed
                            if (halItem.Value == naValue) halItem.Value = NA;

                            // Splits the integer into its three low bytes. On a little-endian
                            // machine, 0x00030205 becomes "3.2r5", and an unparsable value becomes
                            // 0, giving "0.0r0".
                            if (halName == "SoftVersion")
                            {
                                int ver;
                                Int32.TryParse(halItem.Value, out ver);

                                byte[] bytes = BitConverter.GetBytes(ver);
                                
                                halItem.Value = bytes[2].ToString() + '.' + bytes[1] + 'r' + bytes[0];
                            }

                            var currentElement = new CommonDataItem(field, halItem, fieldToFind);
                            dbRow.Add(currentElement);
                        }
                        else
                        {
                            logger.Error("MetaData cannot recognize item " + halName);
                        }
                    }
                }

                // Export builds skip subclass post-processing and keep the raw items.
                if (!isForExportData)
                    BuildCustom(dbRow);
                // Dictionary.Add throws if this instance already holds this table name, so Build
                // is meant to run once per name.
                Add(dbRow.RnblTableName, dbRow);
            }
            else
            {
                // Unknown tables leave this instance unchanged.
                logger.Warn("MetaData cannot recognize table " + halTable.Name);
                return;
            }
        }

        /// <summary>
        /// Uses the cached table only when the controller has a cache entry for this house and room
        /// that reports IsSynchronized. Otherwise it awaits a HAL get command and returns null if
        /// there is no response.
        /// </summary>
        protected async Task<HalResponseTable> GetSetPointTable(string setPointName, int houseNum, int roomNum)
        {
            Controller controller = ControllerManager.Controllers.GetOrDefault(houseNum);
            Dictionary<int, Dictionary<int, Cache>> cache = controller?.Cache;
            if (cache != null && cache.Count != 0 && cache.TryGetValue(houseNum, out var roomCaches) && roomCaches.TryGetValue(roomNum, out var roomCache) && roomCache?.IsSynchronized == true)
            {
                var table = roomCache.GetOriginalTable(setPointName);
                if (table != null)
                {
                    return table;
                }
            }
            var halService = RnblServiceLocator.Instance.GetHalService();
            var response = await halService.SendGetCommandAsync(setPointName, houseNum, roomNum);
            return response?.Table;
        }
        /// <summary>
        /// Override to hide fields by metadata FieldName for a given house and room.
        /// </summary>
        protected virtual Task<string[]> GetIgnoredFields(int houseNum, int roomNum)
        {
            return Task.FromResult<string[]>(null); 
        }
        
        /// <summary>
        /// Runs after table type detection and before any field is converted, so subclasses can
        /// adjust the HAL table first.
        /// </summary>
        protected virtual void BeforeRnblTableInit(HalResponseTable table)
        {
        }

        /// <summary>
        /// Runs on the completed table just before it is stored, unless the build is for export.
        /// </summary>
        protected virtual void BuildCustom(RnblDataTable item)
        {
        }
    }
}
