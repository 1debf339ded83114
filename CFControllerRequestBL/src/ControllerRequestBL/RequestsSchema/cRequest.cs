/*
 * XmlSerializer classes for request documents: an XMLRequest root with string attributes, a list
 * of Query elements and a list of Entity elements, where each Entity may nest further entities and
 * properties.
 */
namespace ControllerRequestBL.RequestsSchema
{
    using System.Collections.Generic;
    using System.Xml.Serialization;

    [XmlRoot("XMLRequest")]
    public class XMLRequest
    {
        [XmlAttribute("GatewayID")]
        public string GatewayID { get; set; }

        [XmlAttribute("ID")]
        public string ID { get; set; }

        [XmlAttribute("ClientID")]
        public string ClientID { get; set; }

        [XmlAttribute("Status")]
        public string Status { get; set; }

        [XmlAttribute("Result")]
        public string Result { get; set; }

        /// <summary>
        /// With XmlArrayItem alone, the queries are written inside a wrapper element named
        /// "Queries", one "Query" child per item.
        /// </summary>
        [XmlArrayItem(ElementName = "Query", IsNullable = false)]
        public List<Query> Queries { get; set; }

        /// <summary>
        /// XmlElement writes each entity directly under the root with no wrapper element, unlike
        /// Queries.
        /// </summary>
        [XmlElement("Entity")]
        public List<Entity> Entities { get; set; }
    }

    public class Entity
    {
        [XmlAttribute("name")]
        public string Name { get; set; }

        [XmlAttribute("ID")]
        public string ID { get; set; }

        [XmlAttribute("TableID")]
        public string TableID { get; set; }

        [XmlAttribute("allProperties")]
        public string AllProperties { get; set; }

        [XmlAttribute("metaDataFileName")]
        public string MetaDataFileName { get; set; }
        
        [XmlAttribute("controller_type")]
        public string ControllerType { get; set; }

        [XmlAttribute("meta_version")]
        public string MetaVersion { get; set; }

    /// <summary>
    /// These lists are wrapped in "Entities" and "Properties" elements, so entities can nest to any
    /// depth.
    /// </summary>
    [XmlArrayItem(ElementName = "Entity", IsNullable = false)]
    public List<Entity> Entities { get; set; }

    [XmlArrayItem(ElementName = "Property", IsNullable = false)]
    public List<Property> Properties { get; set; }

        /// <summary>
        /// With no attribute, TableSize and NumTables are written as child elements with those
        /// names.
        /// </summary>
        public string TableSize { get; set; }

        public string NumTables { get; set; }
    }
}
