// The request that MultiPortAPI.CreateRequestFile writes for an XML query (GET, SET or
// COMMAND_ACTION), in the global GatewayCommObjects namespace beside GalneNix's eRequestType.
// Its form follows the parser's request schema (CFControllerRequestBL's RequestsSchema): an XMLRequest holding
// one Query of the asked type on one Entity, the controller's table or action by name.
using System.Xml.Linq;

namespace GatewayCommObjects
{
    public class clsRequestData
    {
        public eRequestType RequestType;
        public string QueryType, ControllerID, RoomNumber, Command, Name, Size, Offset, Version;
        public XElement Data;

        public clsRequestData(eRequestType RequestType, string QueryType, string ControllerID, string RoomNumber, string Command, string Name, string Size, string Offset, string Version, XElement Data)
        {
            this.RequestType = RequestType;
            this.QueryType = QueryType;
            this.ControllerID = ControllerID;
            this.RoomNumber = RoomNumber;
            this.Command = Command;
            this.Name = Name;
            this.Size = Size;
            this.Offset = Offset;
            this.Version = Version;
            this.Data = Data;
        }
    }

    public class GWCommAPI
    {
        /// <summary>
        /// &lt;XMLRequest RequestType=..&gt;&lt;Queries&gt;&lt;Query Type=..&gt;&lt;Entities&gt;&lt;Entity name ID Room
        /// TableID Size Offset Version&gt;[the data to set]&lt;/Entity&gt;...
        /// </summary>
        public XElement CreateRequest(clsRequestData Request)
        {
            var entity = new XElement("Entity",
                new XAttribute("name", Request.Name ?? ""),
                new XAttribute("ID", Request.ControllerID),
                new XAttribute("Room", Request.RoomNumber),
                new XAttribute("TableID", Request.Command),
                new XAttribute("Size", Request.Size),
                new XAttribute("Offset", Request.Offset),
                new XAttribute("Version", Request.Version),
                Request.Data);
            return new XElement("XMLRequest",
                new XAttribute("RequestType", Request.RequestType),
                new XElement("Queries", new XElement("Query", new XAttribute("Type", Request.QueryType), new XElement("Entities", entity))));
        }
    }
}
