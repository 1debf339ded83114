/*
 * Builds a custom XML export for one house. Export copies the export parameters into the base
 * fields, and SetXmlValues fills a header object from the house info. CreateXml writes that
 * header, one element per exported data table and a health value into an XDocument, then rewrites
 * placeholder texts in the serialized string before Export appends it to a .xml file. Main-screen
 * tables (dataset key 0) go through CreateMainScreenXml, which turns key/value rows from GetDict
 * into translated elements. Other datasets go through CreateTableXml, under the command name
 * mapped to their key.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Xml.Linq;
using System.Xml.Serialization;
using log4net;
using Newtonsoft.Json;
using SelleTor.Model;
using DalnoMex;
using DalraZo.Contract;
using DalraZo.Helpers.MultiLnaguages;


namespace SelleTor.Exporters
{
    public class XMLExporter : clsExporter
    {
        /// <summary>
        /// Header holder reused across calls: SetXmlValues writes it and CreateXml reads it, so a
        /// field SetXmlValues fails to reach keeps the value of an earlier export on the same
        /// instance, or null on the first.
        /// </summary>
        private SonarData _objSensorData;
        /// <summary>
        /// When false, a main-screen DigitalOut table is written as Active/Installed pairs per key;
        /// when true it takes the translated key/value path like other main-screen tables.
        /// </summary>
        protected bool _isNewControllerType;
        /// <summary>
        /// Renames source column names to output element names in CreateTableXml; columns not
        /// listed keep their own name. Several columns map to the same name, such as Message, so
        /// one row element can hold repeated child names.
        /// </summary>
        private readonly Dictionary<string, string> _fieldsDictionary = new Dictionary<string, string>
        {
            {"HistoryAlarms_Day", "Day"},
            {"HistoryAlarms_Time", "Time"},
            {"HistoryAlarms_Message", "Message"},
            {"HistoryAlarm_Alarm", "Message"},
            {"HistoryAlarms_Num", "Number"},
            {"HistoryAlarms_Alarm", "Message"},
            {"HistoryAlarm_Day", "Day"},
            {"HistoryAlarm_Time", "Time"},
            {"HistoryAlarm_Date", "Date"},
            {"HistoryAlarms_Date", "Date"},
            {"HistoryAlarms_AlarmID", "Message"},
            {"HistoryAlarms_Code", "Message"},
            {"HK_InfraRedRec_ID", "ID"},
            {"HK_InfraRedRec_Time", "Time"},
            {"HK_InfraRedRec_Temperature", "Temperature"},
            {"HK_WebWeight1", "WebWeight1"},
            {"HK_WebWeight2", "WebWeight2"},
            {"HK_WebWeight3", "WebWeight3"},
            {"HK_WebWeight4", "WebWeight4"}
        };

        public XMLExporter(bool isNewControllerType = false)
        {
            _objSensorData = new SonarData();
            _fileBody = string.Empty;
            _isNewControllerType = isNewControllerType;
        }

        /// <summary>
        /// Export details to custom XML format
        /// </summary>
        public override string Export(ExportParams exportParams)
        {
            // Order matters: the base fields must be set before SetFilePath and SetXmlValues, and
            // SetXmlValues must run before CreateXml, which reads the header it fills.
            try
            {
                _exportParams = exportParams;
                _houseNumber = _exportParams.HouseNumber;
                _houseInfo = _exportParams.HouseInfo;
                _mainScreen = _exportParams.TableToExport;
                _TablesToExport = _exportParams.TablesToExport;
                _FarmName = _exportParams.FarmName;
                _ListOfCommands = _exportParams.ListOfCommands;
                SetFilePath();
                SetXmlValues();

                if (CreateXml())
                {
                    // AppendAllText creates the file or appends to one already at that path;
                    // Replace swaps every ".txt" in the path, not only the extension.
                    File.AppendAllText(_fileFullPath.Replace(".txt", ".xml"), _fileBody);
                }
                else
                {
                    // Clearing the path makes a failed build return an empty string, while an
                    // exception returns null; JSONExporter tells the two apart.
                    _fileFullPath = string.Empty;
                }

                return _fileFullPath.Replace(".txt", ".xml");
            }
            catch (Exception e)
            {
                Log.Error("Export failed.", e);
                return null;
            }
        }

        /// <summary>
        /// Sets the house details for updating to the xml.
        /// </summary>
        private void SetXmlValues()
        {
            try
            {
                // The house info indexer is used directly, so a missing key other than RoomNumber
                // throws; the catch only logs, leaving the later header fields unset while the
                // export goes on.
                _objSensorData.Header.HouseName = _houseInfo["FarmName"];                
                _objSensorData.Header.SensorID = _houseNumber.ToString();
                _objSensorData.Header.ControllerType = _houseInfo["ControllerType"];
                _objSensorData.Header.ControllerVersion = _houseInfo["ControllerVersion"];
                _objSensorData.Header.Source = $"{_houseInfo["FarmName"]}_HOUSE_{_houseNumber}";
                _objSensorData.Header.TimeStamp = TimeZoneOffset();
                _objSensorData.Header.RoomNumber = _houseInfo.ContainsKey("RoomNumber") ? _houseInfo["RoomNumber"].ToString() : "0";
                _objSensorData.Header.ControllerTypeId = _houseInfo["ControllerTypeId"];
                _objSensorData.Header.ExportDataVersion = _houseInfo["ExportDataVersion"];
                // DeviceId is the device id text followed by the room number, e.g. "D12" with room
                // "3" gives "D123"; with no room entry it ends in "0".
                _objSensorData.Header.DeviceId = _houseInfo["DeviceId"] + _objSensorData.Header.RoomNumber;

                // The per-house id is looked up by house number; a null map or an absent house
                // gives an empty SydaNixDeviceId element.
                if (_exportParams.DicMTecHousesDeviceIds != null && _exportParams.DicMTecHousesDeviceIds.ContainsKey(_houseNumber))
                {                    
                    _objSensorData.Header.SydaNixDeviceId = _exportParams.DicMTecHousesDeviceIds[_houseNumber];
                }
                else
                {
                    _objSensorData.Header.SydaNixDeviceId = "";
                }
            }
            catch (Exception e)
            {
                Log.Error("SetXmlValues.", e);
            }
        }

        /// <summary>
        /// Creates a Custom XML.
        /// </summary>
        private bool CreateXml()
        {
            try
            {
                // Tables whose names contain any of dataTableNames are never exported here;
                // tableList also drops Errors tables, but only from the main screen (key 0).
                string[] dataTableNames = {"SelectedHouseUnits", "Alarms"};
                string[] tableList = {"SelectedHouseUnits", "Errors", "Alarms"};
                XDocument doc = new XDocument(new XElement("XMLExport"));
                var rootElement = doc.Element("XMLExport");

                if (rootElement == null)
                {
                    return false;
                }

                rootElement.Add(new XElement("Headers"));                
                var tableElement = rootElement.Element("Headers");

                if (tableElement == null)
                {
                    return false;
                }

                tableElement.Add(new XElement("FarmName", _objSensorData.Header.HouseName));
                tableElement.Add(new XElement("HouseNumber", _objSensorData.Header.SensorID));
                tableElement.Add(new XElement("Source", _objSensorData.Header.Source));
                tableElement.Add(new XElement("TimeStamp", _objSensorData.Header.TimeStamp));
                tableElement.Add(new XElement("ControllerType", _objSensorData.Header.ControllerType));
                tableElement.Add(new XElement("ControllerVersion", _objSensorData.Header.ControllerVersion));
                tableElement.Add(new XElement("RoomNumber", _objSensorData.Header.RoomNumber));
                tableElement.Add(new XElement("ExportDataVersion", _objSensorData.Header.ExportDataVersion));
                tableElement.Add(new XElement("ControllerTypeId", _objSensorData.Header.ControllerTypeId));
                tableElement.Add(new XElement("DeviceId", _objSensorData.Header.DeviceId));
                tableElement.Add(new XElement("SydaNixDeviceId", _objSensorData.Header.SydaNixDeviceId));

                // Each entry pairs a command key with a dataset: key 0 is the main screen, handled
                // by CreateMainScreenXml, while any other key names its command through
                // _ListOfCommands and goes to CreateTableXml.
                foreach (var dataTable in _TablesToExport)
                {
                    foreach (DataTable dt in dataTable.Value.Tables)
                    {
                        // Contains is a substring test, so table names such as "ActiveAlarms" or
                        // "HistoryAlarms" also match "Alarms" and are skipped.
                        if (dataTableNames.Any(dt.TableName.Contains))
                        {
                        }
                        else if (dataTable.Key == 0)
                        {
                            if (!tableList.Any(dt.TableName.Contains))
                            {
                                CreateMainScreenXml(dt, doc, rootElement);
                            }
                        }
                        else
                        {
                            string commandName = _ListOfCommands[dataTable.Key];
                            CreateTableXml(dt, rootElement, commandName);
                        }
                    }
                }

                // Health is added after all tables and holds OpticFlocValue.
                rootElement.Add(new XElement("Health"));
                var objHealth = rootElement.Element("Health");
                if (objHealth != null)
                {
                    objHealth.Add(new XElement("Value", _exportParams.OpticFlocValue));
                }

                // TempSensor exists only if a main-screen table of that name was written; its
                // Ammonia child, when present, holds a "||"-joined text of which only the fourth
                // part is kept.
                var tempSensorElement = rootElement.Element("TempSensor");
                if (tempSensorElement != null)
                {
                    var ammonia = tempSensorElement.Element("Ammonia");

                    if (ammonia != null)
                    {
                        string[] strSplit = { "||" };
                        // For example "a||b||c||12" gives "12"; fewer than four non-empty parts
                        // give "-1".
                        var lstAmmoData = ammonia.Value.Split(strSplit, StringSplitOptions.RemoveEmptyEntries);

                        if(lstAmmoData.Length > 3)
                        {
                            ammonia.Value = lstAmmoData[3].ToString();
                        }
                        else
                        {
                            ammonia.Value = "-1";
                        }                        
                    }
                }

                // The replacements run on the whole serialized text, element names and header
                // values included: on/off keys become words and each not-available marker becomes
                // "-9999", which JSONExporter later turns into null.
                _fileBody = doc.ToString();
                _fileBody = _fileBody.Replace("LangKey_Off", "Off");
                _fileBody = _fileBody.Replace("LangKey_On", "On");
                _fileBody = _fileBody.Replace("- - -", "-9999");
                _fileBody = _fileBody.Replace("---", "-9999");
                _fileBody = _fileBody.Replace("LangKey_NA", "-9999");
                _fileBody = _fileBody.Replace(">NA<", ">-9999<");
                _fileBody = _fileBody.Replace("N/A", "-9999");
                _fileBody = _fileBody.Replace("LangKey_NextOff", "Off");
                return true;
            }
            catch (Exception ex)
            {
                Log.Error("CreateXML failed.", ex);
                return false;
            }
        }

        /// <summary>
        /// Creates table xml.
        /// </summary>
        /// <param name="dt">DataTable of workbook</param>
        /// <param name="rootElement">Root Element</param>
        /// <param name="commandName">Command Name</param>
        private void CreateTableXml(DataTable dt, XElement rootElement, string commandName)
        {
            // Writes one element named after the command for a Data or Errors table, with one
            // child per row. An exception is logged with the command name and ends this table's
            // output without failing the export; elements added before it stay in the document.
            string excpMessage = string.Empty;

            try
            {
                excpMessage = string.Format("CreateTableXml commandName {0}", commandName);
                Log.Info(excpMessage);
                if (dt.TableName == "Data" || dt.TableName == "Errors")
                {
                    // An empty table adds no command element at all.
                    if (dt.Rows.Count == 0)
                    {
                        return;
                    }
                    
                    List<string> colNames = new List<string>();

                    foreach (DataColumn col in dt.Columns)
                    {
                        colNames.Add(col.ColumnName);
                    }

                    // XElement throws if commandName is not a valid XML name; the catch then logs
                    // and skips the table.
                    var tableElement = new XElement(commandName);
                    rootElement.Add(tableElement);

                    if (tableElement == null)
                    {
                        return;
                    }
                    
                    int rowIndex = 1;
                    foreach (DataRow dr in dt.Rows)
                    {
                        // Rows are named row1, row2 and so on; every row of an Errors table is
                        // named Errors instead.
                        string rowName = string.Format("row{0}", rowIndex);

                        if (dt.TableName == "Errors")
                        {
                            rowName = "Errors";
                        }
                        
                        // FDQ rows must have exactly two columns and become an element named by
                        // the first column's text, holding the second; other rows are skipped.
                        if (commandName == "FDQ")
                        {
                            if (dr.ItemArray.Length != 2)
                            {
                                continue;
                            }

                            tableElement.Add(new XElement(dr[0].ToString(), dr[1].ToString()));
                        }
                        else if (commandName == "SSC")
                        {
                            if (dr.ItemArray.Length < 1)
                            {
                                continue;
                            }

                            // SSC rows become "ssc" plus the first column's text, e.g. first
                            // column "4" gives element ssc4, holding the second column's text.
                            tableElement.Add(new XElement(string.Format("ssc{0}", dr[0].ToString()), dr[1].ToString()));
                        }
                        else
                        {
                            // Each ActiveAlarms row becomes a row element whose children follow
                            // the column order, with the code, time and state columns handled
                            // specially.
                            if (commandName == "ActiveAlarms")
                            {
                                var rowElement = new XElement(rowName);
                                tableElement.Add(rowElement);
                                if (rowElement == null)
                                {
                                    continue;
                                }

                                int index = 1;
                                foreach (string col in colNames)
                                {
                                    string strHelpKeyText = string.Empty;
                                    if (col == "ActiveAlarms_AlarmCode")
                                    {
                                        int alarmCode = Convert.ToInt32(dr[col].ToString());
                                        // The alarm code packs a list key in its low byte and a
                                        // list number above it: 773 (0x305) gives listNumKey 5 and
                                        // listNum 3, so the message is looked up under
                                        // "Alarm_List_5||3".
                                        int listNumKey = alarmCode & 0xFF;
                                        int listNum = alarmCode >> 8;

                                        if (listNumKey == 0)
                                        {
                                            // A zero low byte returns from the whole method, so no
                                            // later columns or rows of this table are written.
                                            return;
                                        }

                                        rowElement.Add(new XElement("ActiveAlarm_No", index));                                        
                                        // The raw code is also translated and written under its
                                        // mapped or own column name, before the looked-up message.
                                        strHelpKeyText = MultiLanguageManagerObj.GetLanguageValueByKey("ENGLISH", dr[col].ToString());

                                        string alarmKey = _fieldsDictionary.ContainsKey(col) ? _fieldsDictionary[col] : col;
                                        rowElement.Add(new XElement(alarmKey, strHelpKeyText));

                                        string listName = $"Alarm_List_{listNumKey.ToString()}";
                                        string listValue = $"{listName}||{listNum}";
                                        strHelpKeyText = MultiLanguageManagerObj.GetLanguageValueByKey("ENGLISH", listValue);
                                        rowElement.Add(new XElement("ActiveAlarms_AlarmMessage", strHelpKeyText));
                                    }
                                    else
                                    {
                                        if (col == "ActiveAlarms_AlarmTime")
                                        {
                                            // The time text must parse as a long, otherwise the
                                            // throw ends this table through the catch; the float
                                            // value is then formatted by
                                            // Utilities.FromNumToTime_sec.
                                            long.Parse(dr[col].ToString());
                                            float parsed = float.Parse(dr[col].ToString());
                                            strHelpKeyText = Utilities.FromNumToTime_sec(ref parsed);
                                        }
                                        else if (col == "ActiveAlarms_AlarmState")
                                        {
                                            // State "1" is shown as Active; any other value, empty
                                            // included, as Not Active.
                                            if (dr[col].ToString() == "1")
                                            {
                                                strHelpKeyText = "Active";
                                            }
                                            else
                                            {
                                                strHelpKeyText = "Not Active";
                                            }
                                        } 
                                        else
                                        {
                                            strHelpKeyText = MultiLanguageManagerObj.GetLanguageValueByKey("ENGLISH", dr[col].ToString());
                                        }

                                        string alarmKey = _fieldsDictionary.ContainsKey(col) ? _fieldsDictionary[col] : col;
                                        rowElement.Add(new XElement(alarmKey, strHelpKeyText));                                        
                                    }
                                }
                            }
                            else
                            {
                                var rowElement = new XElement(rowName);
                                tableElement.Add(rowElement);
                                if (rowElement == null)
                                {
                                    continue;
                                }

                                foreach (string col in colNames)
                                {
                                    // Outside ActiveAlarms every column except these two is
                                    // translated and written, renamed through _fieldsDictionary.
                                    if (col != "HistoryAlarms_Message" && col != "HistoryAlarms_Alarm")
                                    {
                                        var strHelpKeyText = MultiLanguageManagerObj.GetLanguageValueByKey("ENGLISH", dr[col].ToString());
                                        string alarmKey = _fieldsDictionary.ContainsKey(col) ? _fieldsDictionary[col] : col;
                                        rowElement.Add(new XElement(alarmKey, strHelpKeyText));
                                    }
                                }
                            }
                        }

                        rowIndex++;
                    }
                }
            }
            catch (Exception e)
            {
                Log.Error(excpMessage, e);
            }
        }

        /// <summary>
        /// Creates main screen xml.
        /// </summary>
        /// <param name="dt">DataTable of workbook</param>
        /// <param name="tagRootDocument">XDocument Tag</param>
        /// <param name="rootElement">Root Element</param>
        private void CreateMainScreenXml(DataTable dt, XDocument tagRootDocument, XElement rootElement)
        {
            // Writes one main-screen table as an element named after the table. Rows are reduced
            // to a key/value map by GetDict, with flags chosen by table name, and each entry
            // becomes a child. Exceptions here are not caught, so they fail the whole CreateXml
            // build.
            Dictionary<string, string> paramValueDict = new Dictionary<string, string>();
            bool isUniqeKey = false;
            bool isParameterData = true;

            // Add silo capacity
            if (dt.TableName == "FeedInv")
            {
                // FeedInv rows take silo capacities by position: the first row uses
                // SiloCapacity[1], the second [2], and rows without an entry keep their own value.
                int siloIndex = 1;
                foreach (DataRow element in dt.Rows)
                {
                    if (_exportParams.SiloCapacity.ContainsKey(siloIndex))
                    {
                        element["ParameterValue"] = _exportParams.SiloCapacity[siloIndex];
                    }
                    siloIndex++;
                }
            }

            // Only old-type controllers get DigitalOut as unique keys with value/data pairs; every
            // other table, AnalogOut included, takes GetDict's counting path, where
            // isParameterData has no effect.
            if (dt.TableName == "DigitalOut" && !_isNewControllerType)
            {
                isUniqeKey = true;
            }

            if (dt.TableName == "AnalogOut")
            {
                isParameterData = false;
            }

            paramValueDict = GetDict(dt, isParameterData: isParameterData, isUniqeKey: isUniqeKey);

            if (tagRootDocument.Element("XMLExport") != null)
            {
                if (dt.TableName == "DigitalOut" && !_isNewControllerType)
                {
                    rootElement.Add(new XElement(dt.TableName));
                    // Element returns the first child of this name, so if the same table name was
                    // already written, entries go under that earlier element.
                    var activeInstalledElement = rootElement.Element(dt.TableName);
                    if (activeInstalledElement == null)
                    {
                        return;
                    }

                    foreach (KeyValuePair<string, string> keyValuePair in paramValueDict)
                    {
                        activeInstalledElement.Add(new XElement(keyValuePair.Key));
                        var keyValueElement = activeInstalledElement.Element(keyValuePair.Key);
                        if (keyValueElement != null)
                        {
                            // Each value is "value/data" from GetDict: the part before the first
                            // slash becomes Active, with LangKey_Off turned into 0, and the next
                            // part becomes Installed; e.g. "LangKey_Off/1" gives Active 0 and
                            // Installed 1.
                            string[] lstActiveData = keyValuePair.Value.Split('/');
                            keyValueElement.Add(new XElement("Active", lstActiveData[0].Replace("LangKey_Off", "0")));
                            keyValueElement.Add(new XElement("Installed", lstActiveData[1]));
                        }
                    }
                }
                else
                {
                    rootElement.Add(new XElement(dt.TableName));
                    var windowsElement = rootElement.Element(dt.TableName);

                    if (windowsElement == null)
                    {
                        return;
                    }

                    foreach (KeyValuePair<string, string> keyValuePair in paramValueDict)
                    {
                        var strHelpKeyName = MultiLanguageManagerObj.GetLanguageValueByKey("ENGLISH", keyValuePair.Key);
                        // Translated key names are cut down to ASCII letters and digits and get an
                        // underscore when empty or starting with a digit, so they form valid XML
                        // names: "1st Fan" becomes "_1stFan".
                        strHelpKeyName = Regex.Replace(strHelpKeyName, "[^a-zA-Z0-9]", "");
                        if (strHelpKeyName == string.Empty || char.IsDigit(strHelpKeyName[0])) strHelpKeyName = "_" + strHelpKeyName;
                        var strHelpKeyText = MultiLanguageManagerObj.GetLanguageValueByKey("ENGLISH", keyValuePair.Value);
                        // An empty translation is written as -9999, the same marker used for
                        // not-available values.
                        strHelpKeyText = strHelpKeyText == string.Empty ? "-9999" : strHelpKeyText;
                        windowsElement.Add(new XElement(strHelpKeyName, strHelpKeyText));
                    }
                }
            }
        }

        /// <summary>
        /// Merges the GetDict maps of every table in _mainScreen except those whose names contain
        /// SelectedHouseUnits or Errors. DigitalOut tables give value/data pairs and the rest plain
        /// values, all with unique keys by GetDict's default. A key present in two tables makes
        /// ToDictionary throw, and any exception returns null.
        /// </summary>
        private Dictionary<string, string> CreateParamValueFromDataSet()
        {
            try
            {
                Dictionary<string, string> paramValueTemp = new Dictionary<string, string>();
                Dictionary<string, string> paramValueDict = new Dictionary<string, string>();
                string[] dataTableNames = { "SelectedHouseUnits", "Errors" };
                
                foreach (DataTable dt in _mainScreen.Tables)
                {
                    bool isParameterData = false;

                    if (dataTableNames.Any(dt.TableName.Contains))
                    {
                    }
                    else
                    {
                        // To support multiple DigitalOut
                        if (dt.TableName == "DigitalOut")
                        {
                            isParameterData = true;
                        }

                        paramValueTemp = GetDict(dt, isParameterData);
                        paramValueDict = paramValueDict.Concat(paramValueTemp).ToDictionary(e => e.Key, e => e.Value);
                    }
                }

                return paramValueDict;
            }
            catch (Exception e)
            {
                Log.Error("CreateParamValueFromDataSet failed.", e);
                return null;
            }
        }

        /// <summary>
        /// Turns rows with ParameterKeyName and ParameterValue columns into a map in one of three
        /// ways. Unique keys without data keep the first value per key and log later repeats.
        /// Unique keys with data map each key to "value/data" from ParameterValue and
        /// ParameterData, and a repeated key throws. Without unique keys, repeats are kept under
        /// numbered composite keys.
        /// </summary>
        private Dictionary<string, string> GetDict(DataTable dt, bool isParameterData = false, bool isUniqeKey = true)
        {
            Dictionary<string, int> dictKeyCount = new Dictionary<string, int>();
            Dictionary<string, string> paramValueDict = new Dictionary<string, string>();

            if (isUniqeKey)
            {
                if (!isParameterData)
                {
                    foreach (DataRow element in dt.Rows)
                    {
                        if (!paramValueDict.ContainsKey(element["ParameterKeyName"].ToString()))
                        {
                            paramValueDict.Add(element["ParameterKeyName"].ToString(), element["ParameterValue"].ToString());
                        }
                        else
                        {
                            Log.Error("Field " + element["ParameterKeyName"].ToString() + " already exists");
                        }

                    }
                }
                else
                {
                    // Field<string> needs string-typed columns; a null value concatenates as
                    // empty, so "On" with no data gives "On/".
                    paramValueDict = dt.AsEnumerable().ToDictionary(row => row.Field<string>("ParameterKeyName"), row => row.Field<string>("ParameterValue") + "/" + row.Field<string>("ParameterData"));
                }
            }
            else
            {
                foreach (DataRow element in dt.Rows)
                {
                    if (!paramValueDict.ContainsKey(element["ParameterKeyName"].ToString()))
                    {
                        paramValueDict.Add(element["ParameterKeyName"].ToString(), element["ParameterValue"].ToString());
                        // dictKeyCount records how many repeats each key has had so far, starting
                        // at 0.
                        dictKeyCount.Add(element["ParameterKeyName"].ToString(), 0);
                    }
                    else
                    {
                        int currValue = dictKeyCount[element["ParameterKeyName"].ToString()];
                        dictKeyCount[element["ParameterKeyName"].ToString()] = currValue + 1;
                        // The nth repeat of key Fan is stored as
                        // "LangKey_ParametersOnly_2||$Fan||n", so the third Fan row gives
                        // "...||$Fan||2"; CreateMainScreenXml passes that whole key to the
                        // translator.
                        var strParaValue = string.Format("{0}||${1}||{2}", "LangKey_ParametersOnly_2", element["ParameterKeyName"].ToString(), currValue + 1);
                        paramValueDict.Add(strParaValue, element["ParameterValue"].ToString());
                    }
                }
            }

            return paramValueDict;
        }

        /// <summary>
        /// Data Exchange Schema.
        /// </summary>
        public class SonarData
        {            
            /// <summary>
            /// Header fields filled by SetXmlValues and written in a fixed order under Headers by
            /// CreateXml.
            /// </summary>
            public cHeader Header;

            public SonarData()
            {                
                Header = new cHeader();
            }

            public class cHeader
            {
                public string HouseName;
                public string SensorID;
                public string Source;
                public string TimeStamp;
                public string ControllerType;
                public string ControllerVersion;
                public string RoomNumber;
                public string ExportDataVersion;
                public string ControllerTypeId;
                public string DeviceId;
                public string SydaNixDeviceId;
            }
        }

        /// <summary>
        /// To Format XML Encoding.
        /// </summary>
        public sealed class Utf8StringWriter : StringWriter
        {
            /// <summary>
            /// Reports UTF-8 as the encoding, so an XmlSerializer writing to it declares utf-8
            /// rather than StringWriter's UTF-16.
            /// </summary>
            public override System.Text.Encoding Encoding
            {
                get { return System.Text.Encoding.UTF8; }
            }
        }

        /// <summary>
        /// Shared by all instances and created once, when the type is first used, from the
        /// configured language path with English; every translation in this class goes through it.
        /// </summary>
        public static clsHelperMngIng_MultiLanguage MultiLanguageManagerObj = new clsHelperMngIng_MultiLanguage(clsMngStat_AppSettings.MultiLanguagePath, "ENGLISH");
        private static readonly ILog Log = LogManager.GetLogger("SelleTor");
    }
}
