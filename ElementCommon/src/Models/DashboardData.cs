/*
 * Turns one HAL response table for a house into the dashboard's seven output tables. Build finds
 * the house's controller and the metadata that matches its MDT version. It maps each response row
 * to a metadata field. For every value column of that row, it uses the static factory map to
 * create a data item, which goes into the output table named by the field. Both dictionaries share
 * the same lower-case keys, and these must match the field's OutputTable text. Finally the general
 * table gets the connection status, and all seven tables are added to this object in a fixed
 * order.
 */
using Element.Common.Extensions;
using Element.Common.Interfaces;
using Element.Common.Std.Services;
using Element.RNBLNext.Models;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Threading.Tasks;

namespace Element.Common.Models
{
    public class DashboardData : RnblData
    {
        /// <summary>
        /// Output tables for this instance, keyed by lower-case name. They are never cleared, so
        /// calling Build again on the same object appends more items to them.
        /// </summary>
        private readonly Dictionary<string, RnblDataTable> _OutputTables = new Dictionary<string, RnblDataTable>
        {
            { "general" , new GeneralDataTable { RnblTableName = "General" } },
            { "tempsensors" , new RnblDataTable { RnblTableName = "TempSensors" } },
            { "analogout" , new RnblDataTable { RnblTableName = "AnalogOut" } },
            { "digitalout" , new RnblDataTable { RnblTableName = "DigitalOut" } },
            { "selectedhouseunits" , new RnblDataTable { RnblTableName = "SelectedHouseUnits" } },
            { "errors" , new RnblDataTable { RnblTableName = "Errors" } },
            { "alarms" , new RnblDataTable { RnblTableName = "Alarms" } }
        };

        /// <summary>
        /// One factory per output table. The lambda arguments are the metadata field, the response
        /// row, the format string and the valid temperature sensor icons; only the temp sensors
        /// item receives the icons.
        /// </summary>
        private static readonly Dictionary<string, Func<ElementMDTField, HalDataItem, string, string[], IRnblDataItem>> OutputTablesItems =
            new Dictionary<string, Func<ElementMDTField, HalDataItem, string, string[], IRnblDataItem>>
        {
            {"general", (i,f,r,c)=> new GeneralDataItem(i,f,r) },
            {"tempsensors", (i,f,r,c)=> new TempSensorsDataItem(i,f,r,c) },
            {"analogout", (i,f,r,c)=> new AnalogOutDataItem(i,f,r) },
            {"digitalout", (i,f,r,c)=> new DigitalOutDataItem(i,f,r) },
            {"selectedhouseunits", (i,f,r,c)=> new SelectedHouseUnitsDataItem(i,f,r) },
            {"errors", (i,f,r,c)=> new ErrorsDataItem(i,f,r) },
            {"alarms", (i,f,r,c)=> new AlarmDataItem(i,f,r) }
        };

