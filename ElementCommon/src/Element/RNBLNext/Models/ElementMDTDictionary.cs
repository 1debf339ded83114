/*
 * Builds a name-keyed lookup of field descriptions from XML. Each "item" element yields a key
 * string and an ElementMDTField read from its value element. An item is skipped when its key is
 * empty or when reading it throws.
 */
namespace Element.RNBLNext.Models
{
    using System.Collections.Generic;
    using System.Xml.Linq;
    using Base.Extensions;

    public class ElementMDTDictionary : Dictionary<string, ElementMDTField>
    {
        #region Ctor

        public ElementMDTDictionary(XElement xml)
        {
            foreach (XElement line in xml.Elements("item"))
            {
                try
                {
                    ElementMDTField header = new ElementMDTField(line.Element("value")?.Element(nameof(ElementMDTField)));
                    string name = line.Element("key")?.GetElementValue("string");
                    if (name.IsNotEmpty())
                    {
                        // When a key repeats, the first item keeps the name and later ones are
                        // dropped.
                        if (!ContainsKey(name))
                            Add(name, header);
                    }
                }
                catch
                {
                    continue;
                }
            }
        }
        #endregion
    }
}
