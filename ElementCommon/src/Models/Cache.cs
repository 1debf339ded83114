/*
 * Keeps, per command name, the last converted data set, the raw HAL table it came from, and flags
 * for freshness and empty results. UpdateTable stores fresh data and marks it updated. SetDirty
 * clears that flag, so IsUpdated reports false until the next UpdateTable. Lookups of unknown
 * names return null or false instead of throwing. SetDirty is the only member that locks _Sync.
 * GetTables compares a comma-separated signature list with SecondaryCacheSignature position by
 * position.
 */
namespace Element.Common.Models
{
    using System;
    using System.Collections.Generic;
    using Base.DataStructures;

    /// <summary>
    /// Cached command result tables.
    /// </summary>
    public class Cache
    {
        #region Fields

        /// <summary>
        /// Entry for one command. IsUpdated becomes true through UpdateTable or SetIsEmptyTable and
        /// stays true until SetDirty. ReturnedEmpty records that the last read came back empty.
        /// Nothing in this class sets IsPredefinedTable.
        /// </summary>
        public class UpdatableDataSet
        {
            public HalResponseTable HalTable { get; set; }
            public DataSet RnblDataSet { get; set; }
            public bool IsUpdated { get; set; }
            public bool ReturnedEmpty { get; set; }
            public bool IsPredefinedTable { get; set; }
        }

        #endregion

        #region Members

        public DataSet Dashboard { get; set; } = new DataSet();

        public string CacheSignature { get; set; }

        public string[] SecondaryCacheSignature { get; set; }

        public bool IsSynchronized { get; set; }

        /// <summary>
        /// Guards only the flag change in SetDirty.
        /// </summary>
        private readonly object _Sync = new object();

        /// <summary>
        /// Returns null both for an unknown name and for an entry with no data set, such as one
        /// created by SetIsEmptyTable.
        /// </summary>
        public DataSet this[string tableName] => GetTable(tableName)?.RnblDataSet;

        public Dictionary<string, UpdatableDataSet> Tables { get; } = new Dictionary<string, UpdatableDataSet>();

        public List<AlarmData> ActiveAlarmsData { get; set; }

        #endregion

        #region I/F

        /// <summary>
        /// Calls Clear on Dashboard and removes every table entry. The signatures, IsSynchronized
        /// and ActiveAlarmsData are left unchanged.
        /// </summary>
        public void Clear()
        {
            Dashboard.Clear();
            Tables.Clear();
        }

        /// <summary>
        /// An existing entry is updated in place, so references to its UpdatableDataSet stay valid;
        /// otherwise a new entry is added. Either way IsUpdated becomes true and ReturnedEmpty
        /// becomes false.
        /// </summary>
        public void UpdateTable(string name, DataSet table, HalResponseTable halTable)
        {
            UpdatableDataSet dataSet = GetTable(name);
            if (dataSet != null)
            {
                dataSet.RnblDataSet = table;
                dataSet.IsUpdated = true;
                dataSet.HalTable = halTable;
                dataSet.ReturnedEmpty = false;
            }
            else
                Tables.Add(name, new UpdatableDataSet() { RnblDataSet = table, IsUpdated = true, HalTable = halTable, ReturnedEmpty = false });
        }

        /// <summary>Updates a table's data and keeps the HAL table it was read from.</summary>
        public void UpdateTable(string name, DataSet table) => UpdateTable(name, table, GetTable(name)?.HalTable);

        private UpdatableDataSet GetTable(string tableName)
        {
            // A null tableName throws ArgumentNullException from ContainsKey.
            return Tables.ContainsKey(tableName) ? Tables[tableName] : null;
        }

        public bool IsUpdated(string commandName)
        {
            return GetTable(commandName)?.IsUpdated ?? false;
        }

        public bool IsEmptyTable(string commandName)
        {
            return GetTable(commandName)?.ReturnedEmpty ?? false;
        }

        /// <summary>
        /// For an unknown name this creates an entry with no data that is marked updated, so
        /// IsUpdated returns true while the indexer returns null for it.
        /// </summary>
        public void SetIsEmptyTable(string commandName, bool isEmptyTable)
        {
            UpdatableDataSet dataSet = GetTable(commandName);
            if (dataSet != null)
                dataSet.ReturnedEmpty = isEmptyTable;
            else
                Tables.Add(commandName, new UpdatableDataSet() { RnblDataSet = null, IsUpdated = true, HalTable = null, ReturnedEmpty = isEmptyTable });
        }

        /// <summary>
        /// Returns null when the name is unknown or when no HAL table was stored.
        /// </summary>
        public HalResponseTable GetOriginalTable(string commandName)
        {
            var table = GetTable(commandName)?.HalTable;
            if (table != null)
            {
                return table;
            }
            return null;
        }

        public void SetDirty(string commandName)
        {
            lock (_Sync)
            {
                // Unknown names are ignored. For a known name the data stays in place and only the
                // freshness flag drops.
                UpdatableDataSet dataSet = GetTable(commandName);

                if (dataSet != null)
                    dataSet.IsUpdated = false;
            }
        }

        /// <summary>
        /// Compare secondaryCacheSignature with current secondaryCacheSignature input and return list
        /// of element index that isn't equal
        /// </summary>
        /// <param name="secondaryCacheSignature"></param>
        /// <returns></returns>
        public List<string> GetTables(string secondaryCacheSignature)
        {
            List<string> ret = new List<string>();
            // Example: stored {"a","b","c"} and input "a,x,c" give ["1"]. The result holds
            // positions as strings, not table names.
            string[] secondaryCacheSignatureArray = secondaryCacheSignature.Split(',');
            // SecondaryCacheSignature must be set and have the same count as the input, or this
            // throws.
            if (secondaryCacheSignatureArray.Length != SecondaryCacheSignature.Length)
                throw new Exception("Secondary cache signature array size changed?!");

            for (int i = 0; i < secondaryCacheSignatureArray.Length; i++)
            {
                string signature = secondaryCacheSignatureArray[i];
                string secondary = SecondaryCacheSignature[i];
                if (signature != secondary)
                    ret.Add(i.ToString());
            }

            return ret;
        }

        #endregion
    }
}
