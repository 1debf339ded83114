/*
 * Converts data between HAL response tables and RNBL structures in both directions, and builds the
 * message data set returned when a device is not installed. ConvertHalToRnblDataSet first calls
 * ConvertHalToRnblTable to get an RnblData keyed by table name. It then flattens that into a
 * DataSet: a fixed set of parameter tables when the HAL table is named dashboard, and otherwise
 * Data, SecondaryMDT, Attributes and MDT tables for each RNBL table.
 * ConvertHalToRnblTableForFlatDashBoard builds RnblData itself, routing each HAL row through the
 * metadata service's lookups, while ConvertRnblToHalDataSet spreads one DataSet table into one HAL
 * item per cell. Both async conversions log failures and return null instead of throwing.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using Element.Common.Interfaces;
using Element.Common.Models;
using Element.RNBLNext.Models;
using Base.DataStructures;

namespace Element.RNBLNext.Services
{
    /// <summary>
    /// Keeps no state between calls besides the two injected services; each method builds new
    /// output objects per call, though the flat dashboard conversion does change Position on the
    /// HAL rows it is given.
    /// </summary>
    public class DataConverterService : IDataConverterService
    {
        /// <summary>
        /// Supplies the three lookups used by the flat dashboard conversion: ElementMDTDictionary
        /// for dashboard rows, TableGridsMetaData for other tables, and RnblToHalDictionary for
        /// mapping grid fields to HAL row names.
        /// </summary>
        private readonly IMetaDataService _MetaDataService;
        /// <summary>
        /// Receives one error line per caught exception and per unrecognized table, row or field.
        /// </summary>
        private readonly IRnblLoggerService _Logger;

        /// <summary>
        /// Stores both dependencies as given, without checking them.
        /// </summary>
        public DataConverterService(IMetaDataService metaDataService, IRnblLoggerService logger)
        {
            _MetaDataService = metaDataService;
            _Logger = logger;
        }


        /// <summary>
        /// Delegates the whole build to RnblData.Create and awaits it. Any exception it raises is
        /// logged with this method's name appended and then swallowed, so callers get null rather
        /// than an exception and must test for it, as ConvertHalToRnblDataSet does. isForExportData
        /// is passed through unchanged.
        /// </summary>
        public async Task<RnblData> ConvertHalToRnblTable(HalResponseTable halTable, bool isForExportData = false)
        {
            try
            {
                return await RnblData.Create(halTable, isForExportData);
            }
            catch(Exception ex)
            {
                _Logger.Error(ex.Message + " in ConvertHalToRnblTable");
            }
            // Reached only after a caught exception, since the try block returns on success.
            return null;
        }
        /// <summary>
        /// Builds the HAL table synchronously and wraps it in a completed task. Each cell becomes
        /// one HalDataItem carrying its row index, column name, value text and column index, so a
        /// table with 2 rows and 3 columns yields 6 items ordered row by row. A null cell passes a
        /// null value string through the null-conditional call.
        /// </summary>
        public Task<HalResponseTable> ConvertRnblToHalDataSet(DataSet dataSet)
        {
            // dataSet must be non-null, because its Name is read before anything else.
            var halTable = new HalResponseTable { Name = dataSet.Name };
            // Prefers the table named exactly "Data", with case-sensitive matching, and falls back
            // to the first table. If the set is empty, both lookups return null and the result has
            // no rows.
            var data = dataSet.FirstOrDefault(t => t.Name == "Data") ?? dataSet.FirstOrDefault();
            if (data != null)
                for (var row = 0; row < data.Count; row++)
                    for (var column = 0; column < data.NumColumns; column++)
                        halTable.Rows.Add(new HalDataItem(row, data.Columns[column], data[row][column]?.ToString(), null, null, null, column));
            return Task.FromResult(halTable);
        }

        /// <summary>
        /// Builds RnblData from HAL rows using metadata instead of RnblData.Create. A table named
        /// dashboard, in any letter case, is split into seven fixed RNBL tables, and any other name
        /// is treated as a grid described by TableGridsMetaData. Unknown tables and rows are logged
        /// and skipped, so the result can hold empty tables or, for an unknown grid, no table at
        /// all.
        /// </summary>
        public RnblData ConvertHalToRnblTableForFlatDashBoard(HalResponseTable halTable)
        {
            var rnblData = new RnblData();
            // Shared by both branches and reassigned for every item created.
            IRnblDataItem rnblDataItem;
            // ToLower makes the dashboard match case-insensitive, while the default branch looks
            // up the original name unchanged.
            switch (halTable.Name.ToLower())
            {
                case "dashboard":
                    // All seven tables are created up front and added at the end even when no row
                    // reaches them, so every dashboard key is always present.
                    var generalTable = new RnblDataTable { RnblTableName = "General" };
                    var tempSensorsTable = new RnblDataTable { RnblTableName = "TempSensors" };
                    var analogOutTable = new RnblDataTable { RnblTableName = "AnalogOut" };
                    var digitalOutTable = new RnblDataTable { RnblTableName = "DigitalOut" };
                    var selectedHouseUnitsTable = new RnblDataTable { RnblTableName = "SelectedHouseUnits" };
                    var alarmsTable = new RnblDataTable { RnblTableName = "Alarms" };
                    var errorsTable = new RnblDataTable { RnblTableName = "Errors" };

                    foreach (var halRow in halTable.Rows)
                    {
                        // Removes the prefix wherever it occurs, so a row named DashBoard_Fan1 is
                        // looked up as Fan1. Names without the prefix are used as they are.
                        var halName = halRow.Name.Contains("DashBoard_") ? halRow.Name.Replace("DashBoard_", "") : halRow.Name;

                        // Looks up the stripped name; a hit yields the metadata entry whose
                        // OutputTable picks the destination table below.
                        var isExists = _MetaDataService.ElementMDTDictionary.TryGetValue(halName, out var elementMdt);

                        if (isExists)
                        {
                            // Compares case-insensitively. An OutputTable that matches none of
                            // these cases drops the row silently, without a log line.
                            switch (elementMdt.OutputTable.ToLower())
                            {
                                case "general":
                                    // Creates one item per value. The same halRow object is passed
                                    // each time, with Position set to the current index first, so
                                    // a row with three values yields three items built at
                                    // positions 0, 1 and 2. Afterwards the row keeps Position at
                                    // its last index. An empty Values array adds nothing.
                                    for (var i = 0; i < halRow.Values.Length; i++)
                                    {
                                        halRow.Position = i;
                                        rnblDataItem = new GeneralDataItemFlat(elementMdt, halRow, "");
                                        generalTable.Add(rnblDataItem);
                                    }
                                    break;

                                case "tempsensors":
                                    // Uses the same per-value expansion as the general case,
                                    // feeding the temperature sensor table.
                                    for (var i = 0; i < halRow.Values.Length; i++)
                                    {
                                        halRow.Position = i;
                                        rnblDataItem = new TempSensorsDataItemFlat(elementMdt, halRow, "");
                                        tempSensorsTable.Add(rnblDataItem);
                                    }
                                    break;

                                case "analogout":
                                    // Uses the same per-value expansion, feeding the analog output
                                    // table.
                                    for (var i = 0; i < halRow.Values.Length; i++)
                                    {
                                        halRow.Position = i;
                                        rnblDataItem = new AnalogOutDataItemFlat(elementMdt, halRow, "");
                                        analogOutTable.Add(rnblDataItem);
                                    }
                                    break;

                                case "digitalout":
                                    // Uses the same per-value expansion, feeding the digital
                                    // output table.
                                    for (var i = 0; i < halRow.Values.Length; i++)
                                    {
                                        
                                        halRow.Position = i;
                                        rnblDataItem = new DigitalOutDataItemFlat(elementMdt, halRow, "");
                                        digitalOutTable.Add(rnblDataItem);
                                    }
                                    break;

                                case "selectedhouseunits":
                                    // Uses the same per-value expansion, feeding the selected
                                    // house units table.
                                    for (var i = 0; i < halRow.Values.Length; i++)
                                    {
                                        halRow.Position = i;
                                        rnblDataItem = new SelectedHouseUnitsDataItemFlat(elementMdt, halRow, "");
                                        selectedHouseUnitsTable.Add(rnblDataItem);
                                    }
                                    break;

                                case "errors":
                                    // Uses the same per-value expansion, but this case builds
                                    // ErrorsDataItem rather than a Flat item type.
                                    for (var i = 0; i < halRow.Values.Length; i++)
                                    {
                                        halRow.Position = i;
                                        rnblDataItem = new ErrorsDataItem(elementMdt, halRow, "");
                                        errorsTable.Add(rnblDataItem);
                                    }
                                    break;
                                case "alarms":
                                    // Uses the same per-value expansion, feeding the alarms table.
                                    for (var i = 0; i < halRow.Values.Length; i++)
                                    {
                                        halRow.Position = i;
                                        rnblDataItem = new AlarmDataItemFlat(elementMdt, halRow, "");
                                        alarmsTable.Add(rnblDataItem);
                                    }
                                    break;
                            }
                        }
                        else
                        {
                            // Logged once per unmatched row; such a row contributes no items.
                            _Logger.Error("MetaData cannot recognize table " + halTable.Name);
                        }
                    }
                    // Each table is keyed by its RnblTableName, so callers can index the result by
                    // General, TempSensors and the other five names.
                    rnblData.Add(generalTable.RnblTableName, generalTable);
                    rnblData.Add(tempSensorsTable.RnblTableName, tempSensorsTable);
                    rnblData.Add(analogOutTable.RnblTableName, analogOutTable);
                    rnblData.Add(digitalOutTable.RnblTableName, digitalOutTable);
                    rnblData.Add(alarmsTable.RnblTableName, alarmsTable);
                    rnblData.Add(selectedHouseUnitsTable.RnblTableName, selectedHouseUnitsTable);
                    rnblData.Add(errorsTable.RnblTableName, errorsTable);
                    break;
                default:
                    // Uses an exact, case-sensitive lookup by the HAL table name. A miss logs the
                    // name and leaves rnblData empty.
                    var isTableExists = _MetaDataService.TableGridsMetaData.TryGetValue(halTable.Name,out var tableGridMetaData);
                    if (isTableExists)
                    {
                        // The output key comes from the metadata's TableName, not from the HAL
                        // name.
                        var rnblDataTable = new RnblDataTable { RnblTableName = tableGridMetaData.TableName };
                        // Iterating the metadata sets the item order: all records for the first
                        // mapped field, then all records for the next field.
                        foreach (var metaDataField in tableGridMetaData)
                        {
                            // The key is the table name, an underscore and the field name, so
                            // table Fans with field Speed gives Fans_Speed. A field without a
                            // mapping leaves halName null and is skipped without a log line.
                            _MetaDataService.RnblToHalDictionary.TryGetValue(halTable.Name+"_"+metaDataField.FieldName, out string halName);
                            if (halName == null)
                            {
                                continue;
                            }
                            // Groups rows by Id so that each group stands for one record. GroupBy
                            // keeps groups in order of first appearance, so records follow the HAL
                            // row order. The grouping is rebuilt for each field from the same
                            // rows.
                            var rowGroups = halTable.Rows.GroupBy(r => r.Id, (key, g) => new { Key = key, Rows = g.ToList() });
                            foreach (var group in rowGroups)
                            {
                                // Matches names exactly and case-sensitively; only the first
                                // matching row in a record is used.
                                var halRow = group.Rows.FirstOrDefault(x => x.Name.Equals(halName));
                                if (halRow != null)
                                {
                                    rnblDataItem = new CommonDataItem(metaDataField, halRow, "");
                                    rnblDataTable.Add(rnblDataItem);
                                }
                                else
                                {
                                    // A record lacking this field gets no item for it and one log
                                    // line, so records can end up with different item counts.
                                    _Logger.Error("MetaData cannot recognize field " + halName);
                                }
                            }
                        }
                        // The table is added even if no field produced an item.
                        rnblData.Add(rnblDataTable.RnblTableName, rnblDataTable);

                    }
                    else
                    {
                        _Logger.Error("MetaData cannot recognize table " + halTable.Name);
                    }
                    break;
            }
            return rnblData;
        }

        /// <summary>
        /// Returns a DataSet holding one MessageControl table with a single row. ID is menuId and
        /// Param is a message key chosen from the command name; no HAL data is involved.
        /// </summary>
        public DataSet ConvertEmptyTableToRnblDataSet(int menuId,string commandName)
        {
            var rnblDataSet = new DataSet();
            var messageControlTable = new DataTable("MessageControl");
            messageControlTable.AddColumn("ID");
            messageControlTable.AddColumn("Param");
            rnblDataSet.Add(messageControlTable);
            var messageRow = messageControlTable.GetNewRow();
            var keyName = "DeviceIsNotInstalledMsg";
            // This is a case-sensitive substring test, so a command such as GetHistory selects the
            // history key. A null commandName throws here.
            if (commandName.Contains("History"))
            {
                keyName = "DeviceIsNotInstalledHistoryMsg";
            }
            messageRow["ID"] = menuId;
            messageRow["Param"] = keyName;
            messageControlTable.Add(messageRow);
            return rnblDataSet;
        }

        /// <summary>
        /// Runs ConvertHalToRnblTable and flattens its result into DataTables whose layout depends
        /// on the HAL table name. Any exception is logged and null is returned, including an
        /// InvalidCastException from the item casts below. A null from ConvertHalToRnblTable also
        /// returns null.
        /// </summary>
        public async Task<DataSet> ConvertHalToRnblDataSet(HalResponseTable halTable,bool isForExportData)
        {
            try
            {
                // isForExportData only reaches RnblData.Create; nothing else here reads it.
                var rnblData = await ConvertHalToRnblTable(halTable,isForExportData);
                if (rnblData == null)
                {
                    return null;
                }
                var rnblDataSet = new DataSet();

                #region Dashboard

                // Uses the same case-insensitive name test as the flat dashboard conversion, but
                // here the RNBL tables come from RnblData.Create.
                if (halTable.Name.ToLower() == "dashboard")
                {
                    foreach (var rnblDataTableKey in rnblData.Keys)
                    {
                        var rnblDataTable = rnblData[rnblDataTableKey];
                        var dataTable = new DataTable(rnblDataTable.RnblTableName);
                        // A table whose name matches none of these cases gets a DataTable that is
                        // never added to the set.
                        switch (rnblDataTable.RnblTableName.ToLower())
                        {
                            //columns


                            case "general":
                            case "tempsensors":
                            case "analogout":
                            case "digitalout":
                            case "alarms":

                                // The five parameter tables share these eleven columns. Values are
                                // set by column name, so the order in which columns are added here
                                // decides the column order, not the order of the assignments
                                // below.
                                dataTable.AddColumn("ParameterRoomNumber");
                                dataTable.AddColumn("ParameterKeyName");
                                dataTable.AddColumn("ParameterDisplayName");
                                dataTable.AddColumn("ParameterValue");
                                dataTable.AddColumn("ParameterData");
                                dataTable.AddColumn("ParameterTitle");
                                dataTable.AddColumn("ParameterUnitType");
                                dataTable.AddColumn("Icon");
                                dataTable.AddColumn("UnitOfMeasurement");
                                dataTable.AddColumn("IsDeviceActive");
                                dataTable.AddColumn("ParameterCategory");
                                // The foreach cast requires every item to be an RnblDataItem; any
                                // other IRnblDataItem throws, and the catch below handles it.
                                foreach (RnblDataItem rnblDataItem in rnblDataTable)
                                {
                                    var dataRow = dataTable.GetNewRow();
                                    dataRow["ParameterRoomNumber"] = rnblDataItem.ParameterRoomNumber;
                                    dataRow["ParameterKeyName"] = rnblDataItem.ParameterKeyName;
                                    dataRow["ParameterDisplayName"] = rnblDataItem.ParameterDisplayName;
                                    dataRow["ParameterValue"] = rnblDataItem.ParameterValue;
                                    dataRow["ParameterData"] = rnblDataItem.ParameterData;
                                    dataRow["ParameterTitle"] = rnblDataItem.ParameterTitle;
                                    dataRow["Icon"] = rnblDataItem.Icon;
                                    dataRow["UnitOfMeasurement"] = rnblDataItem.UnitOfMeasurement;
                                    dataRow["ParameterUnitType"] = rnblDataItem.ParameterUnitType;
                                    dataRow["IsDeviceActive"] = rnblDataItem.IsDeviceActive;
                                    dataRow["ParameterCategory"] = rnblDataItem.ParameterCategory;
                                    dataTable.Add(dataRow);
                                }
                                // Only the general table gets this extra row after its items. It
                                // sets only the key House_Connection_Status and the connection
                                // status cast to uint, leaving the other columns unset. The cast
                                // requires the General table from RnblData.Create to be a
                                // GeneralDataTable.
                                if (rnblDataTable.RnblTableName.ToLower() == "general")
                                {
                                    var dataRow = dataTable.GetNewRow();
                                    dataRow["ParameterKeyName"] = "House_Connection_Status";
                                    dataRow["ParameterValue"] = (uint)((GeneralDataTable)rnblDataTable).HouseConnectionStatus;
                                    dataTable.Add(dataRow);
                                }

                                rnblDataSet.Add(dataTable);

                                break;
                            case "selectedhouseunits":
                                dataTable.AddColumn("LengthUnit");
                                dataTable.AddColumn("PressureUnit");
                                dataTable.AddColumn("TemperatureUnit");
                                dataTable.AddColumn("WeightUnit");
                                dataTable.AddColumn("CapacityUnit");
                                dataTable.AddColumn("VolumeUnit");
                                dataTable.AddColumn("ParameterKeyName");
                                dataTable.AddColumn("ParameterValue");
                                // Every item must be a SelectedHouseUnitsDataItem. Each one
                                // becomes a row with the six unit columns plus its key and value.
                                foreach (var rnblDataItem in rnblDataTable)
                                {
                                    var dataRow = dataTable.GetNewRow();
                                    var selectedHouseUnitsDataItem = (SelectedHouseUnitsDataItem)rnblDataItem;
                                    dataRow["LengthUnit"] = selectedHouseUnitsDataItem.LengthUnit;
                                    dataRow["PressureUnit"] = selectedHouseUnitsDataItem.PressureUnit;
                                    dataRow["TemperatureUnit"] = selectedHouseUnitsDataItem.TemperatureUnit;
                                    dataRow["WeightUnit"] = selectedHouseUnitsDataItem.WeightUnit;
                                    dataRow["CapacityUnit"] = selectedHouseUnitsDataItem.CapacityUnit;
                                    dataRow["VolumeUnit"] = selectedHouseUnitsDataItem.VolumeUnit;
                                    dataRow["ParameterKeyName"] = selectedHouseUnitsDataItem.ParameterKeyName;
                                    dataRow["ParameterValue"] = selectedHouseUnitsDataItem.ParameterValue;
                                    dataTable.Add(dataRow);

                                }
                                rnblDataSet.Add(dataTable);
                                break;
                            case "errors":
                                dataTable.AddColumn("ParameterKeyName");
                                dataTable.AddColumn("ParameterValue");
                                dataTable.AddColumn("ErrorCode");
                                dataTable.AddColumn("DateTime");
                                dataTable.AddColumn("ErrorDescription");
                                dataTable.AddColumn("ErrorDescriptionLang");
                                dataTable.AddColumn("ErrorMessage");
                                dataTable.AddColumn("ErrorMessageLang");

                                // Every item must be an ErrorsDataItem, and each one becomes one
                                // row.
                                foreach (var rnblDataItem in rnblDataTable)
                                {
                                    var dataRow = dataTable.GetNewRow();
                                    var errorsDataItem = (ErrorsDataItem)rnblDataItem;
                                    dataRow["ParameterKeyName"] = errorsDataItem.ParameterKeyName;
                                    dataRow["ParameterValue"] = errorsDataItem.ParameterValue;
                                    dataRow["ErrorCode"] = errorsDataItem.ErrorCode;
                                    dataRow["DateTime"] = errorsDataItem.DateTime;
                                    dataRow["ErrorDescription"] = errorsDataItem.ErrorDescription;
                                    dataRow["ErrorDescriptionLang"] = errorsDataItem.ErrorDescriptionLang;
                                    dataRow["ErrorMessage"] = errorsDataItem.ErrorMessage;
                                    dataRow["ErrorMessageLang"] = errorsDataItem.ErrorMessageLang;
                                    dataTable.Add(dataRow);

                                }
                                rnblDataSet.Add(dataTable);
                                break;
                        }
                    }
                }

                #endregion
                #region EditGrid
                else
                {
                    // Declared outside the table loop and never reset, so Data columns are added
                    // only while the first record of the first RNBL table is processed.
                    var hasData = false;
                    foreach (var rnblDataTableKey in rnblData.Keys)
                    {
                        var rnblDataTable = rnblData[rnblDataTableKey];
                        // These four tables are filled for each RNBL table and added in the order
                        // Data, SecondaryMDT, Attributes, MDT.
                        var attributesTable = new DataTable("Attributes");
                        var secondaryMdtTable = new DataTable("SecondaryMDT");
                        var mdtTable = new DataTable("MDT");
                        var dataTable = new DataTable("Data");

                        //secondary mdt
                        secondaryMdtTable.AddColumn("FromRow");
                        secondaryMdtTable.AddColumn("ToRow");
                        secondaryMdtTable.AddColumn("GroupName");
                        secondaryMdtTable.AddColumn("GroupData");
                        secondaryMdtTable.AddColumn("ContainerID");
                        secondaryMdtTable.AddColumn("ReadonlyColumnName");
                        secondaryMdtTable.AddColumn("DisplayFormatColumnName");
                        secondaryMdtTable.AddColumn("DisplayFormat");
                        //attributes
                        attributesTable.AddColumn("AttributeName");
                        attributesTable.AddColumn("AttributeValue");

                        //mdt
                        mdtTable.AddColumn("CommandName");
                        mdtTable.AddColumn("CommandID");
                        mdtTable.AddColumn("ControllerType");
                        mdtTable.AddColumn("VentilationMode");
                        mdtTable.AddColumn("LevelControl");
                        mdtTable.AddColumn("ScaleMode");
                        mdtTable.AddColumn("FromMajorVer");
                        mdtTable.AddColumn("ToMajorVer");
                        mdtTable.AddColumn("FromMinorVer");
                        mdtTable.AddColumn("ToMinorVer");
                        mdtTable.AddColumn("FromMemoryVer");
                        mdtTable.AddColumn("ToMemoryVer");
                        mdtTable.AddColumn("FieldName");
                        mdtTable.AddColumn("ParentField");
                        mdtTable.AddColumn("FromRow");
                        mdtTable.AddColumn("ToRow");
                        mdtTable.AddColumn("ColWidth");
                        mdtTable.AddColumn("MobileColWidth");
                        mdtTable.AddColumn("MobileHeaderText");
                        mdtTable.AddColumn("HeaderText");
                        mdtTable.AddColumn("DisplayFormat");
                        mdtTable.AddColumn("EditFormat");
                        mdtTable.AddColumn("FieldType");
                        mdtTable.AddColumn("KeyPadType");
                        mdtTable.AddColumn("KeypadTitle");
                        mdtTable.AddColumn("MobileListOfValues");
                        mdtTable.AddColumn("ListOfValues");
                        mdtTable.AddColumn("IsReadOnly");
                        mdtTable.AddColumn("MobileCaptionText");
                        mdtTable.AddColumn("CaptionText");
                        mdtTable.AddColumn("VisibleIndex");
                        mdtTable.AddColumn("MobileGroupName");
                        mdtTable.AddColumn("GroupName");
                        mdtTable.AddColumn("CellCSS");
                        mdtTable.AddColumn("ScreenTamplate");
                        mdtTable.AddColumn("ContainerID");
                        mdtTable.AddColumn("IsIgnored");
                        mdtTable.AddColumn("MobileLangKey");
                        mdtTable.AddColumn("LangKey");
                        mdtTable.AddColumn("IsFilter");
                        mdtTable.AddColumn("Filters");
                        mdtTable.AddColumn("ReadOnlyCondition");
                        mdtTable.AddColumn("MinValue");
                        mdtTable.AddColumn("MaxValue");
                        mdtTable.AddColumn("DefaultValue");
                        mdtTable.AddColumn("DataType");
                        mdtTable.AddColumn("UnitType");
                        mdtTable.AddColumn("FromCol");
                        mdtTable.AddColumn("ToCol");
                        mdtTable.AddColumn("CellFieldName");
                        mdtTable.AddColumn("IsMandatory");
                        mdtTable.AddColumn("IsColumnLocked");
                        mdtTable.AddColumn("HeaderCSS");
                        mdtTable.AddColumn("CellColWidth");

                        // Items sharing an Id form one record. Items with Ids 0, 0, 1, 1 give two
                        // groups of two, which an edit grid turns into two Data rows.
                        var rowGroups = rnblDataTable.GroupBy(r => r.Id, (k, g) => new { Key = k, Rows = g.ToList() });
                        // Reset for each RNBL table and cleared after its first record, so MDT
                        // rows describe only that first record's items.
                        var hasDataItems = true;
                        foreach (var group in rowGroups)
                        {
                            // Only the first item of a record is checked. A record keyed RowNum
                            // there still contributes MDT and secondary rows, but its Data row is
                            // not added.
                            var hasRowNum = group.Rows[0].ParameterKeyName=="RowNum";
                            if (!hasData)
                            {
                                // An edit grid takes one column per field name in the first
                                // record, and a combo always gets key and text columns. The cast
                                // below requires CommonDataItem.
                                switch (rnblDataTable.TableType)
                                {
                                    case CommonTableType.EditGrid:
                                        foreach (CommonDataItem commonDataItem in group.Rows)
                                        {
                                            dataTable.AddColumn(commonDataItem.MDT.FieldName);
                                        }
                                        break;
                                    case CommonTableType.Combo:
                                        dataTable.AddColumn("key");
                                        dataTable.AddColumn("text");
                                        break;
                                }
                            }
                            hasData = true;
                            // Created for every record but added only for edit grids.
                            var dataRow = dataTable.GetNewRow();
                            foreach (var rnblDataItem in group.Rows)
                            {
                                var commonDataItem = (CommonDataItem)rnblDataItem;
                                switch (rnblDataTable.TableType)
                                {
                                    case CommonTableType.EditGrid:
                                        // Writes into the column named after the field, so it
                                        // depends on that field having been among the columns
                                        // added from the first record.
                                        dataRow[commonDataItem.MDT.FieldName] = commonDataItem.ParameterValue;
                                        break;
                                    // Any table type other than EditGrid writes one key/text row
                                    // per item immediately, so a combo record with five items
                                    // gives five rows.
                                    default:
                                        var comboRow = dataTable.GetNewRow();
                                        comboRow["key"] = commonDataItem.MDT.FieldName;
                                        comboRow["text"] = commonDataItem.ParameterValue;
                                        dataTable.Add(comboRow);
                                        break;
                                }
                                if (hasDataItems)
                                {
                                    var mdtRow = mdtTable.GetNewRow();
                                    var mdt = commonDataItem.MDT;
                                    // Items without MDT add no row, so the MDT table can have
                                    // fewer rows than the first record has items.
                                    if(mdt != null)
                                    {
                                        mdtRow["CommandName"] = mdt.CommandName;
                                        mdtRow["CommandID"] = mdt.CommandID;
                                        mdtRow["ControllerType"] = mdt.ControllerType;
                                        mdtRow["VentilationMode"] = mdt.VentilationMode;
                                        mdtRow["LevelControl"] = mdt.LevelControl;
                                        mdtRow["ScaleMode"] = mdt.ScaleMode;
                                        mdtRow["FromMajorVer"] = mdt.FromMajorVer;
                                        mdtRow["ToMajorVer"] = mdt.ToMajorVer;
                                        mdtRow["FromMinorVer"] = mdt.FromMinorVer;
                                        mdtRow["ToMinorVer"] = mdt.ToMinorVer;
                                        mdtRow["FromMemoryVer"] = mdt.FromMemoryVer;
                                        mdtRow["ToMemoryVer"] = mdt.ToMemoryVer;
                                        mdtRow["FieldName"] = mdt.FieldName;
                                        mdtRow["ParentField"] = mdt.ParentField;
                                        mdtRow["FromRow"] = mdt.FromRow;
                                        mdtRow["ToRow"] = mdt.ToRow;
                                        mdtRow["ColWidth"] = mdt.ColWidth;
                                        mdtRow["MobileColWidth"] = mdt.MobileColWidth;
                                        mdtRow["MobileHeaderText"] = mdt.MobileHeaderText;
                                        mdtRow["HeaderText"] = mdt.HeaderText;
                                        mdtRow["DisplayFormat"] = mdt.DisplayFormat;
                                        mdtRow["EditFormat"] = mdt.EditFormat;
                                        mdtRow["FieldType"] = mdt.FieldType;
                                        mdtRow["KeyPadType"] = mdt.KeyPadType;
                                        mdtRow["KeypadTitle"] = mdt.KeypadTitle;
                                        mdtRow["MobileListOfValues"] = mdt.MobileListOfValues;
                                        mdtRow["ListOfValues"] = mdt.ListOfValues;
                                        mdtRow["IsReadOnly"] = mdt.IsReadOnly;
                                        mdtRow["MobileCaptionText"] = mdt.MobileCaptionText;
                                        mdtRow["CaptionText"] = mdt.CaptionText;
                                        mdtRow["VisibleIndex"] = mdt.VisibleIndex;
                                        mdtRow["MobileGroupName"] = mdt.MobileGroupName;
                                        mdtRow["GroupName"] = mdt.GroupName;
                                        mdtRow["CellCSS"] = mdt.CellCSS;
                                        mdtRow["ScreenTamplate"] = mdt.ScreenTamplate;
                                        mdtRow["ContainerID"] = mdt.ContainerID;
                                        mdtRow["IsIgnored"] = mdt.IsIgnored;
                                        mdtRow["MobileLangKey"] = mdt.MobileLangKey;
                                        mdtRow["LangKey"] = mdt.LangKey;
                                        mdtRow["IsFilter"] = mdt.IsFilter;
                                        mdtRow["Filters"] = mdt.Filters;
                                        mdtRow["ReadOnlyCondition"] = mdt.ReadOnlyCondition;
                                        mdtRow["MinValue"] = mdt.MinValue;
                                        mdtRow["MaxValue"] = mdt.MaxValue;
                                        mdtRow["DefaultValue"] = mdt.DefaultValue;
                                        mdtRow["DataType"] = mdt.DataType;
                                        mdtRow["UnitType"] = mdt.UnitType;
                                        mdtRow["CellFieldName"] = mdt.CellFieldName;
                                        mdtRow["IsMandatory"] = mdt.IsMandatory;
                                        mdtRow["IsColumnLocked"] = mdt.IsColumnLocked;
                                        mdtRow["FromCol"] = mdt.FromCol;
                                        mdtRow["ToCol"] = mdt.ToCol;
                                        mdtRow["HeaderCSS"] = mdt.HeaderCSS;
                                        mdtRow["CellColWidth"] = mdt.CellColWidth;
                                        mdtTable.Add(mdtRow);
                                    }
                                }
                                // Unlike MDT rows, a secondary row is added for every item of
                                // every record that has SecondaryMDT. Two records of three items
                                // each can therefore add up to six rows.
                                var secondaryMDToStructure = commonDataItem.SecondaryMDT;
                                var secondaryMdtRow = secondaryMdtTable.GetNewRow();
                                if(secondaryMDToStructure != null)
                                {
                                    secondaryMdtRow["FromRow"] = secondaryMDToStructure.FromRow;
                                    secondaryMdtRow["ToRow"] = secondaryMDToStructure.ToRow;
                                    secondaryMdtRow["GroupName"] = secondaryMDToStructure.GroupName;
                                    secondaryMdtRow["GroupData"] = secondaryMDToStructure.GroupData;
                                    secondaryMdtRow["ContainerID"] = secondaryMDToStructure.ContainerID;
                                    secondaryMdtRow["ReadonlyColumnName"] = secondaryMDToStructure.ReadonlyColumnName;
                                    secondaryMdtRow["DisplayFormatColumnName"] = secondaryMDToStructure.DisplayFormatColumnName;
                                    secondaryMdtRow["DisplayFormat"] = secondaryMDToStructure.DisplayFormat;
                                    secondaryMdtTable.Add(secondaryMdtRow);
                                }

                            }
                            // From the second record on, no MDT rows are written for this table.
                            hasDataItems = false;

                            switch (rnblDataTable.TableType)
                            {
                                case CommonTableType.EditGrid:
                                    // Records flagged as RowNum are left out of the Data table.
                                    if(!hasRowNum)
                                        dataTable.Add(dataRow);
                                    break;
                                case CommonTableType.Combo:
                                    break;
                            }
                        }
                        // Adds at most one attribute row per RNBL table, taken from its single
                        // Attributes object.
                        if (rnblDataTable.Attributes != null)
                        {
                            var attributeRow = attributesTable.GetNewRow();
                            attributeRow["AttributeName"] = rnblDataTable.Attributes.AttributeName;
                            attributeRow["AttributeValue"] = rnblDataTable.Attributes.AttributeValue;
                            attributesTable.Add(attributeRow);
                        }


                        rnblDataSet.Add(dataTable);
                        rnblDataSet.Add(secondaryMdtTable);
                        rnblDataSet.Add(attributesTable);
                        rnblDataSet.Add(mdtTable);

                    }
                }
                #endregion
                // If rnblData has no tables, the returned set is empty rather than null.
                return rnblDataSet;
            }
            catch (Exception ex)
            {
                // Logged with this method's name appended, and null is returned below instead of
                // rethrowing.
                _Logger.Error(ex.Message + " in ConvertHalToRnblDataSet");
            }
            return null;
        }
    }
}
