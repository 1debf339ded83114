/*
 * Builds, per command name, the grid field descriptions parsed from text lines, filled in with
 * unit, type and range values from the matching table metadata. Fields are grouped by CommandName
 * and filled from the metadata rows whose Name equals their FieldName. Each group is then stored
 * under its command name.
 */
namespace Element.Common.Models
{
    using System.Collections.Generic;
    using System.Linq;
    using Element.Common.Extensions;

    public class TableGridsMetaDataDictionary : Dictionary<string, TableGridsMetaData>
    {
        #region Ctor

        public TableGridsMetaDataDictionary()
        { }

        public TableGridsMetaDataDictionary(IEnumerable<string> dataLines, Dictionary<string, TableMetaData> metaData)
        {
            // The first line is skipped as a header, and blank lines are dropped before each
            // remaining line is parsed into a field.
            List<TableGridsMetaDataField> columns = dataLines
                .Skip(1)
                .Where(l => !string.IsNullOrWhiteSpace(l))
                .Select(l => new TableGridsMetaDataField(l))
                .ToList();

            // Groups keep the order in which each command name first appears, and each group lists
            // its fields in input order.
            var items = columns
                .GroupBy(p => p.CommandName, (key, t) => new { TableName = key, Items = t.ToList() })
                .ToList();

            foreach (var item in items)
            {
                TableMetaData meta = metaData.GetOrDefault(item.TableName);
                // When no metadata is found, meta is null and index < null is false. The loop then
                // does not run, and that table's fields keep their parsed values.
                for (int index = 0; index < meta?.Rows.Count; index++)
                {
                    RowMetaData row = meta.Rows[index];
                    List<TableGridsMetaDataField> itemFields = item.Items.Where(x => x.FieldName == row.Name).ToList();
                    if (itemFields.Count == 0)
                        // field not found in mdt file
                        continue;

                    // Several fields may share one name, and each of them gets the row's values.
                    foreach (TableGridsMetaDataField itemField in itemFields)
                    {
                        itemField.UnitType = row.UnitType;
                        itemField.DataType = row.DataType;
                        itemField.MinValue = row.MinValueStr;
                        itemField.MaxValue = row.MaxValueStr;
                        itemField.DefaultValue = row.DefaultValueStr;
                    }
                }
            }

            foreach (var item in items)
            {
                TableGridsMetaData tableGridsMetaData = new TableGridsMetaData { TableName = item.TableName };
                tableGridsMetaData.AddRange(item.Items);
                // Grouping makes each command name appear once, so Add does not meet a duplicate
                // key here.
                Add(tableGridsMetaData.TableName, tableGridsMetaData);
            }
        }
        #endregion
    }
}