        /// <summary>
        /// Exceptions inside the try block are caught by the outer handler and logged by message
        /// only. If one happens before the tables are added, this object gets no tables and the
        /// caller sees a normal completion.
        /// </summary>
        public override async Task Build(HalResponseTable halTable, bool isForExportData = false)
        {
            var logger = RnblServiceLocator.Instance.GetLogger();
            try
            {
                int houseNum = halTable.HouseNumber;
                var controllerManager = RnblServiceLocator.Instance.GetControllerManager();
                var controller = controllerManager.GetController(houseNum);
                // A missing controller counts as disconnected.
                var isConnected = controller != null && controller.IsConnected;

                var metadataService = RnblServiceLocator.Instance.GetMetaDataService();

                // Get Valid values from the Response
                var halItemTempSesorIcons = halTable.Rows.SingleOrDefault(x => x.Name == "DashBoard_TemperatureSensorIcons");
                // Null when the response has no icons row. SingleOrDefault throws if the row
                // appears twice, and the outer handler catches that.
                var validTempSensorIcons = halItemTempSesorIcons?.Values;

                // Without a controller no rows are processed. The tables stay empty but are still
                // added, with the general table marked Disconnected.
                if (controller != null)
                {
                // Get DB metadata table needed for formatting length etc.
                var mdtTableDB = metadataService.MetaDataList
                                                .FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion))
                                                .Value;

                // Get mdtDictionary from housescreen metadata
                var mdtDictionary = metadataService
                                        .ControllersElementMDTDictionary
                                        .FirstOrDefault(kvp => kvp.Key.Contains(controller.ControllerMDTVersion.Substring(0, 4)))
                                        .Value;

                foreach (var halItem in halTable.Rows)
                {
                    // Example: "DashBoard_HouseMode" becomes "HouseMode" for the field lookup,
                    // while the format lookup below still uses the full response name.
                    var mdtName = halItem.Name.Contains("DashBoard_") ? halItem.Name.Replace("DashBoard_", "") : halItem.Name;
                    if (mdtDictionary.TryGetValue(mdtName, out ElementMDTField field))
                    {
                        var format = "";
                        var naValue = "";
                        // A failing lookup here is only logged. Format and naValue keep their
                        // initial values and the row is still built.
                        try
                        {
                            mdtTableDB.TryGetValue("DashBoard", out TableMetaData table);
                            format = table?.Rows.Where(x => x.Name.Equals(halItem.Name)).Select(x => x.Format).SingleOrDefault();
                            naValue = table?.Rows.Where(x => x.Name.Equals(halItem.Name)).Select(x => x.NaValue).SingleOrDefault();
                        }
                        catch (Exception ex)
                        {
                            logger.Error(ex.Message);
                        }

                        // Lower-cased to match the keys of both dictionaries. A name with no key
                        // makes the indexers throw, which ends the build through the outer
                        // handler.
                        var table_name = field.OutputTable.ToLower();

                        for (int i = 0; i < halItem.Values.Length; i++)
                        {
                            // The NA check runs before the HouseMode mapping, so a value replaced
                            // with "N/A" is not remapped.
                            if (halItem.Values[i] == naValue) halItem.Values[i] = "N/A"; // Set NA value for any column from HAL response table

                            // With rooms present, house mode "0" becomes "5" and "1" becomes "6".
                            // The second check cannot catch a value the first one produced.
                            if (controller.NumberOfRooms > 0 && mdtName == "HouseMode") // Temp. fix for further traslation.
                            {
                                if (halItem.Values[i] == "0") halItem.Values[i] = "5"; // Manual
                                if (halItem.Values[i] == "1") halItem.Values[i] = "6"; // Off
                            }

                            // The same row object is passed for every column, so Position is set
                            // to the current index just before that column's item is created.
                            halItem.Position = i;

                            IRnblDataItem dataItem = OutputTablesItems[table_name].Invoke(field, halItem, format, validTempSensorIcons);

                            _OutputTables[table_name].Add(dataItem);
                        }
                    }
                }
                }

                // Set houseconnectionstatus in general table
                (_OutputTables["general"] as GeneralDataTable).HouseConnectionStatus = isConnected ? HouseConnectionStatus.Connected : HouseConnectionStatus.Disconnected;

                // Add all available output tables to the build item table, according to table order
                this.Add(_OutputTables["general"].RnblTableName, _OutputTables["general"]);
                // Tables are added in this order, with alarms before selected house units,
                // regardless of the dictionary's order.
                this.Add(_OutputTables["tempsensors"].RnblTableName, _OutputTables["tempsensors"]);
                this.Add(_OutputTables["analogout"].RnblTableName, _OutputTables["analogout"]);
                this.Add(_OutputTables["digitalout"].RnblTableName, _OutputTables["digitalout"]);
                this.Add(_OutputTables["alarms"].RnblTableName, _OutputTables["alarms"]);
                this.Add(_OutputTables["selectedhouseunits"].RnblTableName, _OutputTables["selectedhouseunits"]);
                this.Add(_OutputTables["errors"].RnblTableName, _OutputTables["errors"]);

                // This is the only await in the method.
                await Task.Delay(1);
            }
            catch (Exception ex)
            {
                logger.Error(ex.Message);
            }
        }
    }
}
