using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Linq;
using System.Linq.Expressions;
using System.Reflection;

namespace LorviNor.Helpers.Reflactions
{
    public static class clsHelper_Reflection
    {
        /// <summary>
        /// Load type from a file.
        /// </summary>
        /// <param name="assemblyName"></param>
        /// <param name="prmTypeName">Include Namespace, example: "LorviNor.Entities.Security.clsUser"</param>
        /// <returns></returns>
        public static Type GetTypeFromAssemblyFile(string assemblyName, string prmTypeName)
        {
            AssemblyLoader lAssemblyLoader = new AssemblyLoader();

            return lAssemblyLoader.GetTypeFromAssembly(assemblyName, prmTypeName);
        }
        /// <summary>
        /// Load assembly from a file
        /// </summary>
        /// <param name="assemblyName"></param>
        /// <returns></returns>
        public static Assembly LoadAssembly(string assemblyName)
        {
            AssemblyLoader lAssemblyLoader = new AssemblyLoader();

            return lAssemblyLoader.LoadAssembly(assemblyName);
        }
        /// <summary>
        /// Get the constructor of the Type, according to the arguments types
        /// </summary>
        /// <param name="prmTypeToCheck"></param>
        /// <param name="prmArgumentsTypes"></param>
        /// <returns></returns>
        public static ConstructorInfo CheckConstructorThrow(Type prmTypeToCheck, Type[] prmArgumentsTypes)
        {
            ConstructorInfo lConstructorInfo = null;
            if (!CheckConstructor(prmTypeToCheck, prmArgumentsTypes, out lConstructorInfo))
            {
                string lMsg = ""; 
                lMsg += string.Format("prmTypeToCheck: {0} {1}", prmTypeToCheck, Environment.NewLine);
                lMsg += string.Format("prmArgumentsTypes: {0} {1}", prmArgumentsTypes, Environment.NewLine);

                throw new Exception(lMsg);
            }

            return lConstructorInfo;
        }
        /// <summary>
        /// check if Type has a constructor, according to the arguments types
        /// </summary>
        /// <param name="prmTypeToCheck"></param>
        /// <param name="prmArgumentsTypes"></param>
        /// <returns></returns>
        public static bool CheckConstructor(Type prmTypeToCheck, Type[] prmArgumentsTypes)
        {
            ConstructorInfo outConstructorInfo = null;
            return CheckConstructor(prmTypeToCheck, prmArgumentsTypes, out outConstructorInfo);
        }
        /// <summary>
        /// check if Type has a constructor, according to the arguments types
        /// </summary>
        /// <param name="prmTypeToCheck"></param>
        /// <param name="prmArgumentsTypes"></param>
        /// <returns></returns>
        public static bool CheckConstructor(Type prmTypeToCheck, Type[] prmArgumentsTypes, out ConstructorInfo outConstructorInfo)
        {
            outConstructorInfo = prmTypeToCheck.GetConstructor(prmArgumentsTypes);

            return outConstructorInfo != null;
        }
        /// <summary>
        /// Check if the method have custom attribute
        /// </summary>
        /// <typeparam name="TAttribute"></typeparam>
        /// <param name="prmMethodInfo"></param>
        /// <returns></returns>
        public static bool IsMethodContainAttribute<TAttribute>(this MethodInfo prmMethodInfo) where TAttribute : Attribute
        {
            TAttribute outAttribute;

            return IsMethodContainAttribute(prmMethodInfo, out outAttribute);
        }
        /// <summary>
        /// Check if the method have custom attribute
        /// </summary>
        /// <typeparam name="TAttribute"></typeparam>
        /// <param name="prmMethodInfo"></param>
        /// <param name="outAttribute"></param>
        /// <returns></returns>
        public static bool IsMethodContainAttribute<TAttribute>(this MethodInfo prmMethodInfo, out TAttribute outAttribute) where TAttribute : Attribute
        {
            object[] attribs = prmMethodInfo.GetCustomAttributes(typeof(TAttribute), true);

            if (attribs.Count() > 0)
            {
                outAttribute = attribs[0] as TAttribute;
                return true;
            }

            outAttribute = default(TAttribute);
            return false;
        }
        /// <summary>
        /// Check if the property have custom attribute
        /// </summary>
        /// <typeparam name="TAttribute"></typeparam>
        /// <param name="prmPropertyInfo"></param>
        /// <returns></returns>
        public static bool IsPropertyContainAttribute<TAttribute>(this PropertyInfo prmPropertyInfo) where TAttribute : Attribute
        {
            TAttribute outAttribute;

            return IsPropertyContainAttribute(prmPropertyInfo, out outAttribute);
        }
        /// <summary>
        /// Check if the property have custom attribute
        /// </summary>
        /// <typeparam name="TAttribute"></typeparam>
        /// <param name="prmPropertyInfo"></param>
        /// <param name="outAttribute"></param>
        /// <returns></returns>
        public static bool IsPropertyContainAttribute<TAttribute>(this PropertyInfo prmPropertyInfo, out TAttribute outAttribute) where TAttribute : Attribute
        {
            object[] attribs = prmPropertyInfo.GetCustomAttributes(typeof(TAttribute), true);

            if (attribs.Count() > 0)
            {
                outAttribute = attribs[0] as TAttribute;
                return true;
            }

            outAttribute = default(TAttribute);
            return false;
        }



