// The project's own Base.DataStructures library (missing from the first commit): a light
// named DataSet/DataTable/DataRow that the engine fills and converts to System.Data.
using System.Collections.Generic;
using System.Linq;

namespace Base.DataStructures
{
    public class DataSet : List<DataTable>
    {
        public DataSet() { }

        public DataSet(string name) { Name = name; }

        public string Name { get; set; }

        /// <summary>The number of values the set holds.</summary>
        public int DataSetSize => this.Sum(t => t.Count * t.NumColumns);

        /// <summary>The set's values as bytes, to compare two reads of a table.</summary>
        public byte[] DataBytesArray => System.Text.Encoding.UTF8.GetBytes(string.Join("\0", this.SelectMany(t => t.SelectMany(r => Enumerable.Range(0, t.NumColumns).Select(i => r[i])))));

        /// <summary>Takes the tables of another set.</summary>
        public void Align(DataSet other)
        {
            Clear();
            Name = other.Name;
            AddRange(other);
        }
    }

    public class DataTable : List<DataRow>
    {
        public DataTable() { }

        public DataTable(string name) { Name = name; }

        public string Name { get; set; }

        public List<string> Columns { get; } = new List<string>();

        public int NumColumns => Columns.Count;

        public DataTable Rows => this;

        public void AddColumn(string name) => Columns.Add(name);

        public DataRow NewRow() => new DataRow(this);

        public DataRow GetNewRow() => NewRow();
    }

    public class DataRow
    {
        private readonly DataTable _Table;
        private readonly List<object> _Values;

        public DataRow(DataTable table)
        {
            _Table = table;
            _Values = Enumerable.Repeat<object>(null, table.NumColumns).ToList();
        }

        public object this[int index]
        {
            get => index < _Values.Count ? _Values[index] : null;
            set
            {
                while (_Values.Count <= index) _Values.Add(null);
                _Values[index] = value;
            }
        }

        private int ColumnIndex(string column)
        {
            int index = _Table.Columns.IndexOf(column);
            if (index < 0) throw new System.ArgumentException($"Column '{column}' does not belong to table {_Table.Name}.");
            return index;
        }

        public object this[string column]
        {
            get => this[ColumnIndex(column)];
            set => this[ColumnIndex(column)] = value;
        }
    }
}
