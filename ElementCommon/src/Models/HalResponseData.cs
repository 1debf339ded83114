/*
 * Reads a controller XML response the same way HalResponseTable does, but takes the whole entity
 * ID as the house number and has no room. Property rows are collected one level down for SET
 * responses and two levels down for the others, and each row is tagged with its entity's ID.
 */
using Base.Extensions;
using System.Collections.Generic;
using System.Linq;
using System.Xml.Linq;

namespace Element.Common.Models
{
    public class HalResponseData
    {
        public string Name { get; set; }
        public int HouseNumber { get; set; }
        public string QueryType { get; set; }
        public List<HalDataItem> Rows { get; } = new List<HalDataItem>();

        public HalResponseData() { }
        /// <summary>
        /// The copy gets a new Rows list that holds the same item objects.
        /// </summary>
        public HalResponseData Clone()
        {
            var table = new HalResponseData
            {
                Name = this.Name,
                HouseNumber = this.HouseNumber,
                QueryType = this.QueryType,
            };
            table.Rows.AddRange(this.Rows);
            return table;
        }

        public HalResponseData(XElement xml)
        {
            var queryNode = xml.DeepElement("Queries/Query");
            this.QueryType = queryNode.Attribute("Type")?.Value;
            var xe = xml.DeepElement("Queries/Query/Entities/Entity");
            // Throws if the ID attribute is missing or is not a plain integer; "5.3", for example,
            // fails here although HalResponseTable accepts it.
            this.HouseNumber = int.Parse(xe.Attribute("ID").Value);
            if (this.QueryType?.ToUpper() == "SET")
            {
                foreach (var halEntity in xe.DeepElements("Entities/Entity"))
                {
                    this.Name = halEntity.Attribute("name")?.Value;
                    var id = halEntity.Attribute("ID")?.Value;
                    var halProperties = halEntity.DeepElements("Properties/Property")
                        .Select(q => new HalDataItem(q,Name) { Id = int.Parse(id) }).ToList();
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
}
