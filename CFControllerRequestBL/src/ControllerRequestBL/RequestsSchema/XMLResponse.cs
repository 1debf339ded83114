/*
 * Maps a response to XML with five string attributes on the root, Query items inside a wrapper
 * element and Entity elements directly under the root, and writes itself out as a string or a
 * file.
 */
namespace ControllerRequestBL.RequestsSchema
{
    using System.Collections.Generic;
    using System.IO;
    using System.Xml.Serialization;

    [XmlRoot("XMLResponse")]
    public class XMLResponse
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
        /// With no XmlArray attribute, the wrapper element is named after the property, Queries.
        /// </summary>
        [XmlArrayItem(ElementName = "Query", IsNullable = false)]
        public List<Query> Queries { get; set; }

        /// <summary>
        /// There is no wrapper here: each Entity is a direct child of the root.
        /// </summary>
        [XmlElement("Entity")]
        public List<Entity> Entities { get; set; }
        #region Serialize
        public string SerializeToString()
        {
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(XMLResponse));
            // StringWriter reports UTF-16, so the returned XML declares utf-16.
            StringWriter textWriter = new StringWriter();
            xmlSerializer.Serialize(textWriter, this);
            return textWriter.ToString();
        }

        public void SerializeToFile(string fileName)
        {
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(XMLResponse));
            // The using block flushes and closes the file, and an existing file is overwritten.
            using (StreamWriter textWriter = new StreamWriter(fileName))
            {
                xmlSerializer.Serialize(textWriter, this);
            }
        }
        #endregion
    }
}
