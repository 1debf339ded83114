/*
 * Asks the power board for its software version as soon as an instance is built, and keeps the
 * formatted result in m_Version. The constructor prepares the request and calls Init, which sends
 * it through PowerSyncConnector. Init then walks the children of the first "properties" element in
 * the reply and hands each one to ProcessProperty, which formats the version and writes it to the
 * hardware profile table. Failures are logged and never thrown, so m_Version stays empty if no
 * usable version arrives.
 */
using System;
using System.Xml;
using System.Xml.Linq;
using CommunicatorIICommon;

namespace CommunicatorII
{
    public class PowerBoardVersion
    {
        public string m_Version { get; private set;}
        private const string PowerBoardKeyword = "PowerBoard";
        private const string NameKeyword = "name";
        private string _request;

        public PowerBoardVersion()
        {
            m_Version = string.Empty;
            ErrorHandler.DebugMessage("Get version from power board ");
            // _request must be set before Init runs, because Init sends it.
            _request = MyResources.PreparePowerBoardGetVersion();
            Init();
        }

        private void Init()
        {
            ErrorHandler.DebugMessage("Sending Power board Get version");
            try
            {
                var response = PowerSyncConnector.Send("PowerBoard$1", _request);
                ErrorHandler.DebugMessage("Version response from power board " + response.InnerXml);
                XmlNodeList properties = response.GetElementsByTagName("properties");
                // With no properties element, or one with no children, Init returns and m_Version
                // keeps its empty value.
                if (properties.Count == 0)
                {
                    return;
                }
                XmlNode propertiesNode = properties[0];
                if (propertiesNode.ChildNodes.Count == 0)
                {
                    return;
                }
                foreach (XmlNode property in propertiesNode.ChildNodes)
                {
                    // Each property has its own try, so a bad property is logged and the others
                    // are still processed.
                    try
                    {
                        ProcessProperty(property);
                    }
                        // ReSharper disable once CatchAllClause
                    catch (Exception exception)
                    {
                        ErrorHandler.ProcessException(exception);
                    }
                }

            }
                // ReSharper disable once CatchAllClause
            catch (Exception exception)
            {
                ErrorHandler.ErrorMessage("Get exception when Sending Status request to power board " + exception.ToString());
                return;
            }
        }

        private void ProcessProperty(XmlNode property)
        {
            // XmlNode.Attributes is null for nodes that are not elements, such as text or
            // comments, so those nodes are skipped.
            if (property.Attributes == null)
            {
                return;
            }
            XmlAttribute valueAttribute = property.Attributes[NameKeyword];
            string value = valueAttribute != null ? valueAttribute.Value : string.Empty;   

            XmlAttribute valueAttributevalue = property.Attributes["value"];
            string valueValue = valueAttributevalue != null ? valueAttributevalue.Value : string.Empty;
            // A property with a missing or blank value attribute is ignored, even when it is the
            // software version.
            if (string.IsNullOrWhiteSpace(valueValue)) { return; }
            try
            {
                if (value == "softwareversion")
                {
                    ErrorHandler.DebugMessage("***************************  The power board version value =  " + value + 
                                                                         " And valueValue is " + valueValue);
                    // A value that is not numeric or is outside the Int32 range throws here; the
                    // catch below logs it and the table is not updated.
                    Int64 version = Convert.ToInt32(valueValue);
                    if (version > 1)
                    {
                        m_Version = version.ToString("X7");
                        ErrorHandler.ErrorMessage("***************************  The power board version value =  " + value + 
                                                                               " : " + valueValue + " : " + m_Version);
                        m_Version = m_Version.Insert(1, ".");
                        m_Version = m_Version.Insert(4, ".");
                        m_Version = m_Version.Insert(7, ".");
                    }
                    else
                        m_Version = version.ToString("X");

                    ObjectFactory.CreateType<DbHardwareProfile>().UpdateHardwareProfileTable("PowerBoardVersion", m_Version);

                }
            }
                // ReSharper disable once CatchAllClause
            catch (Exception exception)
            {
                ErrorHandler.ErrorMessage("Get exception when Update Hardwarerequest to power board Version:  " + m_Version.ToString()
                                                                            +" Error:"+exception.ToString());
                return;
            }
        }
    }
}
