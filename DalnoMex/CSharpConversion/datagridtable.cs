/*
 * Wraps a DataTable held by reference, so every row, column and value change made here lands in
 * the caller's table. Writes go through AddData, which logs failures with
 * Utilities.WriteErrorToFile instead of throwing, while some column and row operations swallow
 * errors without logging. The indexers write by row and column index or name, optionally inserting
 * a new row first.
 */
using System;
using System.Data;

namespace DalnoMex
{
    public class datagridTable
    {
        private DataTable dt;
        /// <summary>
        /// Must be called first; every other member uses dt, which is null until then.
        /// </summary>
        public void Initialize(ref DataTable table)
        {
            dt = table;

        }
        /// <summary>
        /// Merge adds table's rows, and any columns it has that dt lacks, to the existing content.
        /// </summary>
        public void Copy(DataTable table)
        {
            dt.Merge(table);
        }
        public void Reset()
        {
            // DataTable.Reset removes the columns as well as the rows, leaving an empty schema.
            dt.Reset();
        }
        public void AddRow()
        {
            DataRow newRow = null;
            try
            {
                newRow = dt.NewRow();
                dt.Rows.Add(newRow);
            }
            catch (Exception e)
            {
                Utilities.WriteErrorToFile("cDataGridTable", "AddRow", e.ToString());
            }
        }
        /// <summary>
        /// Each new row starts with default column values; a failing row is logged by AddRow and
        /// the loop goes on.
        /// </summary>
        public void AddRows(int num_of_rows)
        {
            int i = 0;
            for (i = 0; i < num_of_rows; i++)
            {
                AddRow();
            }

        }
        public void AddColumn(string caption)
        {
            try
            {
                dt.Columns.Add(caption);
            }
            catch (Exception e)
            {
                Utilities.WriteErrorToFile("cDataGridTable", "AddColumn", e.ToString());
            }
        }
        /// <summary>
        /// Columns get names generated by the DataTable (Column1, Column2 and so on); errors are
        /// ignored without logging.
        /// </summary>
        public void AddColumns(int num_of_columns)
        {
            int i = 0;
            try
            {
                for (i = 0; i < num_of_columns; i++)
                {
                    dt.Columns.Add();
                }
            }
            catch (Exception e)
            {
            }

        }
        public void AddData(object data, int row, int column)
        {
            try
            {
                dt.Rows[row][column] = data;
            }
            catch (Exception e)
            {
                Utilities.WriteErrorToFile("cDataGridTable", "AddData", e.ToString());
            }


        }
        public void AddData(object data, int row, string columnname)
        {
            try
            {
                dt.Rows[row][columnname] = data;
            }
            catch (Exception e)
            {
                Utilities.WriteErrorToFile("cDataGridTable", "AddData", e.ToString());
            }


        }
        public void RemoveRow(int rowNumber)
        {
            try
            {
                // DataRow.Delete removes a row added since the last AcceptChanges at once, but
                // only marks other rows Deleted, so those stay in Rows until changes are accepted.
                dt.Rows[rowNumber].Delete();
            }
            catch (Exception e)
            {
            }
        }
        /// <summary>
        /// The setter keeps the same DataTable instance: it clears the rows and merges a copy of
        /// value, so dt's columns stay and any extra columns in value are added.
        /// </summary>
        public DataTable TheDataTable
        {
            set
            {
                dt.Clear();
                dt.Merge(value.Copy());
            }
            get { return dt; }
        }
        public object this[int rownum,
                           int colnum,
                           int InsertPos = -1]
        {
            set
            {
                try
                {
                    // With InsertPos 0 or more, a blank row is inserted at that position and the
                    // value is written there, ignoring rownum; rownum 5 with InsertPos 2 writes
                    // into the new row 2 and shifts the old row 2 down.
                    if (InsertPos >= 0)
                    {
                        DataRow newRow = dt.NewRow();
                        dt.Rows.InsertAt(newRow, InsertPos);
                        AddData(value, InsertPos, colnum);
                    }
                    else
                    {
                        if (dt.Rows[rownum][colnum].GetType().ToString() == "System.DBNull") { AddData(value, rownum, colnum); }
                        else
                        {
                            AddData(value, rownum, colnum);
                        }
                    }

                }
                catch (Exception ex)
                {
                    Utilities.WriteErrorToFile("cDataGridTable", "Item", ex.ToString());
                }

            }

            // Reads are not caught, so a bad row or column index throws to the caller.
            get { return dt.Rows[rownum][colnum]; }
        }
        /// <summary>
        /// Setter-only overload for writes that never insert a row.
        /// </summary>
        public object this[int rownum,
                           int colnum]
        {
            set
            {
                try
                {

                    if (dt.Rows[rownum][colnum].GetType().ToString() == "System.DBNull") { AddData(value, rownum, colnum); }
                    else
                    {
                        AddData(value, rownum, colnum);
                    }

                }
                catch (Exception ex)
                {
                    Utilities.WriteErrorToFile("cDataGridTable", "Item", ex.ToString());
                }

            }
        }
        public object this[int rownum,
                           string colname,
                           int InsertPos = -1]
        {
            set
            {
                try
                {
                    if (InsertPos >= 0)
                    {
                        DataRow newRow = dt.NewRow();
                        dt.Rows.InsertAt(newRow, InsertPos);
                        AddData(value, InsertPos, colname);
                    }
                    else
                    {
                        if (dt.Rows[rownum][colname].GetType().ToString() == "System.DBNull") { AddData(value, rownum, colname); }
                        else
                        {
                            AddData(value, rownum, colname);
                        }
                    }

                }
                catch (Exception ex)
                {
                    Utilities.WriteErrorToFile("cDataGridTable", "Item", ex.ToString());
                }

            }

            get { return dt.Rows[rownum][colname]; }
        }
        public string get_ColumnName(int ColumnIndex)
        {
            return dt.Columns[ColumnIndex].ColumnName;
        }
        public void set_ColumnName(int ColumnIndex, string value)
        {
            dt.Columns[ColumnIndex].ColumnName = value;
        }
        public string get_ColumnName(string NewColumnName)
        {
            return dt.Columns[NewColumnName].ColumnName;
        }
        public void set_ColumnName(string NewColumnName, string value)
        {
            dt.Columns[NewColumnName].ColumnName = value;
        }
        /// <summary>
        /// Unlike the TheDataTable setter, this resets the schema first, so dt ends up with
        /// dtToCopy's columns and rows; it returns false after logging if that fails.
        /// </summary>
        public bool CopyOverRows(DataTable dtToCopy)
        {
            bool retVal = false;
            try
            {
                dt.Reset();
                dt.Merge(dtToCopy);
                retVal = true;
            }
            catch (Exception ex)
            {
                retVal = false;
                Utilities.WriteErrorToFile("cDataGridTable", "CopyOverRows", ex.ToString());
            }
            return retVal;
        }
    }
}
