/*
 * Serializes a table of rows to be written into a SET query. The rows are grouped by entity Id.
 * With more than one group, each group becomes its own Entity element named after the table; with
 * one group, the rows become properties of a single entity named after CommandName with ID 0. Both
 * layouts sit under a controller entity whose ID is "house.room".
 */
using Element.Common.Extensions;
using System.Linq;
using System.Xml.Linq;

namespace Element.Common.Models
{
    public class SetRequest : Request
    {
        public override string QueryType => "SET";

        /// <summary>
        /// Must be set before ToXml is called; a null table makes the GroupBy call there throw.
        /// </summary>
        public HalTable Table { get; set; }
        public override XElement ToXml()
        {
            // Holds the rows grouped per Id in order of first appearance; the query is deferred
            // and runs again each time it is counted or looped over.
            var hasMoreThanASingleEntity = this.Table.GroupBy(p => p.Id, (key, g) => new { Id = key, Rows = g.ToList() });
            var entities = new XElement("Entities");
            var properties = new XElement("Properties");

            // Rows with Ids 1, 1, 2 give two groups and the multi-entity layout; rows that all
            // have Id 0 take the single-entity layout, and an empty table gives an empty
            // Properties element.
            if (hasMoreThanASingleEntity.Count() > 1)
            {
                foreach (var entity in hasMoreThanASingleEntity)
                {
                    var xmlEntity = new XElement("Entity");
                    xmlEntity.Add(new XAttribute("name", this.Table?.Name ?? string.Empty));
                    xmlEntity.Add(new XAttribute("ID", entity?.Id.ToString() ?? string.Empty ));
                    var prop = new XElement("Properties");
                    if (entity != null)
                        foreach (var r in entity.Rows)
                        {
                            var xmlProperty = new XElement("Property");
                            xmlProperty.Add(new XAttribute("name", r?.Name ?? string.Empty));
                            xmlProperty.Add(new XAttribute("value", r?.Value ?? string.Empty));
                            xmlProperty.Add(new XAttribute("UnitType", r?.UnitType ?? string.Empty));
                            // The size attribute is written only when the row has a size.
                            if (r?.Size != null)
                                xmlProperty.Add(new XAttribute("Size", r.Size));
                            prop.Add(xmlProperty);
                        }
                    xmlEntity.Add(prop);
                    entities.Add(xmlEntity);
                }
            }
            else
            {
                foreach (var entity in hasMoreThanASingleEntity)
                {
                    foreach (var r in entity.Rows)
                    {
                        var xmlProperty = new XElement("Property");
                        xmlProperty.Add(new XAttribute("name", r?.Name ?? string.Empty));
                        xmlProperty.Add(new XAttribute("value", r?.Value ?? string.Empty));
                        xmlProperty.Add(new XAttribute("UnitType", r?.UnitType ?? string.Empty));
                        if (r?.Size != null)
                            xmlProperty.Add(new XAttribute("Size", r.Size));
                        properties.Add(xmlProperty);
                    }
                }
            }

         
            // Counting runs the grouping again, so this choice matches the branch taken above.
            return hasMoreThanASingleEntity.Count() > 1? MultiEntityRequest(entities) : SingleEntityRequest(properties);
        }

        /// <summary>
        /// Places the entities directly under the controller entity, the same depth at which
        /// HalResponseTable looks for the rows of a SET response.
        /// </summary>
        private XElement MultiEntityRequest(XElement entities)
        {
                return new XElement("XMLRequest",
                                    new XAttribute("Status", 0),
                                    new XElement("Queries",
                                        new XElement("Query",
                                            new XAttribute("Type", this.QueryType),
                                            new XElement("Entities",
                                                new XElement("Entity",
                                                     new XAttribute("ID", $"{HouseNumber}.{RoomNumber}"),
                                                     new XAttribute("name", "Controller"), new XAttribute("allProperties", "False"),
                                                    entities
                                                    )
                                                )))
                                );
        }

        /// <summary>
        /// Adds one more entity level carrying CommandName with ID 0, as GetRequest does for reads.
        /// </summary>
        private XElement SingleEntityRequest(XElement properties)
        {
            return new XElement("XMLRequest",
                                    new XAttribute("Status", 0),
                                    new XElement("Queries",
                                        new XElement("Query",
                                            new XAttribute("Type", this.QueryType),
                                            new XElement("Entities",
                                                new XElement("Entity",
                                                     new XAttribute("ID", $"{HouseNumber}.{RoomNumber}"),
                                                     new XAttribute("name", "Controller"), new XAttribute("allProperties", "False"),
                                                    new XElement("Entities",
                                                         new XElement("Entity",
                                                         new XAttribute("ID", 0),
                                                        new XAttribute("name", CommandName),  properties)
                                                    )))))
                                    );
        }
    }
}
