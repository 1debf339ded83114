using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using DalraZo.Contract;
using DalraZo.Core;
using DalraZo.Helpers.MultiLnaguages;
using Xunit;

namespace DalraZoCore.Tests
{
    public class CommandHelpersTests
    {
        [Fact]
        public void SwitchesAndRelaysAreGroupedByExtensionBoxInGroupsOfFive()
        {
            UseEnglish("DeviceGroup_Fans\tFan\nAP_SwitchesAndRelays_NormallyClose\tNormally closed\n");

            DataTable dtData = new DataTable("Data");
            foreach (string column in new[] { "RelayTest_ExtBoxNumber", "RelayTest_RelayNumber", "RelayTest_DeviceName", "RelayTest_RelayCardType", "RelayTest_CurrentVal" })
                dtData.Columns.Add(column);
            for (int relay = 1; relay <= 7; relay++)
                dtData.Rows.Add("0", relay.ToString(), "DeviceGroup_Fans", "1", "3.5");
            dtData.Rows.Add("1", "12", "DeviceGroup_Fans", "2", "0");
            DataSet ds = new DataSet();
            ds.Tables.Add(dtData);
            clsResponseCommandData commandData = new clsResponseCommandData(1, clsRNBLAPI.C_SwitchesAndRelays, null, ds);

            new clsMngIns_CommandHelpers(null).PrepareDataForGUI(1, clsRNBLAPI.C_SwitchesAndRelays, false, ref commandData, new clsFarmUser { Language = "ENGLISH" });

            var extensions = (List<clsSwitchesAndRelaysExtension>)commandData.dsData.Tables["Data_View"].Rows[0]["Extensions"];
            Assert.Equal(new[] { "LangKey_Main", "LangKey_Extension_X||1" }, extensions.Select(extension => extension.ExtensionName));
            Assert.Equal(new[] { 5, 2 }, extensions[0].Groups.Select(group => group.Items.Rows.Count));
            Assert.Equal("01", extensions[0].Groups[0].Items.Rows[0]["RelayTest_RelayNumber"]);
            Assert.Equal("Fan", extensions[0].Groups[1].Items.Rows[1]["RelayTest_DeviceName"]);
            Assert.Equal("Normally closed", extensions[1].Groups[0].GroupText);
        }

        [Fact]
        public void RowConditionsAreBuiltFromASecondaryMdtWithOnlyTheReadOnlyColumn()
        {
            DataTable dtSecondaryMdt = new DataTable("SecondaryMDT");
            foreach (string column in new[] { "FromRow", "ToRow", "ContainerID", "ReadonlyColumnName" })
                dtSecondaryMdt.Columns.Add(column);
            dtSecondaryMdt.Rows.Add("1", "2", "Heaters", "Heater_Level");
            DataSet ds = new DataSet();
            ds.Tables.Add(dtSecondaryMdt);
            clsResponseCommandData commandData = new clsResponseCommandData(1, 30, null, ds);

            new clsMngIns_CommandHelpers(null).PrepareDataForGUI(1, 30, false, ref commandData, new clsFarmUser { Language = "ENGLISH" });

            var readOnlyConditions = (Dictionary<string, bool>)commandData.dsData.Tables["ReadOnlyConditions"].Rows[0]["dicReadOnlyConditions"];
            Assert.Equal(new[] { "Heater_Level_1", "Heater_Level_2" }, readOnlyConditions.Keys);
        }

        [Fact]
        public void ACheckboxSliderWithoutListOfValuesTakesTheOnAndOffTexts()
        {
            DataTable dtMdt = new DataTable("MDT");
            foreach (string column in new[] { "ScreenTamplate", "FieldName", "FieldType", "ListOfValues", "IsReadOnly", "IsIgnored", "ContainerID", "VisibleIndex", "CellCss", "ColWidth",
                "EditFormat", "DisplayFormat", "MinValue", "MaxValue", "DefaultValue", "DataType", "UnitType", "KeyPadType", "KeyPadTitle" })
                dtMdt.Columns.Add(column);
            dtMdt.Rows.Add("ST_SetPointTable", "Heating_IsOn", "FT_CheckboxSlider", "", "false", "false", "Settings", "1", "", "0", "", "", "-1", "-1", "", "", "", "", "");
            DataSet ds = new DataSet();
            ds.Tables.Add(dtMdt);
            clsResponseCommandData commandData = new clsResponseCommandData(1, 30, null, ds);

            new clsMngIns_CommandHelpers(null).PrepareDataForGUI(1, 30, true, ref commandData, new clsFarmUser { Language = "ENGLISH" });
            dtMdt.Columns.Add("HeaderText");
            dtMdt.Columns.Add("GroupName");
            DataTable dtColumns = clsMngIns_CommandHelpers.CreateColumnsDefinitionObjects(30, false, dtMdt.DefaultView, null, null, null)["ColumnsDefinitions"];

            var settingsMdt = (DataTable)commandData.dsData.Tables["DicMDTByGroup"].Rows[0]["Data"];
            Assert.Contains("data-on-text='On' data-off-text='Off'", settingsMdt.Rows[0]["SettingsHtmlTemplateStr"].ToString());
            Assert.Contains("<span class='toggle-label'>On</span><span class='toggle-moving'></span><span class='toggle-label'>Off</span>", dtColumns.Rows[0]["template"].ToString());
        }

