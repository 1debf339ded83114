/*
 * Converts between an Excel workbook and a folder of JSON text files, one file per worksheet, each
 * holding a clsDataFile whose DataSet carries that sheet's tables. Within a sheet, a table is a
 * row with "Table" in column A and its name in column B, followed by a header row and data rows.
 * ConvertJsonFilesToExcelFile writes the same layout that ConvertExcelFileToJsonFiles parses.
 * Progress text goes out through the two events, synchronously and only when a handler is
 * attached. Both methods do nothing when their input path is missing.
 */
using ClosedXML.Excel;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text.RegularExpressions;

namespace DalraZo.Helpers
{
    public class clsHelperMngStat_Excel
    {
        public delegate void StatusHandler(string status);

        public event StatusHandler OnExcelToJsonStep;

        public event StatusHandler OnJsonToExcelStep;

        /// <summary>
        /// Writes "&lt;sheet name&gt;_Data.txt" into prmOutputPath for each converted sheet,
        /// overwriting any file of that name.
        /// </summary>
        public void ConvertExcelFileToJsonFiles(string prmExcelFilePath, string prmOutputPath)
        {
            //check path
            if (File.Exists(prmExcelFilePath))
            {
                //load excel file
                DataTable dtTamp = null;
                DataSet dsTamp = null;
                DataTable dtCurrentTableRef = null;
                DataRow drNewRow = null;
                // Reset for each table; holds the sheet column numbers of that table's non-empty
                // header cells.
                List<int> lstValidColInMaxRange = new List<int>();
                string strRowType = null;
                string strRowTypeObject = null;
                bool isNullRow = false;
                string strJSon = null;
                // Advances only when a sheet is converted, so when sheets are skipped the reported
                // number can stay below the workbook total.
                int numWorkSheet = 0;

                XLWorkbook workBook = new XLWorkbook(prmExcelFilePath);
                try
                {
                if (workBook.Worksheets.Count > 0)
                {
                    numWorkSheet = 1;
                    int lastRowUsed = 0;
                    int lastColUsed = 0;

                    foreach (IXLWorksheet worksheet in workBook.Worksheets)
                    {
                        // A fresh DataSet for each sheet, so each output file holds only that
                        // sheet's tables.
                        dsTamp = new DataSet();
                        IXLRow lastRow = worksheet.LastRowUsed();
                        IXLColumn lastCol = worksheet.LastColumnUsed();
                        lastRowUsed = lastRow != null ? lastRow.RowNumber() : 0;
                        lastColUsed = lastCol != null ? lastCol.ColumnNumber() : 0;
                        dtTamp = new DataTable();

                        // A sheet needs more than one used row and more than one used column; a
                        // sheet with a single used column or a single row produces no output file.
                        if (lastRowUsed > 1 && lastColUsed > 1)
                        {

                            SendExcelToJsonStatus(string.Format("staring to converert work sheet {0} of {1}", numWorkSheet, workBook.Worksheets.Count));

                            for (int r = 1; r <= lastRowUsed; r++)
                            {
                                // Cell values are read through ToString, so numbers and dates
                                // reach the DataTable as their text forms.
                                strRowType = worksheet.Cell(r, 1).Value.ToString();
                                strRowTypeObject = worksheet.Cell(r, 2).Value.ToString();

                                //create new table
                                if (strRowType == "Table" && DalraZo.Helpers.clsHelperMngStat_Convert.ChkNullStr(strRowTypeObject) != string.Empty)
                                {
                                    lstValidColInMaxRange = new List<int>();
                                    dtCurrentTableRef = new DataTable(strRowTypeObject);
                                    // Tables.Add throws DuplicateNameException if a sheet repeats
                                    // a table name, and Columns.Add below does the same for
                                    // repeated header text.
                                    dsTamp.Tables.Add(dtCurrentTableRef);
                                    //* skip one row
                                    r++;
                                    // Advancing r makes the next row the header, and the loop's
                                    // own r++ then moves to the first data row. A marker on the
                                    // last used row reads an empty header and yields a table with
                                    // no columns.
                                    for (int c = 1; c <= lastColUsed; c++)
                                    {
                                        if (clsHelperMngStat_Convert.ChkNullStr(worksheet.Cell(r, c).Value) != string.Empty)
                                        {
                                            lstValidColInMaxRange.Add(c);
                                            dtCurrentTableRef.Columns.Add(worksheet.Cell(r, c).Value.ToString());
                                        }
                                    }
                                }
                                //new table - foreach row fill data
                                else
                                {
                                    // Until a marker has been seen there is no current table, and
                                    // rows are dropped.
                                    if (dtCurrentTableRef != null)
                                    {
                                        isNullRow = true;
                                        drNewRow = dtCurrentTableRef.NewRow();
                                        for (int c = 0; c < dtCurrentTableRef.Columns.Count; c++)
                                        {
                                            // Table column c reads sheet column
                                            // lstValidColInMaxRange[c]. For example, header cells
                                            // filled only in columns 2 and 4 give the list [2, 4],
                                            // so gaps in the header are skipped.
                                            drNewRow[c] = worksheet.Cell(r, lstValidColInMaxRange[c]).Value.ToString();
                                            if (isNullRow && clsHelperMngStat_Convert.ChkNullStr(drNewRow[c]) != string.Empty)
                                            {
                                                isNullRow = false;
                                            }
                                        }
                                        // A row whose mapped cells are all empty is not added,
                                        // such as the two spacer rows the JSON-to-Excel writer
                                        // leaves between tables.
                                        if (!isNullRow)
                                        {
                                            dtCurrentTableRef.Rows.Add(drNewRow);
                                        }
                                    }
                                }
                            }

                            // HouseNumber, MenuID and RequestID are fixed constants in every file;
                            // only dsData changes from sheet to sheet.
                            strJSon = JsonConvert.SerializeObject(
                                new clsDataFile()
                                {
                                    HouseNumber = 1,
                                    MenuID = 6,
                                    RequestID = "dcccdef6-f482-433e-b18c-1e3934ea644a",
                                    dsData = dsTamp
                                });

                            File.WriteAllText(Path.Combine(prmOutputPath, string.Format("{0}_Data.txt", worksheet.Name)), strJSon);

                            SendExcelToJsonStatus(string.Format("done converting work sheet {0} of {1}", numWorkSheet, workBook.Worksheets.Count));

                            numWorkSheet++;
                        }
                    }
                }

                }
                finally
                {
                    // Disposing in finally releases the workbook even when a duplicate name or a
                    // file error throws partway through.
                    workBook.Dispose();
                }
            }
        }

