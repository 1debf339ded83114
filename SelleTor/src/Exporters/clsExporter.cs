/*
 * Base for the exporters, holding the state one export builds up and the helpers the text exporter
 * uses. SetFilePath names and clears the output file, ExtractValue reads one parameter from the
 * main screen DataSet, and TimeZoneOffset formats the current UTC time. Export itself throws
 * unless a subclass overrides it.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using SelleTor.Model;

namespace SelleTor.Exporters
{
    public class clsExporter : ICollectorExporter, IDisposable
    {
        public virtual string Export(ExportParams exportParams)
        {
            throw new NotImplementedException();
        }

        public virtual void Dispose()
        {
            _houseInfoDT?.Clear();
            // Disposes the DataSet that Export assigned from the caller's export parameters.
            _mainScreen?.Dispose();
        }

        protected void SetFilePath()
        {
            if (!Directory.Exists(_exportParams.Path))
            {
                Directory.CreateDirectory(_exportParams.Path);
            }
            int loc = 0;
            // A missing or non-numeric RoomNumber gives room 0.
            if (_exportParams.HouseInfo.ContainsKey("RoomNumber"))
                if (!int.TryParse(_exportParams.HouseInfo["RoomNumber"], out loc)) loc = 0;
            try
            {
                // For example, farm A, house 3, room 7 gives Path\<date-time
                // string>_FARM_A_HOUSE_3_RoomNumber_7.txt. Without a FarmName key the indexer
                // throws and the catch drops the _FARM_ part.
                _fileFullPath = string.Format("{0}\\{1}_FARM_{2}_HOUSE_{3}", _exportParams.Path, Globals.GetDateTimeString(), _exportParams.HouseInfo["FarmName"], _exportParams.HouseNumber) +
                                                               string.Format("_RoomNumber_{0}.txt", loc);
            }
            catch
            {
                _fileFullPath = string.Format("{0}\\{1}_HOUSE_{2}", _exportParams.Path, Globals.GetDateTimeString(), _exportParams.HouseNumber) +
                                                               string.Format("_RoomNumber_{0}.txt", loc);
            }

            if (File.Exists(_fileFullPath))
            {
                File.Delete(_fileFullPath);
            }
        }

        protected string ExtractValue(string tableName, string parameterKeyName)
        {
            try
            {
                // Takes the first row whose ParameterKeyName equals the key. A missing table makes
                // the Tables indexer return null and the query throw, which, like any other
                // failure or an absent row, yields -1.
                var l =
                    _mainScreen.Tables[tableName].AsEnumerable()
                        .FirstOrDefault(x => x.Field<string>("ParameterKeyName") == parameterKeyName);
                if (l != null)
                {
                    return l["ParameterValue"].ToString();
                }
            }
            catch (Exception)
            {
                return "-1";
            }

            return "-1";
        }
        protected static string TimeZoneOffset()
        {
            DateTime dateTimeCurrent = System.DateTime.Now;
            dateTimeCurrent = dateTimeCurrent.ToUniversalTime();
            return dateTimeCurrent.ToString("yyyy/MM/dd HH:mm:ss");
        }


        /// <summary>
        /// These fields are filled during one Export call and read by the build steps, so an
        /// instance carries the state of the export it ran last.
        /// </summary>
        protected string _fileFullPath = string.Empty;
        protected string _fileHeader = string.Empty;
        protected string _fileBody = string.Empty;
        protected int _houseNumber;
        protected string _FarmName;
        protected Dictionary<string, string> _houseInfo;
        protected DataTable _houseInfoDT;
        protected DataSet _mainScreen;
        protected Dictionary<int, DataSet> _TablesToExport;
        protected Dictionary<int, string> _ListOfCommands;
        protected ExportParams _exportParams;
    }




}
