/*
 * Implements the same low-level table access on SQLite through the sqlite-net TableQuery and
 * TableMapping types. The table name and column lists come from T's mapping on the
 * AlarmsSqLiteConnection singleton. Enumeration runs a query through the current TableQuery, and
 * an insert reads the new key back by rowid.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using SQLite;

namespace CommunicatorIICommon
{
    public class DbSqliteConnector<T> : IDbLowLevelConnector<T> where T : RESTable<T>, new()
    {
        private TableQuery<T> _tableQuery;

        /// <summary>
        /// Filled on first use from the mapping, once per instance, and kept across Refill.
        /// </summary>
        private List<String> _updateableFields;
        private List<String> _autoIncrementFields;

        public DbSqliteConnector()
        {           
            AlarmsSqLiteConnection db = AlarmsSqLiteConnection.Singleton;
            _tableQuery = new TableQuery<T>(db);
            TableName = _tableQuery.Table.TableName;
        }
              
        public string TableName { get; }

        public int ExecuteCommand(string commandText)
        {
            var cmd = new SQLiteCommand(_tableQuery.Connection) { CommandText = commandText };
            return cmd.ExecuteNonQuery(); 
        }

        public bool ExecuteCommandReader(string command, object[] array)
        {
            return false;
        }

        /// <summary>
        /// Runs the insert, reads back the row whose rowid is last_insert_rowid(), and returns its
        /// first AutoIncrement column parsed as an int. Example: an ActiveStatusesTable insert that
        /// receives rowid 17 gives Get("ID") = "17", so 17 is returned. A type with no
        /// AutoIncrement column, such as ActiveAlarmsTable, makes First() throw
        /// InvalidOperationException.
        /// </summary>
        public int ExecuteInsertCommand(string commandText)
        {           
            var cmd = new SQLiteCommand(_tableQuery.Connection) { CommandText = commandText };

            cmd.ExecuteNonQuery();
            var res = _tableQuery.Connection.Query<T>("select * from \"" + TableName + "\" where rowid = last_insert_rowid()").First();
            string keyName = AutoIncrementFields.First();
            string retVal = res.Get(keyName);
            
            return int.Parse(retVal);            
        }

        public void Refill()
        {
            // Replaces the query object on the same connection; the cached column lists stay as
            // they are.
            _tableQuery = new TableQuery<T>(_tableQuery.Connection);                   
        }

        public List<string> UpdatableFields
        {
            get
            {
                if (_updateableFields != null)
                    return _updateableFields;

                var columnInfos = _tableQuery.Table.Columns
                    .Cast<TableMapping.Column>()
                    .Where(dataColumn => !dataColumn.IsAutoInc)
                    .Select(dataColumn => dataColumn.Name);

                _updateableFields = columnInfos.ToList();
                return _updateableFields;
            }
        }

        public List<string> AutoIncrementFields
        {
            get
            {
                if (_autoIncrementFields != null)
                    return _autoIncrementFields;

                var columnInfos = _tableQuery.Table.Columns
                    .Cast<TableMapping.Column>()
                    .Where(dataColumn => dataColumn.IsAutoInc)
                    .Select(dataColumn => dataColumn.Name);

                _autoIncrementFields = columnInfos.ToList();
                return _autoIncrementFields;
            }
        }

        public IEnumerator<T> GetEnumerator()
        {            
            return _tableQuery.GetEnumerator();
        }

        public DataTable GetDataTable()
        {
            return null;
        }
    }
}