        /// <summary>
        /// CHECK if Type Is a typer of a another type, or inherite from that type
        /// </summary>
        /// <param name="prmType"></param>
        /// <param name="prmTypeNameStartWith"></param>
        /// <returns></returns>
        public static bool IsTypeIsTypeOrBaseTypeOfNameStartWith(Type prmType, string prmTypeNameStartWith)
        {
            if (prmType.Name.StartsWith("Object"))
            {
                return false;
            }
            else if (prmType.Name.StartsWith(prmTypeNameStartWith))
            {
                return true;
            }
            else
            {
                return (prmType.BaseType != null) && IsTypeIsTypeOrBaseTypeOfNameStartWith(prmType.BaseType, prmTypeNameStartWith);
            }
        }
        /// <summary>
        /// Return a Enumerable over the property, that have type of list.
        /// </summary>
        /// <param name="prmSourceObject"></param>
        /// <param name="prmPropertyInfo"></param>
        /// <returns></returns>
        public static IEnumerable<object> GetNavigationList(object prmSourceObject, PropertyInfo prmPropertyInfo)
        {
            string outItemTypeName = null;
            return GetNavigationList(prmSourceObject, prmPropertyInfo, out outItemTypeName);
        }
        /// <summary>
        /// Return a Enumerable over the property, that have type of list.
        /// </summary>
        /// <param name="prmSourceObject"></param>
        /// <param name="prmPropertyInfo"></param>
        /// <returns></returns>
        public static List<object> GetNavigationList(object prmSourceObject, PropertyInfo prmPropertyInfo, out string outItemTypeName)
        {
            List<object> lResult = null;

            IEnumerable<object> lNavigationEnumerable = GetEnumerableFromProperty(prmSourceObject, prmPropertyInfo, out outItemTypeName);

            if (lNavigationEnumerable != null)
            {
                lResult = lNavigationEnumerable.ToList();
            }

            return lResult;
        }
        /// <summary>
        /// Return a Enumerable over the property, for example property of type 'List<Object>' --> Return IEnumerable<Object>.
        /// </summary>
        /// <param name="prmSourceObject"></param>
        /// <param name="prmPropertyInfo"></param>
        /// <returns></returns>
        public static IEnumerable<object> GetEnumerableFromProperty(object prmSourceObject, PropertyInfo prmPropertyInfo)
        {
            string outItemTypeName = null;
            return GetEnumerableFromProperty(prmSourceObject, prmPropertyInfo, out outItemTypeName);
        }
        /// <summary>
        /// Return a Enumerable over the property, for example property of type 'List<Object>' --> Return IEnumerable<Object>.
        /// </summary>
        /// <param name="prmSourceObject"></param>
        /// <param name="prmPropertyInfo"></param>
        /// <returns></returns>
        public static IEnumerable<object> GetEnumerableFromProperty(object prmSourceObject, PropertyInfo prmPropertyInfo, out string outItemTypeName)
        {
            IEnumerable<object> lResult = null;

            outItemTypeName = null;

            Type[] lPropertyGenericTypeList = prmPropertyInfo.PropertyType.GetGenericArguments();
            if (lPropertyGenericTypeList.Length > 0)
            {
                Type lPropertyNavigationGenericType = lPropertyGenericTypeList[0];
                outItemTypeName = lPropertyNavigationGenericType.Name;

                object lPropertyValue = prmPropertyInfo.GetValue(prmSourceObject, null);

                if (lPropertyValue != null)
                {
                    lResult = lPropertyValue as IEnumerable<object>;
                }
            }

            return lResult;
        }
        /// <summary>
        /// return the name of the Property, from expression.
        /// Example: p.GetPropertyName(x => x.ExtendedData); 
        /// Return: "ExtendedData"
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <typeparam name="TProp"></typeparam>
        /// <param name="obj"></param>
        /// <param name="expression"></param>
        /// <returns></returns>
        public static string GetPropertyName<T, TProp>(this T obj, Expression<Func<T, TProp>> expression)
        {
            MemberExpression memberExpression = expression.Body as MemberExpression;
            if (memberExpression != null)
                return memberExpression.Member.Name;

            MethodCallExpression methodCallExpression = expression.Body as MethodCallExpression;
            if (methodCallExpression != null)
                return methodCallExpression.Method.Name;

            throw new ArgumentException("'expression' should be a member expression or a method call expression.", "expression");
        }
        /// <summary>
        /// return the name of the Property, from expression.
        /// Example: p.GetPropertyName(() => p.ExtendedData); 
        /// Return: "ExtendedData"
        /// </summary>
        /// <typeparam name="TProp"></typeparam>
        /// <param name="expression"></param>
        /// <returns></returns>
        public static string GetPropertyName<TProp>(Expression<Func<TProp>> expression)
        {
            MemberExpression lLambdaBodyMemberExp = expression.Body as MemberExpression;
            if (lLambdaBodyMemberExp != null)
                return lLambdaBodyMemberExp.Member.Name;

            MethodCallExpression lambdaMethodCallBody = expression.Body as MethodCallExpression;
            if (lambdaMethodCallBody != null)
                return lambdaMethodCallBody.Method.Name;

            throw new ArgumentException("'expression' should be a member expression or a method call expression.", "expression");
        }

