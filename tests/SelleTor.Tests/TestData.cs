using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using SelleTor.Model;

namespace SelleTor.Tests
{
    /// <summary>A house's main screen and one history table, shaped as the engine's GetTable answers them.</summary>
    internal static class TestData
    {
        public static string NewFolder()
        {
            string folder = Path.Combine(Path.GetTempPath(), "selletor-" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(folder);
            return folder;
        }

        public static DataSet MainScreen()
        {
            var ds = new DataSet();
            AddParameters(ds, "General", ("Average_Temperature", "24.5"), ("Inside_Humidity", "61"), ("CO2", "1200"), ("Outside_Humidity", "NA"));
            AddParameters(ds, "TempSensor", ("Temperature_Sensor_1", "22.1"));
            AddParameters(ds, "DigitalOut", ("Light", "Off"));
            ds.Tables["DigitalOut"].Columns.Add("ParameterData").DefaultValue = "1";
            ds.Tables["DigitalOut"].Rows[0]["ParameterData"] = "1";
            AddParameters(ds, "FeedInv", ("Silo_1", "830"));
            return ds;
        }

        public static DataSet HistoryTable()
        {
            var ds = new DataSet();
            var data = ds.Tables.Add("Data");
            data.Columns.Add("HistoryAlarms_Day");
            data.Columns.Add("Temperature");
            data.Rows.Add("12", "23.4");
            data.Rows.Add("13", "25.5");
            var mdt = ds.Tables.Add("MDT");
            mdt.Columns.Add("CommandName");
            mdt.Columns.Add("HeaderText");
            mdt.Rows.Add("DailyHistory", "Day");
            mdt.Rows.Add("DailyHistory", "Temperature");
            return ds;
        }

        public static ExportParams Params(string folder, int house = 2)
        {
            var houseInfoDT = new DataTable();
            houseInfoDT.Columns.Add("FarmName");
            houseInfoDT.Rows.Add("GreenFarm");
            return new ExportParams
            {
                HouseNumber = house,
                HouseInfo = new Dictionary<string, string> { { "FarmName", "GreenFarm" } },
                HouseInfoDT = houseInfoDT,
                Path = folder,
                TableToExport = MainScreen(),
                TablesToExport = new Dictionary<int, DataSet> { { 1, HistoryTable() } },
                ListOfCommands = new Dictionary<int, string> { { 1, "DailyHistory" } }
            };
        }

        private static void AddParameters(DataSet ds, string name, params (string key, string value)[] rows)
        {
            var table = ds.Tables.Add(name);
            table.Columns.Add("ParameterKeyName");
            table.Columns.Add("ParameterValue");
            foreach (var row in rows) table.Rows.Add(row.key, row.value);
        }
    }
}
