/*
 * Holds a format string for each cell of a grid sized one row and one column larger than a
 * DataTable. Setting a row or column format writes it into every cell of that row or column, and
 * reading one returns the entry in column 0 or row 0.
 */
using System;

namespace DalnoMex
{
    public class datagridFormat
    {
        private string[,] table;
        int rowcount;
        int colcount;
        /// <summary>
        /// Must be called before any setter; a table with 3 rows and 2 columns gives a 4×3 array
        /// with indices 0..3 and 0..2.
        /// </summary>
        public void Initialize(System.Data.DataTable datatable)
        {
            rowcount = datatable.Rows.Count;
            colcount = datatable.Columns.Count;
            table = new string[rowcount + 1, colcount + 1];
        }

        public string get_ColumnFormat(int colnum)
        {
            return table[0, colnum];
        }

        public void set_ColumnFormat(int colnum, string value)
        {
            int i = 0;
            try
            {
                // Errors such as a column outside the array are caught and ignored, and the cells
                // written before the error keep their value.
                for (i = 0; i <= rowcount; i++)
                {
                    table[i, colnum] = value;
                }
            }
            catch (Exception e)
            {
            }

        }

        public string get_RowFormat(int rownum)
        {
            return table[rownum, 0];
        }

        public void set_RowFormat(int rownum, string value)
        {
            int i = 0;
            try
            {
                for (i = 0; i <= colcount; i++)
                {
                    table[rownum, i] = value;
                }
            }
            catch (Exception e)
            {
            }
        }

        public string get_CellFormat(int rownum, int colnum)
        {
            return table[rownum, colnum];
        }

        public void set_CellFormat(int rownum, int colnum, string value)
        {
            table[rownum, colnum] = value;
        }

        public void Reset()
        {
            table = new string[1, 1];
        }
    }
}