        /// <summary>
        /// Builds one worksheet per *.txt file, in the order Directory.GetFiles returns them. The
        /// workbook is saved only after every file converts, so an exception partway through leaves
        /// the target file untouched.
        /// </summary>
        public void ConvertJsonFilesToExcelFile(string prmJsonSourceDirectory, string prmTargetExcelFile)
        {
            if (Directory.Exists(prmJsonSourceDirectory))
            {
                string templatePath = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "template.xlsx");
                string[] files = Directory.GetFiles(prmJsonSourceDirectory, "*.txt");
                if (files.Length > 0)
                {

                    // Strips a trailing "_Data.txt" case-insensitively to get the sheet name, so
                    // "Prices_Data.txt" becomes sheet "Prices"; other .txt names keep their full
                    // file name.
                    Regex regex = new Regex("(_Data.txt)$", RegexOptions.IgnoreCase);
                    string strWsName = null;

                    DataSet ds = null;
                    string strJsonFileContent = null;
                    int numCurrentFile = 1;

                    XLWorkbook workBook = new XLWorkbook();
                    try
                    {
                    foreach (string strFilePath in files)
                    {
                        SendJsonToExcelStatus(string.Format("staring to convert file {0} of {1}", numCurrentFile, files.Length));

                        strWsName = regex.Replace(Path.GetFileName(strFilePath), string.Empty);
                        strJsonFileContent = File.ReadAllText(strFilePath);
                        // Only dsData is used; the envelope's other fields are ignored.
                        ds = JsonConvert.DeserializeObject<clsDataFile>(strJsonFileContent).dsData;

                        IXLWorksheet workSheet = workBook.Worksheets.Add(strWsName);

                        int row = 1;
                        foreach (DataTable dt in ds.Tables)
                        {
                            workSheet.Cell(row, 1).Value = "Table";
                            workSheet.Cell(row, 2).Value = dt.TableName;
                            row++;

                            for (int i = 0; i < dt.Columns.Count; i++)
                            {
                                // The header row holds the column names, which the reader turns
                                // back into DataTable columns.
                                workSheet.Cell(row, i + 1).Value = clsHelperMngStat_Convert.ChkNullStr(dt.Columns[i].ColumnName);
                            }
                            row++;

                            foreach (DataRow dr in dt.Rows)
                            {
                                for (int i = 0; i < dt.Columns.Count; i++)
                                {
                                    // Values are placed by position through ItemArray, in the same
                                    // order as the header written above.
                                    workSheet.Cell(row, i + 1).Value = clsHelperMngStat_Convert.ChkNullStr(dr.ItemArray[i]);
                                }
                                row++;
                            }
                            // Leaves two empty rows after each table. A table starting at row 1
                            // with 3 data rows uses rows 1 to 5, row becomes 6, and the next
                            // "Table" marker lands on row 8.
                            row = row + 2;
                        }

                        SendJsonToExcelStatus(string.Format("done converting file {0} of {1}", numCurrentFile, files.Length));

                        numCurrentFile++;
                    }

                    if (File.Exists(prmTargetExcelFile))
                    {
                        // The existing target is deleted before SaveAs, so the new workbook
                        // replaces it rather than being merged into it.
                        File.Delete(prmTargetExcelFile);
                    }

                    workBook.SaveAs(prmTargetExcelFile);
                    }
                    finally
                    {
                        workBook.Dispose();
                    }
                }
            }
        }

        private void SendExcelToJsonStatus(string status)
        {
            // Invokes the handler only when one is attached, because raising a null event would
            // throw NullReferenceException.
            if (OnExcelToJsonStep != null)
                OnExcelToJsonStep(status);
        }

        private void SendJsonToExcelStatus(string status)
        {
            if (OnJsonToExcelStep != null)
                OnJsonToExcelStep(status);
        }
    }
}
