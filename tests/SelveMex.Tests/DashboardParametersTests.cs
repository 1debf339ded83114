using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using SelveMex.Classes;
using SelveMex.Enums;
using Xunit;

namespace SelveMex.Tests
{
    public class DashboardParametersTests
    {
        static List<string> Names(clsMngIns_DashboardParameters mng, eControllerType type, int major, int minor, int revision = 0)
        {
            var names = mng.GetDashboardParamsManagerObj(new clsControllerInfo(type, major, minor, revision)).LstMainScreenParameterNames;
            names.Sort();
            return names;
        }

        static clsMngIns_DashboardParameters LoadJson(string json)
        {
            string path = Path.Combine(Path.GetTempPath(), "SelveMexTests_" + Guid.NewGuid().ToString("N") + ".json");
            File.WriteAllText(path, json);
            var mng = new clsMngIns_DashboardParameters();
            Assert.True(mng.LoadDashboardParameterFromFile(path));
            File.Delete(path);
            return mng;
        }

        static string Param(string name, string deviceTypes)
        {
            return "{ \"ParameterName\": \"" + name + "\", \"GroupName\": \"G\", \"Tags\": [], \"DicDeviceTypes\": { " + deviceTypes + " } }";
        }

        [Fact]
        public void ShippedFileLoadsAndIsFilteredByControllerFamily()
        {
            var mng = new clsMngIns_DashboardParameters();
            Assert.True(mng.LoadDashboardParameterFromFile(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "DashboardParameters.json")));

            Assert.Equal(new[] { "Alarm", "Growth_Day" }, Names(mng, eControllerType.AC2000_BROILER, 7, 2));
            Assert.Equal(new[] { "Alarm", "Inside_Humidity" }, Names(mng, eControllerType.PLATINUM_PLUS_BROILER_PRECISION, 6, 1));
            Assert.Equal(new[] { "Alarm" }, Names(mng, eControllerType.PLATINUM_PLUS_BROILER_STANDARD, 5, 9));
        }

        [Fact]
        public void MissingFileReportsFalse()
        {
            var mng = new clsMngIns_DashboardParameters();
            Assert.False(mng.LoadDashboardParameterFromFile(Path.Combine(Path.GetTempPath(), "no_such_dashboard_file.json")));
        }

        [Fact]
        public void VersionRangeIncludesBothBounds()
        {
            var mng = LoadJson("{ \"LstParameters\": [ " +
                Param("Ranged", "\"PLATINUM_PRO\": { \"Versions\": { \"MinVersion\": \"5.1.0.0\", \"MaxVersion\": \"6.2.0.3\" } }") + ", " +
                Param("UpToOnly", "\"PLATINUM_PRO\": { \"Versions\": { \"MaxVersion\": \"5.0.0.0\" } }") + ", " +
                Param("ZeroMeansAll", "\"PLATINUM_PRO\": { \"Versions\": { \"MinVersion\": \"0.0\", \"MaxVersion\": \"0.0\" } }") + " ] }");

            Assert.Equal(new[] { "UpToOnly", "ZeroMeansAll" }, Names(mng, eControllerType.PLATINUM_PRO, 5, 0));
            Assert.Equal(new[] { "Ranged", "ZeroMeansAll" }, Names(mng, eControllerType.PLATINUM_PRO, 5, 1));
            Assert.Equal(new[] { "Ranged", "ZeroMeansAll" }, Names(mng, eControllerType.PLATINUM_PRO, 6, 2, 3));
            Assert.Equal(new[] { "ZeroMeansAll" }, Names(mng, eControllerType.PLATINUM_PRO, 6, 2, 4));
        }

        [Fact]
        public void FamiliesHoldTheirControllerTypes()
        {
            var mng = LoadJson("{ \"LstParameters\": [ " +
                Param("NoLayers", "\"ALL_NEW_PLATINUMS_WITHOUT_LAYERS\": {}") + ", " +
                Param("Breeders", "\"ALL_BREEDER_PLATINUMS\": {}") + ", " +
                Param("Ac", "\"ALL_AC\": {}") + " ] }");

            Assert.Equal(new[] { "NoLayers" }, Names(mng, eControllerType.PLATINUM_PLUS_BROILER_PRECISION, 1, 0));
            Assert.Empty(Names(mng, eControllerType.PLATINUM_PLUS_LAYERS_PRECISION, 1, 0));
            Assert.Equal(new[] { "Breeders", "NoLayers" }, Names(mng, eControllerType.PLATINUM_PLUS_PRO_BREEDER_STANDARD, 1, 0));
            Assert.Equal(new[] { "Ac" }, Names(mng, eControllerType.AC2000_PLUS_PIG, 1, 0));
            Assert.Empty(Names(mng, eControllerType.RFS6_SINGLE_LINE, 1, 0));
        }

        [Fact]
        public void AllEntryDecidesOverFamilyEntries()
        {
            var mng = LoadJson("{ \"LstParameters\": [ " +
                Param("P", "\"All\": { \"Versions\": { \"MinVersion\": \"8.0.0.0\" } }, \"ALL_AC\": {}") + " ] }");

            Assert.Empty(Names(mng, eControllerType.AC2000_BROILER, 7, 0));
            Assert.Equal(new[] { "P" }, Names(mng, eControllerType.AC2000_BROILER, 8, 0));
        }

        [Fact]
        public void OwnTypeEntryDecidesOverItsFamilyEntry()
        {
            var mng = LoadJson("{ \"LstParameters\": [ " +
                Param("P", "\"AC2000_BROILER\": { \"Versions\": { \"MinVersion\": \"8.0.0.0\" } }, \"ALL_AC\": {}") + ", " +
                Param("Q", "\"AC2000_BROILER\": {}, \"ALL_AC\": { \"Versions\": { \"MaxVersion\": \"6.0.0.0\" } }") + " ] }");

            Assert.Equal(new[] { "Q" }, Names(mng, eControllerType.AC2000_BROILER, 7, 0));
        }

        [Fact]
        public void ValuesReachTheShownTableAfterTheDisplayIsFilledAgain()
        {
            var mng = LoadJson("{ \"LstParameters\": [ " + Param("Growth_Day", "\"All\": {}") + " ] }");
            var dashboard = mng.GetDashboardParamsManagerObj(new clsControllerInfo(eControllerType.PLATINUM_PRO, 6, 1, 0));

            dashboard.FillMainScreenParametersTablesForDisplay();
            dashboard.FillMainScreenParametersTablesForDisplay();
            dashboard.UpdateParameterValue("Growth_Day", "21");

            Assert.Equal("21", dashboard.GetParameterValue("Growth_Day"));
            Assert.Equal("21", dashboard.GetMainScreenParametersData.Tables["G"].Rows[0]["ParameterValue"]);
        }
    }
}
