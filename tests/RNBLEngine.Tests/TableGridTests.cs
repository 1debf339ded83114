using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using Xunit;

namespace RNBLEngine.Tests
{
    /// <summary>
    /// Houses with tables of their own: an Irrigation (7, little endian) with expansion box 1 alone, three fertilisers and no main
    /// filter; an AC2000 breeder (3, 7.5.0) whose system variables 49 and 50 read 49 and 50; an AC2000 broiler (2) at 8.13 on
    /// growth day 3 with three days of water and feed history (61: growth day, feed, water) and its water pulse (27).
    /// </summary>
    public class TableGridsFarm : Farm
    {
        public TableGridsFarm() : base(eInterfaceConfiguration.Unique, new List<int> { 2, 3, 7 })
        {
        }

        static byte[] Bytes(Action<BinaryWriter> write)
        {
            using (var ms = new MemoryStream())
            using (var w = new BinaryWriter(ms))
            {
                write(w);
                return ms.ToArray();
            }
        }

        protected override void LayMore()
        {
            // The alarm definition (31): the box byte, eight settings, then Int16s (leak time, short output levels of the main
            // board and boxes 1 to 3, dose difference) and two Singles. The EC/pH status (60): status, fertiliser count, eight
            // Singles, eight pump types, then each fertiliser's open, minimum, actual, maximum and flow. The filter flushing status
            // (61): main filters 0, five status bytes, three times and the pressure difference.
            var ecph = Bytes(w =>
            {
                w.Write(new byte[] { 1, 3 });
                foreach (float f in new float[] { 250, 260, 650, 640, 300, 310, 1250, 1100 }) w.Write(f);
                w.Write(new byte[] { 0, 2, 3, 0, 0, 0, 0, 0 });
                for (int k = 1; k <= 5; k++) for (int j = 1; j <= 8; j++) w.Write((float)(k == 5 ? 100 * j + 5 : 10 * j + k));
            });
            Lay(7, "Irrigation", new Dictionary<int, byte[]>
            {
                [31] = Bytes(w => { w.Write(new byte[] { 1, 11, 12, 13, 14, 15, 16, 17, 18 }); foreach (short s in new short[] { 3600, 70, 81, 82, 83, 19 }) w.Write(s); w.Write(2.5f); w.Write(1.5f); }),
                [60] = ecph,
                [61] = Bytes(w => { w.Write(new byte[] { 0, 1, 0, 1, 2, 3 }); w.Write(600); w.Write(90); w.Write(5400); w.Write(0.5f); })
            });
            var variables = new byte[220];
            Ac2000Farm.BigEndian(0x4244, 0, 0x4248, 0).CopyTo(variables, 48 * 4);
            Lay(3, "AC2000Breeder", new Dictionary<int, byte[]> { [23] = variables });
            Lay(2, "AC2000Broiler", new Dictionary<int, byte[]>
            {
                [1] = ControllerSimulator.Farm.Version(0, 0, 8, 13, 0, true),
                [50] = new byte[9].Concat(Ac2000Farm.BigEndian(3)).Concat(new byte[42]).ToArray(), [27] = new byte[4],
                [61] = Ac2000Farm.BigEndian(1, 110, 210, 2, 120, 220, 3, 130, 230).Concat(new byte[1776]).ToArray()
            });
        }
    }

    /// <summary>The Irrigation's and AC2000's grids as the web site reads them (GetTable): each value under the name its class gives it.</summary>
    public class TableGridTests : IClassFixture<TableGridsFarm>
    {
        private readonly TableGridsFarm m_farm;

        public TableGridTests(TableGridsFarm farm)
        {
            m_farm = farm;
        }

        // A settings grid's named rows (key, text); a row its metadata does not name has no key.
        private Dictionary<string, string> Named(int house, int menu) =>
            m_farm.Read(house, menu).Tables["Data"].Rows.Cast<DataRow>().Where(r => r["key"] != DBNull.Value && r["key"].ToString() != "").ToDictionary(r => r["key"].ToString(), r => r["text"].ToString());

        [Fact]
        public void TheIrrigationsStatusAndAlarmGridsNameEachValueAndNoRowOfAnAbsentUnit()
        {
            Dictionary<string, string> alarms = Named(7, 31);
            Assert.Equal(new[] { "70", "81" }, new[] { "AlarmAlarmDefinition_Short_Output_Level", "AlarmAlarmDef_ShortOutputLevel_Ext1" }.Select(k => alarms[k]));
            Assert.DoesNotContain("82", alarms.Values);
            Assert.DoesNotContain("83", alarms.Values);

            Dictionary<string, string> ecph = Named(7, 60);
            Assert.Equal(9 + 3 * 6, ecph.Count);
            Assert.Equal(new[] { "2.5", "21", "33", "305.0", "LangKey_DP_Analog" }, new[] { "HK_EC_PH_Status_Ec_Target", "Fert2_Open", "Fert3_Act", "Fert3_Flow", "Fert3_Pump_Type" }.Select(k => ecph[k]));

            Dictionary<string, string> flushing = Named(7, 61);
            Assert.Equal(7, flushing.Count);
            Assert.Equal("00:10:00", flushing["HK_FilterFlushingStatus_Time_To_Next_Flush"]);
            Assert.DoesNotContain("Main_Filter_Delay", flushing.Keys);
        }

        [Fact]
        public void TheBreedersSystemVariablesReadUnderTheirAnimalCaptions()
        {
            DataSet variables = m_farm.Read(3, 23);
            Dictionary<string, string> named = variables.Tables["Data"].Rows.Cast<DataRow>().ToDictionary(r => r["key"].ToString(), r => r["text"].ToString());
            Assert.Equal(55, named.Count);
            Assert.Equal(new[] { "49", "50" }, new[] { "Ac2_Inst_Variable49", "Ac2_Inst_Variable50" }.Select(k => named[k]));
            Assert.Equal("Ac2_Inst_VariableAnimals49", variables.Tables["MDT"].Select("FieldName = 'Ac2_Inst_Variable49'")[0]["CaptionText"]);
        }

        [Fact]
        public void From813TheWaterHistoryReadsTheWaterOfTheWaterAndFeedRecords()
        {
            // The growth day comes with the main screen; the history reads up to it.
            m_farm.Read(2, 0);
            Assert.Equal(new[] { "1 210", "2 220", "3 230" }, m_farm.Read(2, 60).Tables["Data"].Rows.Cast<DataRow>().Select(r => $"{r["GrowthDay"]} {r["WaterDaily"]}"));
        }
    }
}
