/*
 * Builds the XML for a read query to a controller. The query type is GET, but the two
 * virtual-table command names are sent as COMMAND_ACTION. The command name becomes a child entity
 * with ID 0 under a controller entity whose ID is "house.room".
 */
using Element.Common.Extensions;
using System.Xml.Linq;

namespace Element.Common.Models
{
    public class GetRequest : Request
    {
        public override string QueryType => this.CommandName == "VirtualTable" || this.CommandName== "VirtualTableRooms" ? "COMMAND_ACTION" : "GET";

        public override XElement ToXml()
        {
            var result = new XElement("XMLRequest",
                new XAttribute("Status", 0),
                new XElement("Queries",
                    new XElement("Query",
                        new XAttribute("Type", this.QueryType),
                        new XElement("Entities",
                            new XElement("Entity",
                                new XAttribute("ID", $"{HouseNumber}.{RoomNumber}"),
                                new XAttribute("name", "Controller"), new XAttribute("allProperties", "False"),
                                new XElement("Entities", new XElement("Entity", new XAttribute("ID", 0), new XAttribute("name", this.CommandName)))
                                    ))))
                    );

            return result;
        }
    }
}