        /// <summary>
        /// Convert IList of any object to DataTable.
        /// Should use it ViewModel
        /// </summary>
        /// <typeparam name="T"></typeparam>
        /// <param name="list"></param>
        /// <returns></returns>
        public static DataTable ConvertTo<T>(IList<T> list)
        {
            DataTable table = null;
            if (list != null)
            {
                T firstOrDefault = list.FirstOrDefault();
                table = CreateTable<T>(firstOrDefault);

                Type entityType = typeof(T);
                PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(entityType);

                foreach (T item in list)
                {
                    DataRow row = table.NewRow();

                    foreach (PropertyDescriptor prop in properties)
                    {
                        if (prop.Name == "DicExtFieldNames")
                        {
                            if (item != null)
                            {
                                var dicExtFieldNamesValue = prop.GetValue(item);

                                if (dicExtFieldNamesValue != null)
                                {
                                    var dicExtFieldNames = dicExtFieldNamesValue as Dictionary<string, string>;

                                    foreach (string extPropName in dicExtFieldNames.Keys)
                                    {
                                        string columnName = "DicExtFieldNames." + extPropName;
                                        if (!table.Columns.Contains(columnName))
                                        {
                                            table.Columns.Add(columnName, typeof(string));
                                        }
                                        row[columnName] = dicExtFieldNames[extPropName];
                                    }
                                }
                            }
                        }
                        else
                        {
                            row[prop.Name] = prop.GetValue(item) ?? DBNull.Value;
                        }
                    }

                    table.Rows.Add(row);
                }
            }

            return table;
        }
        public static DataTable CreateTable<T>(T prmItem)
        {
            Type entityType = typeof(T);
            DataTable table = new DataTable(entityType.Name);
            PropertyDescriptorCollection properties = TypeDescriptor.GetProperties(entityType);

            foreach (PropertyDescriptor prop in properties)
            {
                if (prop.Name == "DicExtFieldNames")
                {
                    if (prmItem != null)
                    {
                        var dicExtFieldNamesValue = prop.GetValue(prmItem);

                        if (dicExtFieldNamesValue != null)
                        {
                            var dicExtFieldNames = dicExtFieldNamesValue as Dictionary<string, string>;

                            foreach (string extPropName in dicExtFieldNames.Keys)
                            {
                                string columnName = "DicExtFieldNames." + extPropName;
                                table.Columns.Add(columnName, typeof(string));
                            }
                        }
                    }
                }
                else
                {
                    table.Columns.Add(prop.Name, Nullable.GetUnderlyingType(prop.PropertyType) ?? prop.PropertyType);
                }
            }

            return table;
        }

