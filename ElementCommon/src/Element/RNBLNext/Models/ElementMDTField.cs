/*
 * Holds the display and storage attributes of one field description. Each value is copied as a
 * string from the child element of the same name under the given XML element. Nothing is converted
 * or checked here, so whatever GetElementValue returns for a missing child is stored as it is.
 */
namespace Element.RNBLNext.Models
{
    using System.Xml.Linq;
    using Base.Extensions;

    public class ElementMDTField
    {
        #region Properties

        public string OutputName { get; set; }

        public string OutputTable { get; set; }

        public string FieldType { get; set; }
        
        public string HandleDisconnection { get; set; }

        public string UnitType { get; set; }

        public string ParameterDisplayName { get; set; }

        public string Icon { get; set; }

        public string ParameterCategory { get; set; }

        public string UnitOfMeasurement { get; set; }
        #endregion

        #region Ctor

        /// <summary>
        /// All nine properties stay settable after construction, so callers can overwrite the
        /// values read from XML.
        /// </summary>
        public ElementMDTField(XElement xml)
        {
            OutputName = xml.GetElementValue("OutputName");
            OutputTable = xml.GetElementValue("OutputTable");
            FieldType = xml.GetElementValue("FieldType");
            HandleDisconnection = xml.GetElementValue("HandleDisconnection");
            ParameterDisplayName = xml.GetElementValue("ParameterDisplayName");
            Icon = xml.GetElementValue("Icon");
            UnitType = xml.GetElementValue("UnitType");
            ParameterCategory = xml.GetElementValue("ParameterCategory");
            UnitOfMeasurement = xml.GetElementValue("UnitOfMeasurement");
        }

        #endregion
    }
}
