/*
 * Builds a new T from a DataRow by matching each property name of T against the row's column names
 * and copying the values across. Properties without a matching column, and cells holding DBNull,
 * keep their default values.
 */
using System;
using System.Linq;
using System.Data;
using System.ComponentModel;

namespace DalraZo.WebAppBL.VelvonoUsers.ManageUsers
{
    public static class clsHelper_Reflection
    {
        public static T CopyPropertiesFromDataRow<T>(DataRow prmDrSource) where T : new()
        {
            T objectObj = new T();

            foreach (PropertyDescriptor prop in TypeDescriptor.GetProperties(typeof(T)).Cast<PropertyDescriptor>())
            {
                PropertyDescriptor propObj = prop;
                // DataColumnCollection.Contains ignores case, so a column named "userid" fills a
                // property named UserID.
                if (prmDrSource.Table.Columns.Contains(propObj.Name))
                {
                    object tmpObj = null;

                    tmpObj = prmDrSource[propObj.Name];
                    
                    // The raw cell value is assigned without conversion; a column type that does
                    // not fit the property makes SetValue throw, which propagates to the caller.
                    if (tmpObj != null && tmpObj != DBNull.Value)
                        prop.SetValue(objectObj, tmpObj);  
                }
            }

            return objectObj;
        }
    }
}
