// The ADO wrapper under the name the DalraZo callers use: the LorviNor.Helpers class of the same name does the work.
using System;
using System.Collections.Generic;
using System.Data;

namespace DalraZo.Helpers.Data
{
    public class clsHelperMngIns_AdoDataSet : LorviNor.Helpers.Data.clsHelperMngIns_AdoDataSet
    {
        public clsHelperMngIns_AdoDataSet(string prmConnStr) : base(prmConnStr)
        {
        }

        /// <summary>
        /// The procedure's result sets, one table each. On PostgreSQL a procedure of several result sets is a function that
        /// returns the names of cursors it declared WITH HOLD, in a column named ResultSetCursor: each is read and closed here.
        /// </summary>
        public new DataSet ExecuteSpDataSet(string prmSpName, Dictionary<string, object> prmParams = null)
        {
            var ds = base.ExecuteSpDataSet(prmSpName, prmParams);
            if (ds.Tables.Count == 1 && ds.Tables[0].Columns.Count == 1 && string.Equals(ds.Tables[0].Columns[0].ColumnName, "ResultSetCursor", StringComparison.OrdinalIgnoreCase))
            {
                var dsCursors = new DataSet();
                foreach (DataRow row in ds.Tables[0].Rows)
                {
                    var cursorName = "\"" + row[0].ToString().Replace("\"", "\"\"") + "\"";
                    var dt = FillDataTable("fetch all from " + cursorName);
                    dt.TableName = "Table" + (dsCursors.Tables.Count == 0 ? string.Empty : dsCursors.Tables.Count.ToString());
                    dsCursors.Tables.Add(dt);
                    FillDataTable("close " + cursorName);
                }
                ds = dsCursors;
            }
            return ds;
        }

        /// <summary>The first column of the procedure's first row (the default of T when it returns none).</summary>
        public T ExecuteSpScalar<T>(string prmSpName, Dictionary<string, object> prmParams = null)
        {
            var dt = ExecuteSpDataTable(prmSpName, prmParams);
            if (dt.Rows.Count == 0 || dt.Columns.Count == 0 || dt.Rows[0][0] == DBNull.Value)
            {
                return default(T);
            }
            return (T)Convert.ChangeType(dt.Rows[0][0], typeof(T));
        }
    }
}