        /// <summary>
        /// Copy value that exists in TWO properties, meaning the same name with the same type.
        /// not dependent on a specific type of object
        /// </summary>
        /// <param name="prmTarget"></param>
        /// <param name="prmSource"></param>
        /// <returns></returns>
        public static object CopyProperties(object prmTarget, object prmSource)
        {
            // Iterate the Properties of the destination instance and  
            // populate them from their source counterparts  
            var lTargetProperties = TypeDescriptor.GetProperties(prmTarget.GetType()).Cast<PropertyDescriptor>();
            var lSourceProperties = TypeDescriptor.GetProperties(prmSource.GetType()).Cast<PropertyDescriptor>();
            foreach (PropertyDescriptor trgProperty in lTargetProperties)
            {
                PropertyDescriptor property = trgProperty;
                PropertyDescriptor srcProp = lSourceProperties.FirstOrDefault(prop => prop.Name == property.Name);
                if (srcProp != null)
                {
                    object srcVal = null;

                    if (srcProp.PropertyType == trgProperty.PropertyType)
                    {
                        srcVal = srcProp.GetValue(prmSource);
                        trgProperty.SetValue(prmTarget, srcVal);
                    }
                }
            }

            return prmTarget;
        }
        /// <summary>
        /// Copy value from DataRow to object properties, that exists in TWO properties, meaning the same name with the same type.
        /// not dependent on a specific type of object
        /// </summary>
        /// <param name="prmDrSource"></param>
        /// <returns></returns>
        public static T CopyPropertiesFromDataRow<T>(DataRow prmDrSource) where T : new()
        {
            T lResult = new T();

            var lTargetProperties = TypeDescriptor.GetProperties(typeof(T)).Cast<PropertyDescriptor>();
            foreach (PropertyDescriptor trgProperty in lTargetProperties)
            {
                PropertyDescriptor property = trgProperty;
                bool lIsExists = prmDrSource.Table.Columns.Contains(property.Name);
                if (lIsExists)
                {
                    object srcVal = null;
                    srcVal = prmDrSource[property.Name];
                    if ((srcVal != null) && (srcVal != DBNull.Value) && property.PropertyType.IsInstanceOfType(srcVal))
                    {
                        property.SetValue(lResult, srcVal);
                    }
                }
            }

            return lResult;
        }

        /// <summary>
        /// Whether the process runs as 64-bit.
        /// </summary>
        public static bool IsWin64(System.Diagnostics.Process prmProcess)
        {
            return Environment.Is64BitProcess;
        }
    }
}
