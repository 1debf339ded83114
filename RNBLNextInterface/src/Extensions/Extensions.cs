/*
 * Extension methods that move data between the domain models, the interface models and ADO.NET
 * tables. The ToInterface overloads wrap the converters, creating a fresh converter per call or
 * per item. ConvertToDataTable builds a System.Data.DataTable from either a typed list or an
 * RnblDataTable of parameter rows. ToSystemData and ToRnbl copy DataSets and DataTables between
 * Base.DataStructures and System.Data by column position. Null handling differs by overload: some
 * return an empty result for a null source, and others rely on each converter's own null check.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using Element.Common.Models;
using Velvono.Interfaces.Models;
using StructDT = Element.Common.Models.StructDT;

namespace RNBLNext.Interface.Extensions {
    public static class Extensions {
        /// <summary>
        /// Columns come from the properties of the type argument, not from T. A Nullable&lt;X&gt;
        /// property becomes a column of X, because DataColumn does not accept Nullable types. Every
        /// item must expose those same properties, since GetValue reads each item through that
        /// type's descriptors.
        /// </summary>
        public static DataTable ConvertToDataTable<T>(this List<T> data, Type type) {
            // Get sample item properties list and create table columns
            PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(type);
            DataTable table = new DataTable();
            for (int i = 0; i < properties.Count; i++) {
                PropertyDescriptor property = properties[i];
                if (property.PropertyType.IsGenericType && property.PropertyType.GetGenericTypeDefinition() == typeof(Nullable<>))
                    table.Columns.Add(property.Name, property.PropertyType.GetGenericArguments()[0]);
                else
                    table.Columns.Add(property.Name, property.PropertyType);
            }

            // Add data rows into the table
            object[] values = new object[properties.Count];
            // One values array is reused for every row, which works because Rows.Add copies the
            // values into the new row.
            foreach (T item in data) {
                for (int i = 0; i < values.Length; i++) {
                    values[i] = properties[i].GetValue(item);
                }
                table.Rows.Add(values);
            }

            return table;
        }

        /// <summary>
        /// Treats the RnblDataTable as a flat list of parameter rows grouped by Id, producing one
        /// table row per Id in order of first appearance. Columns are named from the first group
        /// only, and later groups' values are placed by position, so every group must list its
        /// parameters in the same order and count. Example: (1,A,x),(1,B,y),(2,A,z),(2,B,w) gives
        /// columns A,B and rows [x,y],[z,w].
        /// </summary>
        public static DataTable ConvertToDataTable(this RnblDataTable data) {
            DataTable table = new DataTable(data.RnblTableName);

            var groups = data.GroupBy(p => p.Id, (key, g) => new {Id = key, Rows = g.ToList()});

            // An empty source yields a named table with no columns or rows.
            if(groups.Any())
                groups.First().Rows.ForEach(row => {
                    table.Columns.Add(row.ParameterKeyName, row.ParameterKeyName.GetType());
                });

            foreach (var group in groups) {
                object[] row = new object[group.Rows.Count];

                for(int i=0;i<group.Rows.Count;i++)
                    row[i] = group.Rows[i].ParameterValue;

                table.Rows.Add(row);
            }


            return table;



        }

        /// <summary>
        /// Keys are kept, and one shared converter handles every layout. A null dictionary yields
        /// an empty one.
        /// </summary>
        public static Dictionary<int, clsControllerLayout> ToInterface(this Dictionary<int, ControllerLayout> dict) {
            if (dict == null)
                return new Dictionary<int, clsControllerLayout>();

            Converters.ControllerLayoutInterfaceConverter converter = new Converters.ControllerLayoutInterfaceConverter();
            return dict.Keys.ToDictionary(key => key, key => converter.Convert(dict[key]));
        }

        public static clsMenuItem ToInterface(this MenuItem menu) => new Converters.MenuItemInterfaceConverter().Convert(menu);

        public static clsHouseStatus ToInterface(this HouseStatus status) => new Converters.HouseStatusInterfaceConverter().Convert(status);
        /// <summary>
        /// Order is kept, and a null element becomes an empty clsSystemNotification through the
        /// converter's check.
        /// </summary>
        public static List<clsSystemNotification>ToInterface(this List<SystemNotification> lsNotification) => lsNotification.Select(item => new Converters.SystemNotificationInterfaceConverter().Convert(item)).ToList();

        public static clsControllerStatus ToInterface(this ControllerStatus status) {
         
            
            return new Converters.ControllerStatusInterfaceConverter().Convert(status);
        }

        public static clsHouseScan ToInterface(this HouseScan houseScan) => new Converters.HouseScanInterfaceConverter().Convert(houseScan);

        /// <summary>
        /// Order is kept, and a null element becomes an empty AlarmData.
        /// </summary>
        public static List<Velvono.Interfaces.Models.AlarmData> ToInterface(this List<Element.Common.Models.AlarmData> alarms) => alarms.Select(alarm => new Converters.AlarmDataConverter().Convert(alarm)).ToList();




        /// <summary>
        /// A null Name falls back to the parameterless DataSet constructor. Each table is converted
        /// by the overload below and added in source order.
        /// </summary>
        private static System.Data.DataSet ToSystemData(this Base.DataStructures.DataSet data) {
            System.Data.DataSet ds = data.Name != null ? new System.Data.DataSet(data.Name) : new System.Data.DataSet();
            ds.Tables.AddRange(data.Select(t => t.ToSystemData()).ToArray());
            return ds;
        }

        /// <summary>
        /// Columns are created with a name only, which gives them the default string type. Cells
        /// are copied by index up to NumColumns, so NumColumns must not exceed the number of
        /// columns.
        /// </summary>
        private static System.Data.DataTable ToSystemData(this Base.DataStructures.DataTable table) {
            System.Data.DataTable dt = new System.Data.DataTable(table.Name);
            dt.Columns.AddRange(table.Columns.Select(c => new System.Data.DataColumn(c)).ToArray());
            foreach(var row in table) {
                System.Data.DataRow dr = dt.NewRow();
                for(int i = 0;i < table.NumColumns;i++) {
                    dr[i] = row[i];
                }
                dt.Rows.Add(dr);
            }
            return dt;
        }

        /// <summary>
        /// Public entry point for the private ToSystemData conversion.
        /// </summary>
        public static System.Data.DataSet ToInterface(this Base.DataStructures.DataSet ds) => ToSystemData(ds);

        /// <summary>
        /// Each house number stays the key, and a null HouseStatus value becomes an empty
        /// clsHouseStatus through the converter.
        /// </summary>
        public static Dictionary<int, clsHouseStatus> ToInterface(this Dictionary<int, HouseStatus> dict) {
            Dictionary<int, clsHouseStatus> res = new Dictionary<int, clsHouseStatus>();
            Converters.HouseStatusInterfaceConverter converter = new Converters.HouseStatusInterfaceConverter();
            foreach(var houseNumber in dict.Keys) {
                clsHouseStatus hs = converter.Convert(dict[houseNumber]);
                res.Add(houseNumber, hs);
            }

            return res;
        }


        /// <summary>
        /// The DataSet's name is kept, and tables are converted in index order by the DataTable
        /// overload.
        /// </summary>
        public static Base.DataStructures.DataSet ToRnbl(this DataSet data) {
            var ds = new Base.DataStructures.DataSet(data.DataSetName);
            for (int i = 0; i < data.Tables.Count; i++) {
                var tbl = data.Tables[i];
                var table = ToRnbl(tbl);
                ds.Add(table);
            }

            return ds;
        }
        /// <summary>
        /// Only column names are passed to AddColumn, and no column types are carried over. Every
        /// cell is copied by index, so column order and row order are kept.
        /// </summary>
        public static Base.DataStructures.DataTable ToRnbl(this DataTable table) {
            var tbl = new Base.DataStructures.DataTable(table.TableName);
            for (int i = 0; i < table.Columns.Count; i++) {
                var column = table.Columns[i];
                tbl.AddColumn(column.ColumnName);
            }
            for (int i = 0; i < table.Rows.Count; i++) {
                var tblRow = tbl.NewRow();
                var sysRow = table.Rows[i];
                for (int j = 0; j < table.Columns.Count; j++) {
                    tblRow[j] = sysRow[j];
                }
                tbl.Rows.Add(tblRow);
            }

            return tbl;
        }

        /// <summary>
        /// A null dictionary yields an empty one through SiteMapInterfaceConverter.
        /// </summary>
        public static Dictionary<int, clsSiteMapItem> ToInterface(this Dictionary<int, SiteMapItem> dictionary) => new Converters.SiteMapInterfaceConverter().Convert(dictionary);
    }
}
