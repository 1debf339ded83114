/*
 * Writes one snapshot of the main screen's readings to a text data log for one house: a fixed
 * header describing fourteen variables, then one body line per variable with the current time, its
 * ID and its value. Export copies the parameters into the base class's fields, and SetFilePath
 * picks and clears the target file. The header and body are then built as strings and appended in
 * that order. Values come from named tables of the main screen DataSet through ExtractValue, and
 * variables with no source are written as NA.
 */
using System;
using System.IO;

namespace SelleTor.Exporters
{
    public class MainScreenTextExporter : clsExporter
    {
        
        public override string Export(Model.ExportParams exportParams)
        {
            try
            {
                // The fields must be filled before the build steps, which read _houseInfo and
                // _mainScreen rather than the parameters.
                _exportParams = exportParams;
                _houseNumber = _exportParams.HouseNumber;
                _houseInfo = _exportParams.HouseInfo;
                _mainScreen = _exportParams.TableToExport;
                _FarmName = _exportParams.FarmName;
                // SetFilePath deletes any file already at the path, so the two appends below start
                // an empty file instead of adding to an old one.
                SetFilePath();
                BuildHeader();
                BuildFileBody();
                File.AppendAllText(_fileFullPath, _fileHeader);
                File.AppendAllText(_fileFullPath, _fileBody);
                return _fileFullPath;
            }
            catch (Exception)
            {
                // Any failure, such as a missing FarmName key in HouseInfo or an unwritable path,
                // returns null instead of a path, and a file written up to that point stays on
                // disk.
                return null;
            }
        }

        private void BuildHeader()
        {
            _fileHeader = "[HEADER]" + Environment.NewLine;
            _fileHeader = _fileHeader + "FILETYPE=DATALOG_TYPE_0" + Environment.NewLine;
            _fileHeader = _fileHeader + string.Format("SOURCE=Farm_{0}_House_{1}{2}", _houseInfo["FarmName"], _houseNumber, Environment.NewLine);
            // DATE is local time, while TIMEZONE carries the current time converted to UTC as
            // formatted by TimeZoneOffset.
            _fileHeader = _fileHeader + string.Format("DATE={0:yyyy/MM/dd HH:mm:ss}{1}", DateTime.Now, Environment.NewLine);
            _fileHeader = _fileHeader + "TIMEZONE=" + TimeZoneOffset() + Environment.NewLine;
            _fileHeader = _fileHeader + string.Format("DST={0}{1}{2}", TimeZoneInfo.Local.IsDaylightSavingTime(System.DateTime.Now), Environment.NewLine, Environment.NewLine);
            _fileHeader = _fileHeader + "[VAR_INFO]" + Environment.NewLine;
            // Each VAR_INFO row lists ID, mode, precision or period, tag and unit. The IDs must
            // match the numbers of SydanixExportTags, because body lines carry only the number.
            _fileHeader = _fileHeader + "// ID, MODE, PRECISION/PERIOD, EXPORT_TAG, UNIT" + Environment.NewLine;
            _fileHeader = _fileHeader + "1,  1,  900, Temperature, C" + Environment.NewLine;
            _fileHeader = _fileHeader + "2,  1,  900, LitterTemperature, C" + Environment.NewLine;
            _fileHeader = _fileHeader + "3,  1,  900, CarbonMonoxide, PPM" + Environment.NewLine;
            _fileHeader = _fileHeader + "4,  1,  900, CarbonDioxide, PPM" + Environment.NewLine;
            _fileHeader = _fileHeader + "5,  1,  900, AmmoniaLevel, PPM" + Environment.NewLine;
            _fileHeader = _fileHeader + "6,  1,  900, PotentialHydrogenIn, PH" + Environment.NewLine;
            _fileHeader = _fileHeader + "7,  1,  900, Humidity, %" + Environment.NewLine;
            _fileHeader = _fileHeader + "8,  1,  900, FeedWeight, Kg" + Environment.NewLine;
            _fileHeader = _fileHeader + "9,  1,  900, WaterCounter, Lt" + Environment.NewLine;
            _fileHeader = _fileHeader + "10,  1,  900, WeigthtM, Kg" + Environment.NewLine;
            _fileHeader = _fileHeader + "11,  1,  90000, DailyFeed1, Kg" + Environment.NewLine;
            _fileHeader = _fileHeader + "12,  1,  90000, DailyFeed2, Kg" + Environment.NewLine;
            _fileHeader = _fileHeader + "13,  1,  900000, SiloQtty1, Kg" + Environment.NewLine;
            _fileHeader = _fileHeader + "14,  1,  900000, SiloQtty2, Kg" + Environment.NewLine + Environment.NewLine;
            _fileHeader = _fileHeader + "[DATA_VALUE]" + Environment.NewLine;
        }

