/*
 * Builds a fixed-schema XML export for one house. Export copies the parameters into the base
 * fields, and SetXMLValues fills a SonarData header and value set from the house info table and
 * from single entries of named main-screen tables through ExtractValue. CreateXML serializes that
 * object with XmlSerializer and rewrites off and placeholder texts. Export then appends the text
 * to a .xml file and returns its path, an empty string when the build fails, or null when an
 * exception escapes.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using log4net;
using SelleTor.Model;

namespace SelleTor.Exporters
{
    public class XMLExporterSydaNix : clsExporter
    {
        /// <summary>
        /// Reused across exports on the same instance; a completed SetXMLValues assigns every
        /// header and value field.
        /// </summary>
        private SonarData _objSensorData;

        public XMLExporterSydaNix()
        {
            _objSensorData = new SonarData();
            _fileBody = string.Empty;
        }

        /// <summary>
        /// Export details to SydaNix XML format
        /// </summary>
        public override string Export(ExportParams exportParams)
        {
            try
            {
                _exportParams = exportParams;
                _houseNumber = _exportParams.HouseNumber;
                _houseInfo = _exportParams.HouseInfo;
                _mainScreen = _exportParams.TableToExport;
                _TablesToExport = _exportParams.TablesToExport;
                _houseInfoDT = _exportParams.HouseInfoDT;
                // SetXMLValues has no catch of its own, so any failure in it, such as an empty
                // house info table, ends in the catch below and returns null.
                SetFilePath();
                SetXMLValues();

                if (CreateXML())
                {
                    File.AppendAllText(_fileFullPath.Replace(".txt", ".xml"), _fileBody);
                }
                else
                {
                    _fileFullPath = string.Empty;
                }

                return _fileFullPath.Replace(".txt", ".xml");
            }
            catch (Exception e)
            {
                Log.Error("Export failed.", e);
                return null;
            }
        }

        /// <summary>
        /// Sets the house details for updating to the xml.
        /// </summary>
        private void SetXMLValues()
        {
            // The farm name comes from the first row of HouseInfoDT, so that table needs at least
            // one row.
            _objSensorData.Header.HouseName = _houseInfoDT.Rows[0]["FarmName"].ToString();
            _objSensorData.Header.SensorID = _houseNumber.ToString();
            _objSensorData.Header.Source = string.Format("{0}_HOUSE_{1}", _houseInfoDT.Rows[0]["FarmName"], _houseNumber);
            _objSensorData.Header.TimeStamp = TimeZoneOffset();
            _objSensorData.Values.Temperature1 = ExtractValue("TempSensor", "Temperature_Sensor_1");
            _objSensorData.Values.Temperature2 = ExtractValue("TempSensor", "Temperature_Sensor_2");
            _objSensorData.Values.Temperature3 = ExtractValue("TempSensor", "Temperature_Sensor_3");
            _objSensorData.Values.Temperature4 = ExtractValue("TempSensor", "Temperature_Sensor_4");
            _objSensorData.Values.Temperature5 = ExtractValue("TempSensor", "Temperature_Sensor_5");
            _objSensorData.Values.Temperature6 = ExtractValue("TempSensor", "Temperature_Sensor_6");
            // Fields with no source in the exported tables are set to the fixed value -1.
            _objSensorData.Values.LitterTemperature = "-1";
            _objSensorData.Values.Humidity = ExtractValue("General", "Inside_Humidity");
            _objSensorData.Values.TemperatureOutside = ExtractValue("General", "Outside_Temperature");
            _objSensorData.Values.HumidityOutside = "-1";
            _objSensorData.Values.WeightF = ExtractValue("AvgWeight", "Average_Weight");
            _objSensorData.Values.WeightM = "-1";
            _objSensorData.Values.FeedBin1 = ExtractValue("FeedInv", "Silo_1");
            _objSensorData.Values.FeedBin2 = ExtractValue("FeedInv", "Silo_2");
            _objSensorData.Values.FeedBin3 = ExtractValue("FeedInv", "Silo_3");
            _objSensorData.Values.FeedBin4 = ExtractValue("FeedInv", "Silo_4");
            _objSensorData.Values.Water = ExtractValue("Consumption", "Daily_Water");
            _objSensorData.Values.WaterPh = "-1";
            _objSensorData.Values.WindSpeed = "-1";
            _objSensorData.Values.AmmoniaLevel = "-1";
            _objSensorData.Values.CO2 = ExtractValue("General", "CO2");
            _objSensorData.Values.CO = "-1";
            // All four light fields read the same DigitalOut Light entry.
            _objSensorData.Values.Light1 = ExtractValue("DigitalOut", "Light");
            _objSensorData.Values.Light2 = ExtractValue("DigitalOut", "Light");
            _objSensorData.Values.Light3 = ExtractValue("DigitalOut", "Light");
            _objSensorData.Values.Light4 = ExtractValue("DigitalOut", "Light");
        }

        /// <summary>
        /// Creates Standard XML.
        /// </summary>
        private bool CreateXML()
        {
            try
            {
                // XmlSerializer writes each public field as an element, Header before Values, and
                // the writer makes the declaration say utf-8.
                var utf8 = new Utf8StringWriter();
                XmlSerializer xmlSerializer = new XmlSerializer(typeof(SonarData));
                xmlSerializer.Serialize(utf8, _objSensorData);
                _fileBody = utf8.ToString();
                // IndexOf returns -1 when no Values element is present; Substring then throws, and
                // the catch turns the build into false.
                int valuesStart = _fileBody.IndexOf("<Values");
                // Only the text from Values onward has "Off" replaced with -1, so header text such
                // as a farm name keeps any "Off" it contains; every "Off" substring there is
                // replaced, not just whole values.
                _fileBody = _fileBody.Substring(0, valuesStart) + _fileBody.Substring(valuesStart).Replace("Off", "-1");
                // "- - -" becomes -1 anywhere in the text, header included.
                _fileBody = _fileBody.Replace("- - -", "-1");
                return true;
            }
            catch (Exception ex)
            {
                Log.Error("CreateXML failed.", ex);
                return false;
            }
        }

        /// <summary>
        /// Data Exchange Schema.
        /// </summary>
        public class SonarData
        {
            /// <summary>
            /// Header identifies the house; Values holds the readings, all kept as strings.
            /// </summary>
            public cHeader Header;
            public cValues Values;

            public SonarData()
            {
                Header = new cHeader();
                Values = new cValues();
            }

            public class cHeader
            {
                public string HouseName;
                public string SensorID;
                public string Source;
                public string TimeStamp;
            }

            public class cValues
            {
                public string Temperature1;
                public string Temperature2;
                public string Temperature3;
                public string Temperature4;
                public string Temperature5;
                public string Temperature6;
                public string LitterTemperature;
                public string Humidity;
                public string TemperatureOutside;
                public string HumidityOutside;
                public string WeightF;
                public string WeightM;
                public string FeedBin1;
                public string FeedBin2;
                public string FeedBin3;
                public string FeedBin4;
                public string Water;
                public string WaterPh;
                public string WindSpeed;
                public string AmmoniaLevel;
                public string CO2;
                public string CO;
                public string Light1;
                public string Light2;
                public string Light3;
                public string Light4;
            }
        }

        /// <summary>
        /// To Format XML Encoding.
        /// </summary>
        public sealed class Utf8StringWriter : StringWriter
        {
            /// <summary>
            /// Same UTF-8 override as in XMLExporter, declared again as a nested type of this
            /// exporter.
            /// </summary>
            public override System.Text.Encoding Encoding
            {
                get { return System.Text.Encoding.UTF8; }
            }
        }

        private static readonly ILog Log = LogManager.GetLogger("SelleTor");
    }
}
