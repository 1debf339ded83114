/*
 * Implements low-level table access on SQL Server Compact, with one connector per record type T
 * whose class name serves as the table name. Commands run on a static connection under a lock on
 * that connection object. Reads load the whole table into a cached DataTable on first use, and
 * Refill drops that cache. Enumeration turns each DataRow into a new T by passing its cells as
 * strings to ParseData. The column lists come from the connection schema and are cached in static
 * fields once per closed type T.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.Data.SqlServerCe;
using System.Linq;

namespace CommunicatorIICommon
{
    public class DbSqlCompactConnector<T> : IDbLowLevelConnector<T> where T : RESTable<T>, new()
    {
        /// <summary>
        /// Static fields of a generic class are separate for each T, so each closed type reads
        /// AlarmsSqlCompactConnection.Singleton once.
        /// </summary>
        private static SqlCeConnection _connection = AlarmsSqlCompactConnection.Singleton;
        /// <summary>
        /// Cached snapshot of the whole table; null means it has not been loaded yet.
        /// </summary>
        DataTable _dataTable = null;
        readonly object _syncObject = new object();

        #region Constants

        private const string SELECT = " SELECT ";
        private const string ALL = " * ";
        private const string FROM = " FROM ";

        #endregion

        /// <summary>
        /// Static per T, so the schema is queried once per table for the life of the process.
        /// </summary>
        private static List<String> _updatableFields = null;

        public DbSqlCompactConnector ()
        {
            TableName = typeof(T).Name;
        }
        
        /// <summary>
        /// Column names of table T, taken from the Columns schema at position 3 of each row,
        /// leaving out every name that appears in AutoIncrementFields.
        /// </summary>
        public List<String> UpdatableFields
        {
            get
            {
                if (_updatableFields != null) return _updatableFields;

                _updatableFields = new List<string>();
                var restrictions = new[] {null, null, typeof (T).Name, null};

                DataTable columns = _connection.GetSchema("Columns", restrictions);

                foreach (DataRow rowSchema in columns.Rows)
                {
                    var columnName = (string)rowSchema[3];
                    if (AutoIncrementFields.Contains(columnName))
                        continue;

                    _updatableFields.Add(columnName);
                }

                return _updatableFields;
            }
        }

        private static List<String> _autoIncrementFields = null;
        public List<string> AutoIncrementFields
        {
            get
            {
                if (_autoIncrementFields != null) return _autoIncrementFields;

                _autoIncrementFields = new List<string>();
                var restrictions = new[] { null, null, typeof(T).Name, null };

                // Every name found in the table's IndexColumns schema is added to this list, read
                // from position 6 of each row.
                DataTable idxs = _connection.GetSchema("IndexColumns", restrictions);

                foreach (DataRow column in idxs.Rows)
                {
                    var cname = (string)column[6];
                    _autoIncrementFields.Add(cname);
                }

                return _autoIncrementFields;
            }
        }

        public string TableName { get; }

        public int ExecuteCommand(string commandText)
        {
            int ret;

            // Locking on the connection makes commands wait for one another among all code that
            // locks the same object.
            lock (_connection)
            {
                try
                {
                    using (var sqlCeCommand = new SqlCeCommand(commandText, _connection))
                        ret = sqlCeCommand.ExecuteNonQuery();                                                                       
                } 
                catch (Exception)
                {
                    throw;
                }
            }
            return ret;
        }

        /// <summary>
        /// Returns false if anything throws, including a query with fewer columns than the array
        /// has slots. Each row read overwrites the array, so it ends up holding the last row.
        /// Columns whose type is not DateTime, Int or NVarChar leave their slot unchanged. Example:
        /// a query for Time and HouseId with a two-slot array fills in a DateTime and an int.
        /// </summary>
        public bool ExecuteCommandReader(string commandText, object[] array)
        {
            bool ret = true;

            lock (_connection)
            {
                try
                {
                    using (SqlCeCommand cmd = new SqlCeCommand(commandText, _connection))
                    using (var dr = cmd.ExecuteReader())
                    {

                    while (dr.Read())
                    {
                        for (var i = 0; i < array.GetLength(0); i++)
                        {
                            switch (dr.GetDataTypeName(i))
                            {
                                case "DateTime":
                                    array[i] = dr.GetDateTime(i);
                                    break;
                                case "Int":
                                    array[i] = dr.GetInt32(i);
                                    break;
                                case "NVarChar":
                                    array[i] = dr.GetString(i);
                                    break;
                            }
                        }
                    }

                    dr.Close();
                    }
                }
                catch (Exception)
                {
                    ret = false;
                }                          
            }
            return ret; 
        }

        public int ExecuteInsertCommand(string commandText)
        {
            int affectedRows = ExecuteCommand(commandText);

            // An insert must affect exactly one row; any other count throws before the identity is
            // read.
            if (affectedRows != 1)
                throw new Exception("ExecuteInsertCommand ret = " + affectedRows);

            decimal idKey;

            lock (_connection)
            {
                try
                {
                    // @@IDENTITY is read as a decimal. If the query fails or the value is not a
                    // decimal, 0 is returned instead.
                    using (var cmdForScalar = new SqlCeCommand("SELECT @@IDENTITY;", _connection))
                        idKey = (decimal) cmdForScalar.ExecuteScalar();                    
                }
                catch (Exception)
                {
                    return 0;
                }
            }
            return decimal.ToInt32(idKey);           
        }

        /// <summary>
        /// Only drops the cache. The next GetEnumerator or GetDataTable call reloads the table,
        /// while enumerators made earlier keep the old table.
        /// </summary>
        public void Refill()
        {
            lock (_connection)
            {
                _dataTable = null;
            }
        }
        
        private void LazyFill()
        {
            // With no connection, an error is logged and _dataTable is left as it was.
            if (_connection == null)
            {
                ErrorHandler.ErrorMessage("Error connection is null can not access DB");
                return;
            }

            lock (_connection)
            {
                // The check sits inside the lock so that two threads do not both load the table.
                if (_dataTable != null) return;
                try
                {
                    _dataTable = new DataTable();
                    string commandText = SELECT + ALL + FROM + TableName + ";";

                    using (SqlCeCommand selectCommand = new SqlCeCommand(commandText, _connection))
                    {
                    SqlCeDataAdapter da = new SqlCeDataAdapter(selectCommand);
                    da.Fill(_dataTable);
                    da.Dispose();
                    }
                }
                catch (Exception)
                {
                    // A failed fill resets the cache, so a partly filled table is never kept and
                    // the next call tries again.
                    _dataTable = null;
                    throw;
                }
            }
        }

        public class Enumerator : IEnumerator<T>
        {
            private readonly IEnumerator _local;

            public Enumerator(DataTable table)
            {
                _local = table.Rows.GetEnumerator();

                if (_local == null)
                {
                    ErrorHandler.DebugRareMessage("#########  NOT SUPPOSE TO HAPPEN Get Enumerator return NULL ");
                }
            }

            /// <summary>
            /// Builds a new T on every read, so reading Current twice gives two separate objects.
            /// Each cell is turned into a string first, and DBNull becomes an empty string.
            /// Example: cells 5, 2 and "x" reach ParseData as "5", "2" and "x".
            /// </summary>
            public T Current
            {
                get
                {
                    var row = (DataRow)_local.Current;

                    T obj = new T();

                    var dataRow = row.ItemArray;
                    var dataRow1 = dataRow.Select(@field => @field.ToString()).ToArray();

                    obj.ParseData(dataRow1);
                    return obj;                    
                }
            }               

            object IEnumerator.Current => Current;

            public void Dispose()
            {                
            }

            public bool MoveNext()
            {
                return _local.MoveNext();
            }

            public void Reset()
            {
                _local.Reset();
            }         
        }

        public IEnumerator<T> GetEnumerator()
        {           
            LazyFill();
            return new Enumerator(_dataTable);
        }       

        /// <summary>
        /// Returns the cached table itself, not a copy, so changes made to it are seen by later
        /// enumerations until Refill.
        /// </summary>
        public DataTable GetDataTable()
        {
            LazyFill();
            return _dataTable;
        }
    }
}
