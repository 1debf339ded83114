// The project's own Base.Extensions library (missing from the first commit): the XML and string helpers its callers use.
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Base.Extensions
{
    public static class XmlExtensions
    {
        /// <summary>The first element down a '/'-separated path, or null.</summary>
        public static XElement DeepElement(this XElement xml, string path) => xml.DeepElements(path).FirstOrDefault();

        /// <summary>All elements down a '/'-separated path.</summary>
        public static IEnumerable<XElement> DeepElements(this XElement xml, string path)
        {
            IEnumerable<XElement> current = new[] { xml };
            foreach (var name in path.Split('/'))
                current = current.SelectMany(x => x.Elements(name));
            return current;
        }

        /// <summary>The value of a child element, or null when it is missing.</summary>
        public static string GetElementValue(this XElement xml, string name) => xml.Element(name)?.Value;
    }

    public static class StringExtensions
    {
        public static bool IsNotEmpty(this string text) => !string.IsNullOrEmpty(text);
    }
}
