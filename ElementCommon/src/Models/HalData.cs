/*
 * Models the rows of a controller's XML response. HalDataItem turns one Property element into a
 * name, a raw value and a display value, converting date and time values to text by unit type and
 * table and splitting the value on commas. HalResponseTable reads the query type and the
 * "house.room" ID, then collects the property rows of each nested entity; DumpedHalResponse adds
 * the gateway result taken from the root's Result attribute. HalTable holds the same rows as a
 * named list, converts to and from a response table implicitly, and clones with new item objects.
 */
using Base.Extensions;
using Element.Common.Extensions;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Element.Common.Models
{
    public class HalDataItem
    {
        public int Id { get; set; }
        public string ParentTable { get; set; }
        public string Name { get; set; }
        public string RawValue { get; set; }
        public string Value { get; set; }
        public string[] Values { get; set; }
        public string UnitType { get; set; }
        public int? Size { get; set; }
        public int Position { get; set; }

        public HalDataItem()
        {
            // -1 marks an item without an entity id; the response tables set Id after
            // construction.
            this.Id = -1;
        }

        public HalDataItem(XElement xml, string tableName) : this()
        {
            // Any failure while reading or converting is logged as a warning, and the item keeps
            // whatever was set before the failure, so the constructor still returns.
            try
            {
                this.ParentTable = tableName;
                this.Name = xml.Attribute("name")?.Value;
                this.Value = xml.Attribute("value")?.Value;
                // RawValue keeps the unconverted attribute text, while Value may be replaced by
                // the date or time conversion below.
                this.RawValue = xml.Attribute("value")?.Value;
                this.UnitType = xml.Attribute("UnitType")?.Value;
                this.Size = xml.Attribute("size").ToNullableInt();

                switch (this.UnitType)
                {
                    case "UT_Date":
                        // The table name is compared in lower case, so "Dashboard" matches too;
                        // dashboard dates take the DOS conversion formatted dd-MM-yyyy, and every
                        // other table, or a null table name, takes the number conversion.
                        switch (this.ParentTable?.ToLower())
                        {
                            case "dashboard":
                                this.Value = Value.DosToDate().ToString("dd-MM-yyyy");
                            break;

                            default:
                                this.Value = Value.FromNumberToDate2000();
                            break;
                        }
                        break;

                    case "UT_Time":
                        switch (this.ParentTable?.ToLower())
                        {
                            case "dashboard":
                                this.Value = Value.FromDosTimeFormatToTime();
                                break;

                            default:
                                this.Value = Value.FromNumToTime();
                                break;
                        }
                        break;
                }

            // Values is null when Value is null; it is also computed in the catch block, so it
            // follows whatever Value holds at that point.
            this.Values = this.Value?.TrySplit(',');
            }
            catch (Exception ex)
            {
                System.Diagnostics.Trace.TraceWarning("HalDataItem '{0}' in '{1}' could not be converted: {2}", this.Name, tableName, ex.Message);
                this.Values = this.Value?.TrySplit(',');
            }
        }

        public override string ToString()
        {
            return string.Format("name: {0} value: {1}  Id: {2}", Name, Value, Id);
        }

        /// <summary>
        /// Used by HalTable.Clone; it leaves ParentTable and RawValue unset.
        /// </summary>
        public HalDataItem(int id, string name, string value, string[] values, string unitType, int? size, int position)
        {
            this.Id = id;
            this.Name = name;
            this.Value = value;
            this.Values = values;
            this.UnitType = unitType;
            this.Size = size;
            this.Position = position;
        }
    }

    public class HalResponseTable
    {
        public string Name { get; set; }
        public int HouseNumber { get; set; }
        public int RoomNumber { get; set; }
        public string QueryType { get; set; }
        public List<HalDataItem> Rows { get; } = new List<HalDataItem>();

        public HalResponseTable() { }

        /// <summary>The rows as the text of a set command ("{table}_{rows}").</summary>
        public override string ToString() =>
            new XElement("Rows", Rows.Select(r => new XElement("Row", new XAttribute("Id", r.Id), new XAttribute("Name", r.Name ?? ""), new XAttribute("Value", r.Value ?? "")))).ToString(SaveOptions.DisableFormatting);

        /// <summary>
        /// The clone gets its own list, but that list holds the same HalDataItem objects, so
        /// changing an item through the clone changes it in the original.
        /// </summary>
        public HalResponseTable Clone()
        {
            var table = new HalResponseTable
            {
                Name = this.Name,
                HouseNumber = this.HouseNumber,
                RoomNumber = this.RoomNumber,
                QueryType = this.QueryType,
            };
            table.Rows.AddRange(this.Rows);
            return table;
        }

        public HalResponseTable(XElement xml)
        {
            var queryNode = xml.DeepElement("Queries/Query");
            this.QueryType = queryNode.Attribute("Type")?.Value;
            var xe = xml.DeepElement("Queries/Query/Entities/Entity");
            var attr = xe.Attribute("ID");
            // For ID "5.3" the house is 5 and the room 3; for "5" the room is 0 and the house 5; a
            // part that is not a number makes int.Parse throw.
            var dotLocation = attr?.Value.IndexOf(".") ?? -1;
            if (attr != null)
            {
                this.RoomNumber = int.Parse(dotLocation< 0? 0.ToString() : attr.Value.Substring(dotLocation + 1));
                this.HouseNumber = dotLocation < 0 ? int.Parse(attr.Value) : int.Parse(attr.Value.Substring(0, dotLocation));
            }
            // A SET response has the property entities one level under the controller entity, and
            // other responses two levels down; in both cases Name ends as the last entity's name,
            // and each row gets its entity's ID, which must parse as an int.
            if (this.QueryType?.ToUpper() == "SET")
            {
                foreach (var halEntity in xe.DeepElements("Entities/Entity"))
                {
                    this.Name = halEntity.Attribute("name")?.Value;
                    var id = halEntity.Attribute("ID")?.Value;
                    var halProperties = halEntity.DeepElements("Properties/Property")
                        .Select(q => new HalDataItem(q, Name) { Id = int.Parse(id) }).ToList();
                    Rows.AddRange(halProperties);
                }
            }
            else
            {
                foreach (var halEntity in xe.DeepElements("Entities/Entity/Entities/Entity"))
                {
                    this.Name = halEntity.Attribute("name")?.Value;
                    var id = halEntity.Attribute("ID")?.Value;
                    var halProperties = halEntity.DeepElements("Properties/Property")
                          .Select(q => new HalDataItem(q,Name) { Id = int.Parse(id) }).ToList();
                    Rows.AddRange(halProperties);
                }
            }
        }
    }

    public class DumpedHalResponse : HalResponseTable
    {
        private const string GW_RESULT_PREFIXX = "GwResult:";

        public DumpedHalResponse(XElement xml) : base(xml)
        {
            var resultAttr = xml.Attribute("Result")?.Value;
            // the parser writes "GwResult: {result}", with " Unknown" (or the whole exception) after it for some results
            var at = resultAttr?.IndexOf(GW_RESULT_PREFIXX) ?? -1;
            if (resultAttr != null)
                this.GwResult = (at < 0 ? resultAttr : resultAttr.Substring(at + GW_RESULT_PREFIXX.Length)).Trim().Split(' ')[0].ToGwResult();
        }

        public GwResult GwResult { get; }
    }

    public class HalTable : List<HalDataItem>
    {
        public string Name { get; }
        public HalTable(string name) { this.Name = name; }
        public HalTable() { }

        // The same rows as a response table and back.
        public static implicit operator HalTable(HalResponseTable table)
        {
            if (table == null) return null;
            var halTable = new HalTable(table.Name);
            halTable.AddRange(table.Rows);
            return halTable;
        }

        public static implicit operator HalResponseTable(HalTable table)
        {
            if (table == null) return null;
            var response = new HalResponseTable { Name = table.Name };
            response.Rows.AddRange(table);
            return response;
        }

        /// <summary>
        /// Unlike the conversions and HalResponseTable.Clone, this creates new items, though each
        /// one shares its Values array with the original and drops ParentTable and RawValue.
        /// </summary>
        public HalTable Clone()
        {
            var table = new HalTable(this.Name);
            table.AddRange(this.Select(item => new HalDataItem(item.Id, item.Name, item.Value, item.Values, item.UnitType, item.Size, item.Position)));
            return table;
        }
    }
}
