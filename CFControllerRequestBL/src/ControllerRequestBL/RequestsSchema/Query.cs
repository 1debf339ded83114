namespace ControllerRequestBL.RequestsSchema
{
    using System.Collections.Generic;
    using System.Xml.Serialization;

    /// <summary>
    /// One query of a request: its type (GET, SET, COMMAND_ACTION) and the entities (controllers) it asks about.
    /// </summary>
    public class Query
    {
        [XmlAttribute("Type")]
        public string Type { get; set; }

        [XmlArrayItem(ElementName = "Entity", IsNullable = false)]
        public List<Entity> Entities { get; set; }
    }

    /// <summary>
    /// One field of a table row: its name and value, and from the metadata its data type, array size and unit.
    /// </summary>
    public class Property
    {
        [XmlAttribute("name")]
        public string Name { get; set; }

        [XmlAttribute("value")]
        public string Value { get; set; }

        [XmlAttribute("UnitType")]
        public string UnitType { get; set; }

        [XmlAttribute("Size")]
        public string Size { get; set; }

        [XmlAttribute("Type")]
        public string Type { get; set; }

        [XmlAttribute("TranslatedBy")]
        public string TranslatedBy { get; set; }

        [XmlAttribute("InstanceID")]
        public string InstanceID { get; set; }
    }
}