        [Fact]
        public void AMenuTableOfAHouseWithoutItsMenuLayoutGetsItsColumns()
        {
            clsResponseCommandData commandData = new clsResponseCommandData(1, 48, null, MenuTableOfOneDay());

            new clsMngIns_CommandHelpers(null).PrepareDataForGUI(1, 48, false, ref commandData, new clsFarmUser { Language = "ENGLISH" });

            DataRow grid = Assert.Single(commandData.dsData.Tables["GridTables"].Rows.Cast<DataRow>());
            Assert.Equal("Day", ((DataTable)grid["ColumnsDefinitions"]).Rows[0]["field"]);
            Assert.Equal("7", ((DataTable)grid["Data"]).Rows[0]["Day"]);
        }

        [Fact]
        public void AComplexGridRangeBeyondTheDataRowsGetsAnEmptyGrid()
        {
            UseEnglish("");
            DataTable dtSecondaryMdt = new DataTable("SecondaryMDT");
            foreach (string column in new[] { "FromRow", "ToRow", "ContainerID" })
                dtSecondaryMdt.Columns.Add(column);
            dtSecondaryMdt.Rows.Add("0", "0", "Table1");
            dtSecondaryMdt.Rows.Add("3", "4", "Table1");
            DataSet ds = MenuTableOfOneDay();
            ds.Tables.Add(dtSecondaryMdt);
            clsResponseCommandData commandData = new clsResponseCommandData(1, 30, null, ds);

            new clsMngIns_CommandHelpers(null).PrepareDataForGUI(1, 30, false, ref commandData, new clsFarmUser { Language = "ENGLISH" });

            Assert.Equal(new[] { 1, 0 }, commandData.dsData.Tables["GridTables"].Rows.Cast<DataRow>().Select(grid => ((DataTable)grid["Data"]).Rows.Count));
        }

        // The users' language manager, on an English language file holding these tags' lines.
        private static void UseEnglish(string prmTagLines)
        {
            string languageFile = Path.GetTempFileName();
            File.WriteAllText(languageFile, "MsgTag\tENGLISH\n" + prmTagLines);
            clsFarmUser.MultiLanguageManagerObj = new clsHelperMngIng_MultiLanguage(languageFile, "ENGLISH");
            File.Delete(languageFile);
        }

        // A menu table's MDT (one read-only field, Day, in container Table1) and its data (one row, day 7).
        private static DataSet MenuTableOfOneDay()
        {
            DataTable dtMdt = new DataTable("MDT");
            foreach (string column in new[] { "ScreenTamplate", "FieldName", "HeaderText", "GroupName", "FieldType", "ListOfValues", "IsReadOnly", "IsIgnored", "ContainerID", "VisibleIndex", "CellCss", "ColWidth",
                "EditFormat", "DisplayFormat", "MinValue", "MaxValue", "DefaultValue", "DataType", "UnitType", "KeyPadType", "KeyPadTitle" })
                dtMdt.Columns.Add(column);
            dtMdt.Rows.Add("ST_MenuTable", "Day", "Day", "", "FT_Number", "", "true", "false", "Table1", "1", "", "0", "", "", "-1", "-1", "", "", "", "", "");
            DataTable dtData = new DataTable("Data");
            dtData.Columns.Add("Day");
            dtData.Rows.Add("7");
            DataSet ds = new DataSet();
            ds.Tables.Add(dtMdt);
            ds.Tables.Add(dtData);
            return ds;
        }
    }
}
