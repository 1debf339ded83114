/*
 * Extension methods that read typed values from XML attributes and add attributes only when a
 * value has text.
 */
using System;
using System.Xml.Linq;

namespace Element.RNBLNext
{
    public static class XmlLinqPathExtension
    {
        public static T GetAttribute<T>(this XElement xml, string name)
        {
            // A nullable target such as int? is unwrapped to int, so enum parsing and ChangeType
            // see the underlying type.
            Type type = Nullable.GetUnderlyingType(typeof(T)) ?? typeof(T);
            XAttribute attr = xml.Attribute(name);
            if (attr == null)
                return default(T);

            if (type.IsEnum)
                return (T)Enum.Parse(type, attr.Value);

            return (T)Convert.ChangeType(attr.Value, type);
        }

        public static void AddAttribute(this XElement xml, string name, object value)
        {
            string s = value?.ToString();

            // A null value, or one whose ToString is empty, adds no attribute.
            if (string.IsNullOrEmpty(s))
                return;

            xml.Add(new XAttribute(name, s));
        }
    }
}
