/*
 * Parses one tab-separated line into the menu id, display text, controller family and version
 * range columns, plus an attribute name and value. The attribute value is parsed into a parameter
 * dictionary, and Element wraps that dictionary with a content type derived from the attribute
 * name.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Element.Common.Extensions;
using Element.Common.Models;

namespace Element.Common.Std.Models
{
    public class MenuPageElementItem
    {
        public int MenuId { get; }

        public string DisplayText { get; }

        public string ControllerFamilyType { get; }

        public string VentilationType { get; }

        public string LevelControl { get; }

        public string FromMajorVer { get; }

        public string ToMajorVer { get; }

        public string FromMinorVer { get; }

        public string ToMinorVer { get; }

        public string FromMemoryVer { get; }

        public string ToMemoryVer { get; }

        public string AttributeName { get; }

        public string AttributeValue { get; }

        public string Comments { get; }

        public PageContentItem Element { get; }

        public MenuPageElementItem(string line)
        {
            // The line needs at least fourteen tab-separated fields; with fewer, the indexer
            // throws ArgumentOutOfRangeException.
            var tokens = line.Split('\t').ToList();
            MenuId = tokens[0].ToInt();
            DisplayText = tokens[1];
            ControllerFamilyType = tokens[2];
            VentilationType = tokens[3];
            LevelControl = tokens[4];
            FromMajorVer = tokens[5];
            ToMajorVer = tokens[6];
            FromMinorVer = tokens[7];
            ToMinorVer = tokens[8];
            FromMemoryVer = tokens[9];
            ToMemoryVer = tokens[10];
            AttributeName = tokens[11];
            AttributeValue = tokens[12];
            Comments = tokens[13];
            // Comma-separated key:value pairs, each split at its first colon only. For example,
            // "w":10 gives the key w and the value 10.
            var attrParams = AttributeValue.Split(',');
            Dictionary<string, object> dict = new Dictionary<string, object>();
            foreach (var param in attrParams)
            {
                var kvp = param.Split(new[] { ':' }, 2);
                if (kvp == null) throw new ArgumentNullException("split");
                // A part without a colon is skipped.
                if (kvp.Length < 2) continue;
                // Quotes are stripped from the key only when it starts with one, and from the
                // value only when it ends with one. Each strip removes every quote in that part.
                if (kvp[0].StartsWith("\""))
                    kvp[0] = kvp[0].Replace("\"", "");
                if (kvp[1].EndsWith("\""))
                    kvp[1] = kvp[1].Replace("\"", "");
                // A repeated key throws ArgumentException.
                dict.Add(kvp[0], kvp[1]);
            }

            // The CSS list starts empty.
            Element = new PageContentItem
            {
                Type = AttributeName.ToContentType(),
                Param = dict,
                lsCss = new List<string>()
            };
        }

        public override string ToString() => $"Menu {MenuId} {DisplayText}";
    }
}
