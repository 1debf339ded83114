/*
 * Reshapes an RnblDataTable, whose items carry an Id, a key name and a value, into a DataTable or
 * a flat dashboard list. Items are grouped by Id, one group per row. Dots in key names become
 * "_REMOVE_", which SetRequestAsync turns back into dots.
 */
using System.Collections.Generic;
using System.Data;
using System.Linq;

using Element.Common.Interfaces;
using Element.Common.Models;
using Element.Net.Interfaces;

namespace Element.Net.Services
{

    public static class Extensions
    {

        public static DataTable ConvertToDataTable(this RnblDataTable data)
        {
            var table = new DataTable(data.RnblTableName);

            var rows = data.GroupBy(p => p.Id, (key, g) => new { Id = key, Rows = g.ToList() });

            // Columns come from the first group only, typed as the key name's type (string). Later
            // groups fill them by position, so each group must list its items in the same order
            // and count.
            if (rows.Any())
                rows.First().Rows.ForEach(row => { table.Columns.Add(row.ParameterKeyName.Replace(".", "_REMOVE_"), row.ParameterKeyName.GetType()); });

            foreach (var t in rows)
            {
                object[] items = new object[t.Rows.Count];

                for (int j = 0; j < t.Rows.Count; j++)
                {
                    IRnblDataItem valuePair = t.Rows[j];
                    items[j] = valuePair.ParameterValue;
                }

                table.Rows.Add(items);
            }

            return table;
        }

        public static List<FlatDashBoard> ConvertToFlatDashboard(this RnblDataTable data)
        {
            List<FlatDashBoard> table = new List<FlatDashBoard>();
            var rows = data.GroupBy(p => p.Id, (key, g) => new { Id = key, Rows = g.ToList() });

            // Only the first Id group becomes entries; items with other Ids are not included.
            if (rows.Any())
                rows.First().Rows.ForEach(row =>
                {
                    FlatDashBoard dashBoard = new FlatDashBoard()
                    {
                        FieldName = row.ParameterKeyName.Replace(".", "_REMOVE_"),
                        Value = row.ParameterValue
                    };
                    table.Add(dashBoard);
                });

            return table;
        }

    }
}
