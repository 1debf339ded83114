/*
 * Builds an Excel workbook through Office Interop with one worksheet per exported data set that
 * carries an MDT metadata table, then saves it under the export path and returns the file name.
 * Each sheet takes its name from the metadata's CommandName. Row 1 holds header text from the
 * metadata rows, and from row 2 down the data follows as strings.
 */
using System;
using System.Collections.Generic;
using Excel = Microsoft.Office.Interop.Excel;
using SelleTor.Model;

namespace SelleTor.Exporters
{
    public class ExcelExporter : clsExporter
    {
        public override string Export(ExportParams exportParams)
        {
            Excel.Application xlApp = new Excel.Application();
            Excel.Workbook xlWorkBook = xlApp.Workbooks.Add(Type.Missing);

            foreach (KeyValuePair<int, System.Data.DataSet> dataSet in exportParams.TablesToExport)
            {
                // the main screen's answer and a table the engine could not read carry no metadata: no sheet
                if (!dataSet.Value.Tables.Contains("MDT")) continue;
                Excel.Worksheet daaSheet = xlWorkBook.Sheets.Add();
                daaSheet.DisplayRightToLeft = false;
                // Excel rejects duplicate sheet names, so each exported set needs its own
                // CommandName.
                daaSheet.Name = dataSet.Value.Tables["MDT"].Rows[0]["CommandName"].ToString();

                // Header j comes from MDT row j-1. If the metadata has fewer rows than the data
                // has columns, the lookup throws and the cell is set blank. For example, 3 columns
                // and 2 MDT rows give headers in A1 and B1 and an empty C1.
                for (int j = 1; j < dataSet.Value.Tables[0].Columns.Count + 1; j++)
                {
                    try
                    {
                        object headerValue = dataSet.Value.Tables["MDT"].Rows[j - 1]["HeaderText"];
                        daaSheet.Cells[1, j] = headerValue;
                    }
                    catch
                    {
                        daaSheet.Cells[1, j] = "";
                    }
                }

                for (int i = 0; i < dataSet.Value.Tables[0].Rows.Count; i++)
                {
                    for (int j = 0; j < dataSet.Value.Tables[0].Columns.Count; j++)
                    {
                        // Excel cells are 1-based and row 1 holds headers, so data row 0, column 0
                        // lands in cell (2, 1).
                        daaSheet.Cells[i + 2, j + 1] = dataSet.Value.Tables[0].Rows[i].ItemArray[j].ToString();
                    }
                }
            }
            dynamic k;
            // Each lookup throws if the new workbook has no sheet of that name.
            k = xlWorkBook.Worksheets["Sheet1"];
            k.Delete();
            k = xlWorkBook.Worksheets["Sheet2"];
            k.Delete();
            k = xlWorkBook.Worksheets["Sheet3"];
            k.Delete();

            string file = System.IO.Path.Combine(exportParams.Path, $"H{exportParams.HouseNumber}_{DateTime.Now:yyyyMMdd-HHmmss}");
            xlWorkBook.SaveAs(file);
            xlWorkBook.Close();
            xlApp.Quit();

            // the workbook's name, as Excel completes it, for the upload
            return file + ".xlsx";
        }
    }
}