        /// <summary>
        /// Implicit numbering from 1 gives each tag the ID of its VAR_INFO row, e.g. Humidity is 7
        /// and SiloQtty2 is 14.
        /// </summary>
        private enum SydanixExportTags : int
        {
            Temperature = 1,
            LitterTemperature,
            CarbonMonoxide,
            CarbonDioxide,
            AmmoniaLevel,
            PotentialHydrogenIn,
            Humidity,
            FeedWeight,
            WaterCounter,
            WeigthtM,
            DailyFeed1,
            DailyFeed2,
            SiloQtty1,
            SiloQtty2
        }

        private void BuildFileBody()
        {
            _fileBody = string.Empty;
            // The time is read once, so all fourteen lines share the same HH:mm even if the minute
            // turns during the build.
            var date = string.Format("{0:HH:mm}, ", DateTime.Now);
            // Each line reads "time, ID, value". For example, at 14:05 with an Average_Temperature
            // of 23.5 the first line is "14:05, 1, 23.5", and a parameter ExtractValue can't find
            // is written as -1.
            var P1 = string.Format("{0}{1}, {2}{3}", date, (int)SydanixExportTags.Temperature, ExtractValue("General", "Average_Temperature"), Environment.NewLine);
            var P2 = string.Format("{0}{1}, NA{2}", date, (int)SydanixExportTags.LitterTemperature, Environment.NewLine);
            var P3 = string.Format("{0}{1}, NA{2}", date, (int)SydanixExportTags.CarbonMonoxide, Environment.NewLine);
            var P4 = string.Format("{0}{1}, {2}{3}", date, (int)SydanixExportTags.CarbonDioxide, ExtractValue("General", "CO2"), Environment.NewLine);
            var P5 = string.Format("{0}{1}, NA{2}", date, (int)SydanixExportTags.AmmoniaLevel, Environment.NewLine);
            var P6 = string.Format("{0}{1}, NA{2}", date, (int)SydanixExportTags.PotentialHydrogenIn, Environment.NewLine);
            var P7 = string.Format("{0}{1}, {2}{3}", date, (int)SydanixExportTags.Humidity, ExtractValue("General", "Inside_Humidity"), Environment.NewLine);
            var P8 = string.Format("{0}{1}, {2}{3}", date, (int)SydanixExportTags.FeedWeight, ExtractValue("Consumption", "Daily_Feed"), Environment.NewLine);
            var P9 = string.Format("{0}{1}, {2}{3}", date, (int)SydanixExportTags.WaterCounter, ExtractValue("Consumption", "Daily_Water"), Environment.NewLine);
            var P10 = string.Format("{0}{1}, {2}{3}", date, (int)SydanixExportTags.WeigthtM, ExtractValue("AvgWeight", "Average_Weight"), Environment.NewLine);
            var P11 = string.Format("{0}{1}, NA{2}", date, (int)SydanixExportTags.DailyFeed1, Environment.NewLine);
            var P12 = string.Format("{0}{1}, NA{2}", date, (int)SydanixExportTags.DailyFeed2, Environment.NewLine);
            var P13 = string.Format("{0}{1}, {2}{3}", date, (int)SydanixExportTags.SiloQtty1, ExtractValue("FeedInv", "Silo_1"), Environment.NewLine);
            var P14 = string.Format("{0}{1}, {2}{3}", date, (int)SydanixExportTags.SiloQtty2, ExtractValue("FeedInv", "Silo_2"), Environment.NewLine);
            _fileBody = P1 + P2 + P3 + P4 + P5 + P6 + P7 + P8 + P9 + P10 + P11 + P12 + P13 + P14;
        }
    }
}
