/*
 * Builds SQL text to insert, delete, update and clear rows of one table of T records, and hands
 * that text to a low-level connector to run. Each statement is built by joining strings from the
 * connector's TableName and UpdatableFields with the record's Get and GetColumns values. Insert,
 * Remove, Update and CleanTable wrap any failure in a new exception that carries the method name
 * and the query text. Reading, refilling, enumeration and DataTable access pass straight through
 * to the same low-level connector.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;

namespace CommunicatorIICommon
{
    /// <summary>
    /// T must be a RESTable&lt;T&gt; with a parameterless constructor, and the class is abstract,
    /// so a subclass fixes the record type.
    /// </summary>
    public abstract class DbConnector<T> : IDbConnector, IEnumerable<T> where T : RESTable<T>, new()
    {
        /// <summary>
        /// Defaults to InfiniteTimeout, which is TimeSpan.MaxValue, and is virtual so derived
        /// connectors can report another limit; nothing in this class reads it.
        /// </summary>
        public virtual TimeSpan TimeOut { get; set; } = InfiniteTimeout;
        /// <summary>
        /// Each keyword constant has spaces around it so joined words never run together, which
        /// yields doubled spaces such as " INSERT  INTO ".
        /// </summary>
        protected const string INTO = " INTO ";
        protected const string INSERT = " INSERT ";
        protected const string VALUES = " VALUES ";
        protected const string DELETE = " DELETE ";
        protected const string FROM = " FROM ";
        protected const string WHERE = " WHERE ";
        protected const string AND = " AND ";
        protected const string OpenBracket = " ( ";
        protected const string CloseBracket = " ) ";
        protected const string DELETEFROM = " DELETE  FROM ";
        protected const string UPDATE = " UPDATE ";
        protected const string SET = " SET ";
        public static readonly TimeSpan InfiniteTimeout = TimeSpan.MaxValue;
        /// <summary>
        /// Set once in the constructor; the table name, field lists, execution and enumeration all
        /// come from it.
        /// </summary>
        protected readonly IDbLowLevelConnector<T> _lowLevelConnector;

        protected string TableName { get { return _lowLevelConnector.TableName; } }

        public DbConnector()
        {
            // Every instance uses the SQL Compact low-level connector for its record type, and no
            // other connector can be passed in.
            _lowLevelConnector = new DbSqlCompactConnector<T>();
        }

        /// <summary>
        /// Prepare string insert Command
        /// </summary>
        /// <param name="record"> Table record </param>
        /// <returns> string </returns>
        public string PrepareInsertCommand(T record)
        {
            // With table T and UpdatableFields A and B whose Get values are 1 and 2, the result is
            // " INSERT  INTO T ( A,B )  VALUES  ( 1,2 ) ;".
            string fieldNames = INSERT + INTO + TableName + OpenBracket;

            foreach (string updatableField in _lowLevelConnector.UpdatableFields)
            {
                // Field names and values are walked in the same UpdatableFields order, so the nth
                // value lines up with the nth column.
                fieldNames += updatableField + ",";
            }

            // Removing last ','
            fieldNames = fieldNames.Substring(0, fieldNames.Length - 1) + CloseBracket;

            string values = VALUES + OpenBracket;

            foreach (string updatableField in _lowLevelConnector.UpdatableFields)
            {
                // Values are added exactly as Get returns them, so any quoting a column type needs
                // must already be in that string.
                values += record.Get(updatableField) + ",";
            }

            // Removing last ','
            values = values.Substring(0, values.Length - 1) + CloseBracket + ";";

            return fieldNames + values;
        }

        /// <summary>
        /// Insert record into Db (Instance type is based on Type class)
        /// </summary>
        /// <param name="record"> Table record </param>
        /// <returns> Affected rows </returns>
        public virtual int Insert(T record)
        {
            string txtSqlQuery = string.Empty;
            try
            {
                // If building the text throws, txtSqlQuery is still empty in the wrapped exception
                // message.
                txtSqlQuery = PrepareInsertCommand(record);
                // The count from ExecuteInsertCommand is returned unchanged to the caller.
                int rowsAffected = _lowLevelConnector.ExecuteInsertCommand(txtSqlQuery);

                ErrorHandler.DebugMessage("ID: " + rowsAffected + " Type: " + record.GetType());
                ErrorHandler.DebugMessage("txtSqlQuery: " + txtSqlQuery);

                return rowsAffected;
            }
            catch (Exception exe)
            {
                // The original exception becomes InnerException, and the outer message holds the
                // method name and the SQL text.
                var currMethod = System.Reflection.MethodInfo.GetCurrentMethod().FullName();
                string queryInfo = currMethod + Environment.NewLine + txtSqlQuery;
                throw new Exception(queryInfo, exe);
            }
        }

        protected string PrepareWhereClause(T record, string connectorWord, IEnumerable<string> columns)
        {
            string whereClause = string.Empty;

            try
            {
                foreach (string column in columns)
                {
                    string fieldValue = record.Get(column);
                    // Columns Id and Name with values 5 and 7 and the connector " AND " give "Id=5
                    // AND Name=7 AND " before trimming.
                    whereClause += column + "=" + fieldValue + connectorWord;
                }
                // Cutting off the connector's length drops the trailing one, leaving "Id=5 AND
                // Name=7". An empty column list makes the length negative, so Substring throws,
                // and that exception goes to ProcessException and is rethrown.
                whereClause = whereClause.Substring(0, whereClause.Length - connectorWord.Length);

                return whereClause;
            }
            catch (Exception exe)
            {
                ErrorHandler.ProcessException(exe);
                throw;
            }
        }

        /// <summary>
        /// Remove record from Table
        /// </summary>
        /// <param name="record"> Table record </param>
        public virtual void Remove(T record)
        {
            string txtSqlQuery = DELETEFROM + TableName + WHERE;

            // Every column from GetColumns must equal the record's value, so the row is matched on
            // its full content, not on a key alone.
            txtSqlQuery += PrepareWhereClause(record, AND, record.GetColumns());
            txtSqlQuery += ";";

            try
            {
                // ExecuteCommand only logs a zero count, so removing a record that is not present
                // does not throw.
                int rowsAffected = ExecuteCommand(txtSqlQuery);

                ErrorHandler.DebugMessage("Rows Affected: " + rowsAffected + " Type: " + record.GetType());
                ErrorHandler.DebugRareMessage("txtSqlQuery: " + txtSqlQuery);
            }
            catch (Exception exe)
            {
                var currMethod = System.Reflection.MethodInfo.GetCurrentMethod().FullName();

                string queryInfo = currMethod + Environment.NewLine + txtSqlQuery;
                throw new Exception(queryInfo, exe);
            }
        }

        /// <summary>
        /// This function removes all rows within a table
        /// </summary>
        public virtual void CleanTable()
        {
            // With no WHERE clause every row is deleted, and on an already empty table the zero
            // count triggers the error log in ExecuteCommand.
            string txtSqlQuery = DELETEFROM + TableName;
            txtSqlQuery += ";";

            try
            {
                int rowsAffected = ExecuteCommand(txtSqlQuery);

                ErrorHandler.DebugMessage("Clean table deleted " + rowsAffected + " rows from Table " + TableName);
            }
            catch (Exception exe)
            {
                var currMethod = System.Reflection.MethodInfo.GetCurrentMethod().FullName();

                string queryInfo = currMethod + Environment.NewLine + txtSqlQuery;
                throw new Exception(queryInfo, exe);
            }
        }

        /// <summary>
        /// Update record into Db
        /// </summary>
        /// <param name="newRecord"> new row </param>
        /// <param name="oldRecord">old row</param>
        public virtual void Update(T newRecord, T oldRecord)
        {
            string txtSqlQuery = UPDATE + TableName + SET;

            // The SET list uses "," as its connector and builds text such as "A=1,B=2" from
            // newRecord's UpdatableFields.
            txtSqlQuery += PrepareWhereClause(newRecord, ",", _lowLevelConnector.UpdatableFields);

            txtSqlQuery += WHERE;

            // The WHERE part reads oldRecord's values but takes its column list from newRecord, so
            // it matches the row on all of its previous values.
            txtSqlQuery += PrepareWhereClause(oldRecord, AND, newRecord.GetColumns());
            txtSqlQuery += ";";

            try
            {
                int rowsAffected = ExecuteCommand(txtSqlQuery);

                ErrorHandler.DebugMessage("Rows Affected: " + rowsAffected + " Type: " + newRecord.GetType());
                ErrorHandler.InfoMessage("txtSqlQuery: " + txtSqlQuery);
            }
            catch (Exception exe)
            {
                var currMethod = System.Reflection.MethodInfo.GetCurrentMethod().FullName();
                string queryInfo = currMethod + Environment.NewLine + txtSqlQuery;
                throw new Exception(queryInfo, exe);
            }
        }

        /// <summary>
        /// Refill the content from the DB
        /// </summary>
        public void Refill()
        {
            // Reloading is delegated to the low-level connector; when that connector is null, an
            // error is logged and nothing is reloaded.
            if (_lowLevelConnector != null)
            {
                _lowLevelConnector.Refill();
            }
            else
            {
                ErrorHandler.ErrorMessage("ERROR ERROR Low level connector is NULL");
            }
        }

        /// <summary>
        /// Execute DB command
        /// </summary>
        /// <param name="command"> Sql query string </param>
        /// <returns> rows affected </returns>
        protected int ExecuteCommand(string command)
        {
            int sqlExecuteResult = _lowLevelConnector.ExecuteCommand(command);

            // A count of zero is logged as an error but still returned, and none of the callers
            // here throw on it.
            if (sqlExecuteResult == 0)
            {
                ErrorHandler.ErrorMessage("#### ERROR execute command " + command);
            }

            return sqlExecuteResult;
        }

        /// <summary>
        /// This operation executes the command through a data reader
        /// </summary>
        /// <param name="command"> Sql query string </param>
        /// <param name="array">Array of empty rows</param>
        protected bool ExecuteCommandDataReader(string command, object[] array)
        {
            bool result;

            try
            {
                // The low-level reader decides the result from the command and array, and its
                // exceptions reach the caller unchanged.
                result = _lowLevelConnector.ExecuteCommandReader(command, array);
            }
            catch (Exception)
            {
                throw;
            }
            return result;
        }

        #region Enumerator

        public IEnumerator<T> GetEnumerator()
        {
            // Enumeration yields whatever the low-level connector enumerates, and the non-generic
            // version below forwards here.
            return _lowLevelConnector.GetEnumerator();
        }
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion Enumerator

        public DataTable GetDataTable()
        {
            // The DataTable comes straight from the low-level connector.
            return _lowLevelConnector.GetDataTable();
        }
    }
}
