/*
 * Metadata lookups for tables, fields, menus and alarms. Each single dictionary has a sibling that
 * maps a string key to another such dictionary; HAL-to-RNBL and RNBL-to-HAL name maps come in both
 * forms. CreateTable and IsPrivateKey take a controller MDT version string, and
 * GetTableNameFromMenuId resolves a menu to its table name for a house and room.
 */
using System.Collections.Generic;
using Element.Common.Models;
using Element.Common.Std.Models;
using Element.RNBLNext.Models;

namespace Element.Common.Interfaces
{
    public interface IMetaDataService
    {
        ElementMDTDictionary ElementMDTDictionary { get; }

        /// <summary>
        /// A string key selects a further MDT dictionary, in the same pattern as the other
        /// Controllers properties.
        /// </summary>
        Dictionary<string,ElementMDTDictionary> ControllersElementMDTDictionary { get; }

        TableGridsMetaDataDictionary TableGridsMetaData { get; }

        Dictionary<string, TableGridsMetaDataDictionary> ControllersTableGridsMetaData { get; }

        Dictionary<string, TableMetaData> MetaData { get; }

        Dictionary<string, Dictionary<string, TableMetaData>> MetaDataList { get; }

        Dictionary<string, string> HalToRnblDictionary { get; }

        Dictionary<string, Dictionary<string, string>> HalToRnblDictionaryList { get; }

        Dictionary<string, string> RnblToHalDictionary { get; }

        Dictionary<string, Dictionary<string, string>> RnblToHalDictionaryList { get; }

        MenuListDictionary MenuList { get; }

        Dictionary<string,MenuListDictionary> ControllersMenuList { get; }

        MenuPageElementDictionary MenuPageElements { get; }

        Dictionary<string, MenuPageElementDictionary> ControllersMenuPageElements { get; }

        Dictionary<string, string> SetPointAffectedTablesDictionary { get; }

        Dictionary<string,Dictionary<string, string>> ControllersSetPointAffectedTablesDictionary { get; }

        /// <summary>
        /// Returns the new table and passes explanatory text back through message.
        /// </summary>
        HalTable CreateTable(string name, out string message, string controllerMDTVersion);

        /// <summary>The table (command) that a menu of a house's controller shows, or null.</summary>
        string GetTableNameFromMenuId(int houseNumber, int roomNumber, int menuId);

        /// <summary>Whether a field is one of the tables' own fields in the metadata of a controller version.</summary>
        bool IsPrivateKey(string name, string controllerMDTVersion);

        /// <summary>
        /// Display text for each alarm id.
        /// </summary>
        Dictionary<AlarmId, string> AlarmEnumToStringDictionary { get; }
    }
}
