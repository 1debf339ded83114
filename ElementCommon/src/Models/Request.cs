/*
 * Base for controller queries: each subclass supplies the query type and the XML body, while the
 * shared properties carry the command name, house and room that both request kinds write into
 * their XML.
 */
using Element.Common.Extensions;
using System.Xml.Linq;

namespace Element.Common.Models
{
    public abstract class Request
    {
        public abstract string QueryType { get; }

        public abstract XElement ToXml();

        public bool IsChached { get; set; }

        public string RequestID { get; set; }

        public string TokenID { get; set; }

        public string CommandName { get; set; }

        public int HouseNumber { get; set; }

        public int RoomNumber { get; set; }

        public Timestamp TimeStamp { get; set; }

        public override string ToString() => $"CommandName: { this.CommandName } IsChached: { this.IsChached} ";
    }
}
