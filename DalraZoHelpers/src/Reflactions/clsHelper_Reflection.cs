// The reflection helpers under the name the DalraZo callers use: the LorviNor.Helpers class of the same name, a static class
// that none can derive from, does the work of the two it hands on to.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;

namespace DalraZo.Helpers.Reflactions
{
    public static class clsHelper_Reflection
    {
        public static DataTable CreateTable<T>(T prmItem)
        {
            return LorviNor.Helpers.Reflactions.clsHelper_Reflection.CreateTable(prmItem);
        }

        public static object CopyProperties(object prmTarget, object prmSource)
        {
            return LorviNor.Helpers.Reflactions.clsHelper_Reflection.CopyProperties(prmTarget, prmSource);
        }

        /// <summary>
        /// A new row of prmTable (made by CreateTable) holding the values of the object's properties of the same names.
        /// </summary>
        public static DataRow CopyPropertiesFromObjectToDataRow(object prmSource, DataTable prmTable)
        {
            DataRow row = prmTable.NewRow();
            foreach (PropertyDescriptor prop in TypeDescriptor.GetProperties(prmSource.GetType()))
            {
                object value = prop.GetValue(prmSource);
                var dicExtFieldNames = value as Dictionary<string, string>;
                if (prop.Name == "DicExtFieldNames" && dicExtFieldNames != null)
                {
                    foreach (var item in dicExtFieldNames)
                    {
                        row["DicExtFieldNames." + item.Key] = item.Value;
                    }
                }
                else if (prmTable.Columns.Contains(prop.Name))
                {
                    row[prop.Name] = value ?? DBNull.Value;
                }
            }
            return row;
        }

        /// <summary>
        /// A deep copy of the object, through its JSON form.
        /// </summary>
        public static T Clone<T>(T prmSource)
        {
            return Newtonsoft.Json.JsonConvert.DeserializeObject<T>(Newtonsoft.Json.JsonConvert.SerializeObject(prmSource));
        }
    }
}
