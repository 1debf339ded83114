// Stand-in for Microsoft Excel through its interop classes (Microsoft.Office.Interop.Excel: Application, Workbook,
// Worksheet, Range): Excel is a host program that can't be had here. It is compiled into SelleTor beside the
// embedded-interop interfaces (Workbooks, Sheets, _Workbook) that the part holds, and hands the saving on to ClosedXML.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using ClosedXML.Excel;

namespace Microsoft.Office.Interop.Excel
{
    public class Application
    {
        private readonly WorkbookList _workbooks = new WorkbookList();

        public Workbooks Workbooks => _workbooks;

        public void Quit()
        {
            _workbooks.Items.Clear();
        }

        private class WorkbookList : Workbooks
        {
            public readonly List<Workbook> Items = new List<Workbook>();

            public Workbook Add(object Template = null)
            {
                var workbook = new Workbook();
                Items.Add(workbook);
                return workbook;
            }

            public IEnumerator GetEnumerator() => Items.GetEnumerator();
        }
    }

    public class Workbook : _Workbook
    {
        private readonly WorkbookSheets _sheets;

        public Workbook()
        {
            // A new workbook holds Excel's three default sheets.
            _sheets = new WorkbookSheets(this);
            for (int i = 1; i <= 3; i++)
            {
                _sheets.Items.Add(new Worksheet(_sheets) { Name = "Sheet" + i });
            }
        }

        public WorkbookSheets Sheets => _sheets;

        public WorkbookSheets Worksheets => _sheets;

        Sheets _Workbook.Sheets => _sheets;

        Sheets _Workbook.Worksheets => _sheets;

        public void SaveAs(object Filename = null, object FileFormat = null, object Password = null, object WriteResPassword = null,
            object ReadOnlyRecommended = null, object CreateBackup = null, XlSaveAsAccessMode AccessMode = XlSaveAsAccessMode.xlNoChange,
            object ConflictResolution = null, object AddToMru = null, object TextCodepage = null, object TextVisualLayout = null, object Local = null)
        {
            string fileName = Filename.ToString();
            if (!fileName.EndsWith(".xlsx", System.StringComparison.OrdinalIgnoreCase))
            {
                fileName += ".xlsx";
            }

            using (var xlWorkbook = new XLWorkbook())
            {
                foreach (Worksheet sheet in _sheets.Items)
                {
                    var xlSheet = xlWorkbook.Worksheets.Add(sheet.Name);
                    xlSheet.RightToLeft = sheet.DisplayRightToLeft;
                    foreach (var cell in sheet.Values)
                    {
                        xlSheet.Cell(cell.Key.Key, cell.Key.Value).Value = cell.Value?.ToString() ?? string.Empty;
                    }
                }
                if (_sheets.Items.Count == 0)
                {
                    xlWorkbook.Worksheets.Add("Sheet1");
                }
                xlWorkbook.SaveAs(fileName);
            }
        }

        public void Close(object SaveChanges = null, object Filename = null, object RouteWorkbook = null)
        {
            _sheets.Items.Clear();
        }
    }

    public class WorkbookSheets : Sheets
    {
        private readonly Workbook _workbook;
        public readonly List<Worksheet> Items = new List<Worksheet>();

        public WorkbookSheets(Workbook workbook)
        {
            _workbook = workbook;
        }

        // Like Excel, a new sheet goes before the active (first) one and is named after the count of sheets made.
        public Worksheet Add(object Before = null, object After = null, object Count = null, object Type = null)
        {
            _made = System.Math.Max(_made, Items.Count) + 1;
            var sheet = new Worksheet(this) { Name = "Sheet" + _made };
            Items.Insert(0, sheet);
            return sheet;
        }

        object Sheets.Add(object Before, object After, object Count, object Type) => Add(Before, After, Count, Type);

        public object this[object Index] =>
            Index is string name ? Items.First(x => x.Name == name) : (object)Items[System.Convert.ToInt32(Index) - 1];

        public IEnumerator GetEnumerator() => Items.GetEnumerator();

        private int _made;
    }

    public class Worksheet
    {
        private readonly WorkbookSheets _owner;
        internal readonly Dictionary<KeyValuePair<int, int>, object> Values = new Dictionary<KeyValuePair<int, int>, object>();

        public Worksheet(WorkbookSheets owner)
        {
            _owner = owner;
            Cells = new Range(this);
        }

        public string Name { get; set; }

        public bool DisplayRightToLeft { get; set; }

        public Range Cells { get; }

        public void Delete()
        {
            _owner.Items.Remove(this);
        }
    }

    public class Range
    {
        private readonly Worksheet _sheet;

        public Range(Worksheet sheet)
        {
            _sheet = sheet;
        }

        public object this[object RowIndex, object ColumnIndex]
        {
            set => _sheet.Values[new KeyValuePair<int, int>(System.Convert.ToInt32(RowIndex), System.Convert.ToInt32(ColumnIndex))] = value;
        }
    }
}
