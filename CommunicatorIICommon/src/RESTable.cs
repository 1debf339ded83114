using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Reflection;
using System.Runtime.Serialization;

namespace CommunicatorIICommon
{
    /// <summary>
    /// Base of the table models: a row's columns are the model's public properties, in the order they are declared
    /// (the order of the table's columns). DbConnector builds its SQL from Get and GetColumns and reads rows with ParseData.
    /// </summary>
    [DataContract]
    public abstract class RESTable<T> where T : RESTable<T>, new()
    {
        /// <summary>
        /// The ID of a row not yet inserted: the database gives the real one.
        /// </summary>
        public const int DummyId = 0;

        private static readonly PropertyInfo[] Columns = typeof(T)
            .GetProperties(BindingFlags.Public | BindingFlags.Instance)
            .Where(property => property.CanRead && property.CanWrite && property.GetIndexParameters().Length == 0)
            .OrderBy(property => property.MetadataToken)
            .ToArray();

        public IEnumerable<string> GetColumns()
        {
            return Columns.Select(property => property.Name);
        }

        /// <summary>
        /// The value of a column written as an SQL literal. A text left unset is written as '', as it is read back
        /// (a stored NULL reads back as ''), so that the WHERE clauses of Remove and Update, built from a row read, match it.
        /// </summary>
        public string Get(string column)
        {
            var property = Columns.FirstOrDefault(one => string.Equals(one.Name, column, StringComparison.OrdinalIgnoreCase));
            if (property == null)
                throw new ArgumentException("No column " + column + " in " + typeof(T).Name, nameof(column));

            var value = property.GetValue(this, null);
            if (value == null) return property.PropertyType == typeof(string) ? "''" : "NULL";
            if (value is bool) return (bool)value ? "1" : "0";
            if (value is DateTime) return Quote(((DateTime)value).ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture));
            if (value is Enum) return Convert.ToInt64(value).ToString(CultureInfo.InvariantCulture);
            if (value is string) return Quote((string)value);
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        private static string Quote(string text)
        {
            return "'" + text.Replace("'", "''") + "'";
        }

        /// <summary>
        /// Fills the properties from a row's values, given as text in column order.
        /// </summary>
        public void ParseData(string[] data)
        {
            for (var i = 0; i < Columns.Length && i < data.Length; i++)
            {
                var property = Columns[i];
                property.SetValue(this, Parse(data[i], property.PropertyType), null);
            }
        }

        private static object Parse(string text, Type type)
        {
            if (type == typeof(string)) return text;
            if (string.IsNullOrEmpty(text)) return type.IsValueType ? Activator.CreateInstance(type) : null;
            if (type == typeof(bool)) return text == "1" || bool.Parse(text == "0" ? "false" : text);
            if (type == typeof(DateTime)) return DateTime.Parse(text, CultureInfo.CurrentCulture);
            if (type.IsEnum) return Enum.Parse(type, text);
            return Convert.ChangeType(text, type, CultureInfo.CurrentCulture);
        }
    }
}
