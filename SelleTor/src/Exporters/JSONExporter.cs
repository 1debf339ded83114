/*
 * Produces a JSON export by running the base XML export, loading that XML file, converting it with
 * Json.NET, writing the result to the same path with .json in place of .xml, and deleting the XML
 * file. Element text becomes JSON strings, so each quoted "-9999" marker written by the XML export
 * for missing values turns into null.
 */
using System;
using System.IO;
using System.Xml;
using log4net;
using Newtonsoft.Json;
using SelleTor.Model;
using DalraZo.Contract;

namespace SelleTor.Exporters
{
    public class JSONExporter : XMLExporter
    {
        /// <summary>
        /// The base is built with false and the flag is set afterwards, so the value passed here is
        /// the one CreateMainScreenXml reads.
        /// </summary>
        public JSONExporter(bool isNewControllerType = false) : base(false)
        {
            _fileBody = string.Empty;
            _isNewControllerType = isNewControllerType;
        }

        public override string Export(ExportParams exportParams)
        {
            try
            {
                string xmlFile = base.Export(exportParams);
                // An empty path from a failed XML build yields an empty jsonFile, which is
                // returned as is; a null path throws here and the catch returns null.
                string jsonFile = xmlFile.Replace(".xml", ".json");
                XmlDocument xmlDocument = new XmlDocument();

                if (xmlFile != "")
                {
                    xmlDocument.Load(xmlFile);
                    string jsonString = JsonConvert.SerializeXmlNode(xmlDocument);
                    jsonString = jsonString.Replace("\"-9999\"", "null");
                    File.WriteAllText(jsonFile, jsonString);
                    File.Delete(xmlFile);
                }

                return jsonFile;
            }
            catch (Exception e)
            {
                Log.Error("Export json failed.", e);
                return null;
            }
        }

        private static readonly ILog Log = LogManager.GetLogger("SelleTor");
    }
}
