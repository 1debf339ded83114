/*
 * Loads table metadata files and the menu, set-point and grid files of each controller type, all
 * in the constructor, and exposes them as lookup dictionaries keyed by a controller tag such as
 * "_T47". The constructor first reads every metadata file into MetaDataList. Then, for each
 * handled controller type, it builds that type's menu and set-point maps, and builds grid metadata
 * and field-name maps for each metadata set whose key holds the type's tag. That order is required
 * because the second pass reads MetaDataList. The query methods choose a metadata set or menu list
 * by matching a controller's MDT version string against those keys.
 */
using Element.Common.Interfaces;
using Element.Common;
using Element.Common.Models;
using Element.Common.Std.Models;
using Element.RNBLNext.Models;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Element.RNBLNext.Services
{
    public class MetaDataService : IMetaDataService
    {
        /// <summary>
        /// Holds the tables of the last file read in the constructor's file loop; every file's
        /// tables are also kept in MetaDataList under their own key.
        /// </summary>
        public Dictionary<string, TableMetaData> MetaData { get; }
        /// <summary>
        /// Table metadata per file, keyed by the part of the file path from its first underscore up
        /// to, not including, its last dot.
        /// </summary>
        public Dictionary<string, Dictionary<string, TableMetaData>> MetaDataList { get; }
        /// <summary>
        /// Replaced for each matching metadata set in the constructor, so afterwards it holds only
        /// the last set's map; the map of every set stays in HalToRnblDictionaryList under the
        /// metadata key.
        /// </summary>
        public Dictionary<string, string> HalToRnblDictionary { get; } = new Dictionary<string, string>();
        public Dictionary<string, Dictionary<string, string>> HalToRnblDictionaryList { get; } = new Dictionary<string, Dictionary<string, string>>();
        public Dictionary<string, string> RnblToHalDictionary { get; } = new Dictionary<string, string>();
        public Dictionary<string, Dictionary<string, string>> RnblToHalDictionaryList { get; } = new Dictionary<string, Dictionary<string, string>>();
        public ElementMDTDictionary ElementMDTDictionary { get; }
        public Dictionary<string, ElementMDTDictionary> ControllersElementMDTDictionary { get; }
        public MenuListDictionary MenuList { get; }
        public Dictionary<string, MenuListDictionary> ControllersMenuList { get; }
        public MenuPageElementDictionary MenuPageElements { get; }
        public Dictionary<string, MenuPageElementDictionary> ControllersMenuPageElements { get; }
        /// <summary>
        /// A fixed table built in code rather than from files; several of its text keys carry a %d
        /// placeholder.
        /// </summary>
        public Dictionary<AlarmId, string> AlarmEnumToStringDictionary { get; } = new Dictionary<AlarmId, string>(){
            {AlarmId.Invalid, "PP_H_AlarmInvalid"},
            {AlarmId.Alarm_Bluetooth_Adaptor_Not_Found, "Alarm_List_0"},
            {AlarmId.Alarm_Compressor_N, "Alarm_List_1"},
            {AlarmId.Alarm_Pump_N, "Alarm_List_2"},
            {AlarmId.Sens_Low_Temp_Limit,"AlarmSettingParameters.Sens_Low_Temp_Limit"},
            {AlarmId.Sens_high_Temp_Limit,"AlarmSettingParameters.Sens_high_Temp_Limit"},
            {AlarmId.Alarm_Format_USB_Disk, "Alarm_List_31"},
            {AlarmId.Alarm_Upgrade_Error, "Alarm_List_32"},
            {AlarmId.Alarm_Feed_Tank_Overflow, "PP_H_AlarmFeedOverflow"},
            {AlarmId.Alarm_Soft_Germicidal_Purge, "Alarm_List_93"},
            {AlarmId.Alarm_Water_Tank_Overflow, "PP_H_AlarmWaterOverflow"},
            {AlarmId.Alarm_Delay_Start, "Alarm_List_102"},
            {AlarmId.Alarm_System_Initialization_Err, "Alarm_List_114"},
            {AlarmId.Alarm_Temperature_Sensor_Failure, "PP_H_AlarmTemperatureSensorFailure"},
            {AlarmId.Alarm_Humidity_Sensor_Failure, "PP_H_AlarmHumiditySensorFailure"},
            {AlarmId.Alarm_Controller_Initialization, "Alarm_List_117"},
            {AlarmId.Alarm_Potentiometer_N_Failure, "PP_H_AlarmPotentiometer%dFailure"},
            {AlarmId.Alarm_relay_card_1_failure, "PP_H_AlarmRelay%dCardFailure"},
            {AlarmId.Alarm_analog_input_card_1_failure, "PP_H_AlarmAnalogInput%dCardFailure"},
            {AlarmId.Alarm_digital_input_card_1_failure, "PP_H_AlarmDigitalInput%dCardFailure"},
            {AlarmId.Alarm_analog_output_card_1_failure, "PP_H_AlarmAnalogOutput%dCardFailure"},
            {AlarmId.Alarm_input_sensor_x_defined_error, "PP_H_AlarmSensor%dDefinedError"},
            {AlarmId.Alarm_temperature_sensor_not_defined, "PP_H_AlarmTemperatureSensorNotDefined"},
            {AlarmId.Alarm_communication_by_extension_box_n_failure_begins_to_occur, "PP_H_AlarmExtensionBox%dCommunicationFail"},
            {AlarmId.Alarm_auxilary_n_activated, "PP_H_AlarmAuxiliary%dActivated"},
            {AlarmId.Pump_anti_stuck_restore_the_shutdown_state, "Alarm_List_206"},
            {AlarmId.CanbusNotGood, "Alarm_List_237"},
            {AlarmId.IncreaseAmperageAlarm, "PP_H_AlarmLowCurrentRelay%d"},
            {AlarmId.DecreaseAmperageAlarm, "PP_H_AlarmHighCurrentRelay%d"},
            {AlarmId.AlarmAirControllerEnabled, "PP_H_AlarmInsufficientAirSupply"},
            {AlarmId.IsNotExists, "PP_H_AlarmIsNotExists"}
        };
        /// <summary>
        /// Grid metadata of the last matched metadata set; ControllersTableGridsMetaData keeps one
        /// per set.
        /// </summary>
        public TableGridsMetaDataDictionary TableGridsMetaData { get; }
        public Dictionary<string, TableGridsMetaDataDictionary> ControllersTableGridsMetaData { get; }
        public Dictionary<string, string> SetPointAffectedTablesDictionary { get; } = new Dictionary<string, string>();
        /// <summary>
        /// Keyed by controller tag ("_T47" or "_T44"); each inner map goes from set-point name to
        /// the command name of the menu that edits it.
        /// </summary>
        public Dictionary<string, Dictionary<string, string>> ControllersSetPointAffectedTablesDictionary { get; }
        private readonly IConfigurationService _ConfigurationService;
        private readonly IFileSystemService _FileSystemService;
        private readonly IControllerManager _ControllerManager;

        public MetaDataService( IConfigurationService configurationService, IFileSystemService fileSystemService, IControllerManager controllerManager)
        {
            _ConfigurationService = configurationService;
            _FileSystemService = fileSystemService;
            _ControllerManager = controllerManager;

            // The key is reused across both loops; each handled controller case sets it to its tag
            // before any use.
            string key = "";
            MetaDataList = new Dictionary<string, Dictionary<string, TableMetaData>>();
            ControllersMenuList = new Dictionary<string, MenuListDictionary>();
            ControllersElementMDTDictionary = new Dictionary<string, ElementMDTDictionary>();
            ControllersMenuPageElements = new Dictionary<string, MenuPageElementDictionary>();
            ControllersSetPointAffectedTablesDictionary = new Dictionary<string, Dictionary<string, string>>();
            ControllersTableGridsMetaData = new Dictionary<string, TableGridsMetaDataDictionary>();
            foreach (string path in _ConfigurationService.MetaDataDirs )
            {
                var xdoc = _FileSystemService.LoadXml(path);
                // Worked example: for "data_T47.xml", IndexOf("_") is 4 and LastIndexOf(".") is 8,
                // giving Substring(4, 4) = "_T47". A path with no underscore gives a start of -1,
                // and Substring throws ArgumentOutOfRangeException.
                key = path.Substring(path.IndexOf("_"), path.LastIndexOf(".") - path.IndexOf("_"));
                // ToDictionary throws ArgumentException if two Table elements of one file share a
                // name.
                MetaData = xdoc
                    .Elements("Table")
                    .Select(x => new TableMetaData(x))
                    .ToDictionary(t => t.Name, t => t);
                // Add throws if two files yield the same key.
                MetaDataList.Add(key, MetaData);
            }
            // Enum.GetNames returns names in value order, so the single-valued properties end up
            // holding the data of the last handled type in that order.
            foreach (var controllerType in System.Enum.GetNames(typeof(ControllerType)))
            {
                switch (controllerType)
                {
                    case "NONE" :
                        break;
                    case "ELEMENT":
                        // String concatenation gives "_T47"; the tag selects metadata sets by
                        // substring match and is also the registration key further down.
                        key = "_T" + 47;
                        ElementMDTDictionary = new ElementMDTDictionary(_FileSystemService.LoadXml(_ConfigurationService.ElementMDTFields));
                        MenuList = new MenuListDictionary(_FileSystemService.ReadCsvLines(_ConfigurationService.ElementMenuList));
                        MenuPageElements = new MenuPageElementDictionary(_FileSystemService.ReadCsvLines(_ConfigurationService.ElementMenuPageElements));
                        SetPointAffectedTablesDictionary = new Dictionary<string, string>();
                        // Links each set-point to the table its menu edits: only Edit elements
                        // that have a Name parameter and whose menu id is in MenuList count. Add
                        // throws if one set-point name appears in two such elements.
                        foreach (var item in MenuPageElements)
                        {
                            var menuPageElementTabele = item.Value;
                            foreach (MenuPageElementItem pageItem in menuPageElementTabele)
                            {
                                if (pageItem.Element.Type != ContentType.Edit) continue;
                                if (!pageItem.Element.Param.TryGetValue("Name", out var setPointId)) continue;
                                if (!MenuList.TryGetValue(pageItem.MenuId, out var menuItem)) continue;
                                var commandName = menuItem.CommandName;
                                SetPointAffectedTablesDictionary.Add(setPointId.ToString(), commandName);
                            }
                        }
                        // A metadata key matches when it contains the tag anywhere, so several
                        // files can match one controller type, and each gets its own maps.
                        foreach (var item in MetaDataList)
                        {
                            if (item.Key.Contains(key))
                            {
                                // Fresh maps per matched set keep the entries stored in the list
                                // dictionaries separate from each other.
                                HalToRnblDictionary = new Dictionary<string, string>();
                                RnblToHalDictionary = new Dictionary<string, string>();
                                // The same grids file is combined with each matched set's tables.
                                TableGridsMetaData = new TableGridsMetaDataDictionary(_FileSystemService.ReadCsvLines(_ConfigurationService.ElementTablesGridsMetadata), item.Value);
                                foreach (var description in TableGridsMetaData.Keys)
                                {
                                    TableGridsMetaData gridsMetaData = TableGridsMetaData[description];
                                    item.Value.TryGetValue(description, out var meta);
                                    // Grids whose description names no table in this metadata set
                                    // are skipped.
                                    if (meta is null) continue;
                                    foreach (TableGridsMetaDataField rnblItem in gridsMetaData)
                                    {
                                        // SingleOrDefault throws InvalidOperationException if a
                                        // table has two rows with this name. Because the row is
                                        // found by an equal name, both maps pair a field name with
                                        // that same name. Add throws if a field name recurs across
                                        // grids of one set.
                                        var hal = meta.Rows.SingleOrDefault(x => x.Name.Equals(rnblItem.FieldName));
                                        if (hal is null) continue;
                                        HalToRnblDictionary.Add(hal.Name, rnblItem.FieldName);
                                        RnblToHalDictionary.Add(rnblItem.FieldName, hal.Name);
                                    }
                                }
                                // Stored under the metadata file key, not the controller tag.
                                HalToRnblDictionaryList.Add(item.Key, HalToRnblDictionary);
                                RnblToHalDictionaryList.Add(item.Key, RnblToHalDictionary);
                                ControllersTableGridsMetaData.Add(item.Key, TableGridsMetaData);
                            }
                        }
                        break;
                    case "PIGGUARD":
                        // Mirrors the ELEMENT case with tag "_T44" and the SGPG files.
                        key = "_T" + 44;
                        ElementMDTDictionary = new ElementMDTDictionary(_FileSystemService.LoadXml(_ConfigurationService.SGPGMDTFields));
                        MenuList = new MenuListDictionary(_FileSystemService.ReadCsvLines(_ConfigurationService.SGPGMenuList));
                        MenuPageElements = new MenuPageElementDictionary(_FileSystemService.ReadCsvLines(_ConfigurationService.SGPGMenuPageElements));
                        SetPointAffectedTablesDictionary = new Dictionary<string, string>();
                        foreach (var item in MenuPageElements)
                        {
                            var menuPageElementTabele = item.Value;
                            foreach (MenuPageElementItem pageItem in menuPageElementTabele)
                            {
                                if (pageItem.Element.Type != ContentType.Edit) continue;
                                if (!pageItem.Element.Param.TryGetValue("Name", out var setPointId)) continue;
                                if (!MenuList.TryGetValue(pageItem.MenuId, out var menuItem)) continue;
                                var commandName = menuItem.CommandName;
                                SetPointAffectedTablesDictionary.Add(setPointId.ToString(), commandName);
                            }
                        }
                        foreach (var item in MetaDataList)
                        {
                            if (item.Key.Contains(key))
                            {
                                HalToRnblDictionary = new Dictionary<string, string>();
                                RnblToHalDictionary = new Dictionary<string, string>();
                                TableGridsMetaData = new TableGridsMetaDataDictionary(_FileSystemService.ReadCsvLines(_ConfigurationService.SGPGTablesGridsMetadata), item.Value);
                                foreach (var description in TableGridsMetaData.Keys)
                                {
                                    TableGridsMetaData gridsMetaData = TableGridsMetaData[description];
                                    item.Value.TryGetValue(description, out var meta);
                                    if (meta is null) continue;
                                    foreach (TableGridsMetaDataField rnblItem in gridsMetaData)
                                    {
                                        var hal = meta.Rows.SingleOrDefault(x => x.Name.Equals(rnblItem.FieldName));
                                        if (hal is null) continue;
                                        HalToRnblDictionary.Add(hal.Name, rnblItem.FieldName);
                                        RnblToHalDictionary.Add(rnblItem.FieldName, hal.Name);
                                    }
                                }
                                HalToRnblDictionaryList.Add(item.Key, HalToRnblDictionary);
                                RnblToHalDictionaryList.Add(item.Key, RnblToHalDictionary);
                                ControllersTableGridsMetaData.Add(item.Key, TableGridsMetaData);
                            }
                        }
                        break;
                    default:
                        continue; // a type without metadata of its own (a room unit, a mixed controller) adds no lists
                }
                // Only ELEMENT and PIGGUARD pass here. NONE leaves the switch by break but is
                // excluded by this test, and every other name skips this step through the default
                // case. Add throws if two handled types shared a tag.
                if (controllerType != "SUPERGUARD" && controllerType != "NONE")
                {
                    ControllersElementMDTDictionary.Add(key, ElementMDTDictionary);
                    ControllersMenuList.Add(key, MenuList);
                    ControllersMenuPageElements.Add(key, MenuPageElements);
                    ControllersSetPointAffectedTablesDictionary.Add(key, SetPointAffectedTablesDictionary);
                }
            }
        }
        /// <summary>
        /// Returns the command name of the menu with this id, or null when no searched list has it.
        /// Ids 0 and 2 give "DashBoard" without any lookup.
        /// </summary>
        public string GetTableNameFromMenuId(int houseNumber, int roomNumber, int menuId)
        {
            if (menuId == 0 || menuId == 2)
                return "DashBoard";
            // the menu lists of the house's controller type (all types for no house)
            _ControllerManager.Controllers.TryGetValue(houseNumber, out var controller);
            var version = controller?.ControllerMDTVersion;
            // A list keyed "_T47" is searched when the version text begins with "_T47". The first
            // list holding the id supplies the result.
            return ControllersMenuList.Where(kvp => version == null || version.StartsWith(kvp.Key))
                .Select(kvp => kvp.Value.TryGetValue(menuId, out var item) ? item.CommandName : null)
                .FirstOrDefault(name => name != null);
        }

        /// <summary>
        /// True when any table of any metadata set whose key contains the version has a row with
        /// this name. The match runs the other way from GetTableNameFromMenuId, which tests whether
        /// the version starts with the key. A null version makes string.Contains throw
        /// ArgumentNullException.
        /// </summary>
        public bool IsPrivateKey(string name, string controllerMDTVersion) =>
            MetaDataList.Where(kvp => kvp.Key.Contains(controllerMDTVersion)).Any(kvp => kvp.Value.Values.Any(table => table.Rows.Any(row => row.Name == name)));

        /// <summary>
        /// Builds a HalTable with one data item per metadata row of the named table. On failure it
        /// returns null and explains why in message; on success message is empty.
        /// </summary>
        public HalTable CreateTable(string name, out string message, string ControllerMDTVersion)
        {
            // With no matching key, FirstOrDefault yields a default pair whose Value is null. The
            // null-conditional call below then skips the lookup, so the not-found message is
            // returned.
            var MetaData = MetaDataList.FirstOrDefault(kvp => kvp.Key.Contains(ControllerMDTVersion)).Value;
            message = string.Empty;
            TableMetaData tableMeta = null;
            MetaData?.TryGetValue(name, out tableMeta);
            if (tableMeta is null)
            {
                message = "the table " + name + " is not in the metadata dictionary!";
                return null;
            }
            var dt = new HalTable(name);
            // Items follow the metadata row order and copy Name, UnitType and ArraySize (as Size);
            // no values are set here.
            dt.AddRange(tableMeta.Rows.Select(item => new HalDataItem { Name = item.Name, UnitType = item.UnitType, Size = item.ArraySize }));
            return dt;
        }
    }
}
