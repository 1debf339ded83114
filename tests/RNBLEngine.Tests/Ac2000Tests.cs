using System;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Linq;
using System.Threading;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using Xunit;

namespace RNBLEngine.Tests
{
    /// <summary>
    /// The AC2000 broiler (2) and breeder (3) of Farm.cs at 7.5.0 with tables of their own, and a broiler (4) and a breeder (5)
    /// at 8.12.0, whose main screen (50) is version 5 with its six temperature sensors; all big endian.
    /// </summary>
    public class Ac2000Farm : Farm
    {
        public Ac2000Farm() : base(eInterfaceConfiguration.Unique, new List<int> { 2, 3, 4, 5 })
        {
        }

        public static byte[] BigEndian(params short[] values) => values.SelectMany(v => BitConverter.GetBytes(v).Reverse()).ToArray();

        static byte[] Single(float value) => BitConverter.GetBytes(value).Reverse().ToArray();

        protected override void LayMore()
        {
            // The main screen (50: six status bytes, then growth day 3), the flock number (25) and new-flock flag (53), the temperature history (58: minimum,
            // average, maximum in hundredths a day, days 1 to 3) and the alarm history (62: 99 records of code, alarm, day, minutes
            // since midnight and a spare byte; alarm 12 on day 3 at 14:05, alarm 7 on day 2 at 10:00).
            byte[] alarms = new byte[99 * 8];
            new byte[] { 1 }.Concat(BigEndian(12, 3, 14 * 60 + 5)).Concat(new byte[] { 0, 1 }).Concat(BigEndian(7, 2, 10 * 60)).ToArray().CopyTo(alarms, 0);
            // The broiler's last weights (76: 100 Singles a scale; scale 1 weighed 2500 and 2600, scale 2 3100) with their pointers (78:
            // an Int32 a scale), its last 24 hours (63: temperature, humidity, water pulses, feed, ammonia an hour) with the water pulse
            // (27: a Single, 2.5); the breeder's female and male mortality (66, 67: an Int16 a day from day 0).
            byte[] weights = new byte[800];
            new[] { 2500f, 2600f }.SelectMany(Single).ToArray().CopyTo(weights, 0);
            Single(3100f).CopyTo(weights, 400);
            byte[] last24 = Enumerable.Range(0, 24).SelectMany(h => Single(20).Concat(Single(60)).Concat(BigEndian((short)(10 + h))).Concat(new byte[8])).ToArray();
            foreach (var unit in new[] { Tuple.Create(2, "AC2000Broiler", (byte)7), Tuple.Create(3, "AC2000Breeder", (byte)9) })
                Lay(unit.Item1, unit.Item2, new Dictionary<int, byte[]>
                {
                    { 50, new byte[6].Concat(BigEndian(3)).Concat(new byte[30]).ToArray() }, { 25, new[] { unit.Item3 } }, { 53, new byte[1] },
                    { 58, BigEndian(2000, 2150, 2300, 2010, 2160, 2310, 2020, 2170, 2320) }, { 62, alarms },
                    { 76, weights }, { 78, BigEndian(0, 2, 0, 1) }, { 63, last24 }, { 27, Single(2.5f) }, { 66, BigEndian(4, 5, 6, 7) }, { 67, BigEndian(1, 2, 3, 4) }
                });
            // From 8.12 the main screen (version 5, 53 bytes) ends with the six sensors: here sensor 5 reads 21.50, sensor 6 23.75.
            byte[] mainScreen = new byte[41].Concat(BigEndian(2000, 2050, 2100, 2125, 2150, 2375)).ToArray();
            // Every other command of the family's 7.02 section laid at its size, zero-filled, and the histories (58-83) at 2400 bytes.
            var db = System.Xml.Linq.XDocument.Load(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "DB", "ControllersCommands.DB")).Root;
            foreach (var unit in new[] { Tuple.Create(2, "AC2000_BROILER"), Tuple.Create(3, "AC2000_BREEDER") })
                foreach (var size in db.Element(unit.Item2).Element("Version_0702").Elements().ToDictionary(c => (int)c.Element("ID"), c => (int)c.Element("Size"))
                    .Concat(Enumerable.Range(58, 26).Select(c => new KeyValuePair<int, int>(c, 2400))))
                {
                    string file = Path.Combine(FarmFolder, unit.Item1.ToString(), size.Key + ".bin");
                    byte[] table = File.Exists(file) ? File.ReadAllBytes(file) : new byte[0];
                    if (table.Length < size.Value) File.WriteAllBytes(file, table.Concat(new byte[size.Value - table.Length]).ToArray());
                }
            var version812 = ControllerSimulator.Farm.Version(0, 0, 8, 12, 0, true);
            Lay(4, "AC2000Broiler", new Dictionary<int, byte[]> { { 1, version812 }, { 50, mainScreen }, { 63, last24.Take(300).ToArray() }, { 27, Single(2.5f) } });
            Lay(5, "AC2000Breeder", new Dictionary<int, byte[]> { { 1, version812 }, { 50, mainScreen } });
        }
    }

    /// <summary>The AC2000's tables through RNBLEngine's IRNBLEngine, as the web site calls it.</summary>
    public class Ac2000Tests : IClassFixture<Ac2000Farm>
    {
        private readonly Ac2000Farm m_farm;

        public Ac2000Tests(Ac2000Farm farm)
        {
            m_farm = farm;
        }

        private static string[] Column(DataSet data, string column) => data.Tables["Data"].Rows.Cast<DataRow>().Select(r => r[column].ToString()).ToArray();

        [Fact]
        public void TheBroilerAndBreederListTheirTablesAndReadAlarmManagementAndHistoryTables()
        {
            foreach (var house in new[] { Tuple.Create(2, "7"), Tuple.Create(3, "9") })
            {
                clsMenuItem menu = m_farm.Layout(house.Item1);
                Assert.Subset(new HashSet<string>(menu.SubMenus.Select(m => m.MenuName)), new HashSet<string> { "Control", "Management", "History", "Installation", "Test", "Service" });
                Assert.Contains(menu.SubMenus.SelectMany(m => m.SubMenus), m => m.ID == 87 && m.MenuName == "Alarm History");
                Assert.DoesNotContain(menu.SubMenus.SelectMany(m => m.SubMenus), m => m.ID == 49);

                // The growth day comes with the main screen; the histories read up to it.
                m_farm.Read(house.Item1, 0);
                Assert.Equal(new[] { "3 14:05 Alarm_List_12 12", "2 10:00 Alarm_List_7 7" },
                    m_farm.Read(house.Item1, 87).Tables["Data"].Rows.Cast<DataRow>().Select(r => $"{r["GrowthDay"]} {r["Time"]} {r["Message"]} {r["Code"]}").ToArray());
                Assert.Equal(new[] { "Flock_Number " + house.Item2, "Flock_NewFlock 0" }, m_farm.Read(house.Item1, 25).Tables["Data"].Rows.Cast<DataRow>().Select(r => r["key"] + " " + r["text"]).ToArray());
                DataSet history = m_farm.Read(house.Item1, 58);
                Assert.Equal(new[] { "1", "2", "3" }, Column(history, "GrowthDay"));
                Assert.Equal(new[] { "21.5", "21.6", "21.7" }, Column(history, "AverageValue"));
            }

            // The broiler's flock grid's metadata, its columns named as the site (DalraZoCore) reads them.
            Assert.NotNull(m_farm.Read(2, 1025).Tables["MDT"].Columns["KeyPadTitle"]);
        }

        [Fact]
        public void EachMenuHandsTheTablesItNamesAfterItsOwnOnToIt()
        {
            // Last 100 Weights reads as far as the pointers (78) say, newest first; Last 24 Hours gives the water in the pulse's units (27).
            DataSet weights = m_farm.Read(2, 1076);
            Assert.Equal(new[] { "2.6", "2.5" }, Column(weights, "Last100_Scale1Weight"));
            Assert.Equal(new[] { "3.1", "" }, Column(weights, "Last100_Scale2Weight"));
            Assert.Equal(new[] { "25", "28" }, Column(m_farm.Read(2, 63), "Water").Take(2));

            // Female/Male Mortality saves the day's totals through the update commands (66 and 67), each an Int16 at the start.
            DataSet mortality = m_farm.Read(3, 4066);
            mortality.Tables["Data"].Rows[1]["text"] = 16;
            mortality.Tables["Data"].Rows[3]["text"] = 9;
            eRNBLResult saved = eRNBLResult.API_NULL_RESULT;
            var done = new ManualResetEvent(false);
            m_farm.Engine.Save(new SaveCallArguments(Guid.NewGuid().ToString(), "test", 3, 0, 4066, mortality, 1, (res, h, r, m, id) => { saved = res; done.Set(); }));
            Assert.True(done.WaitOne(30000), "no Save callback");
            Assert.Equal(eRNBLResult.API_SUCCESS, saved);
            Assert.Equal(Ac2000Farm.BigEndian(16, 5, 6, 7), m_farm.Table(3, 66).Take(8));
            Assert.Equal(Ac2000Farm.BigEndian(9, 2, 3, 4), m_farm.Table(3, 67).Take(8));
        }

        [Fact]
        public void EveryPageOfBothMenusAnswersItsTable()
        {
            // All but the pages the README names: the gateway's own (System), the breeder's own pages on the broiler, and the
            // broiler's mortality and animal count on the breeder (NewHistoryMortality.vb:212); one menu serves both families.
            var named = new Dictionary<int, int[]> { [2] = new[] { 100901, 100902, 4066, 5066, 77, 79 }, [3] = new[] { 100901, 100902, 1066, 3066 } };
            foreach (int house in named.Keys)
            {
                m_farm.Read(house, 0);
                Assert.Empty(m_farm.Layout(house).SubMenus.SelectMany(m => m.SubMenus).Where(page => !named[house].Contains(page.ID))
                    .Where(page => { m_farm.GetTable(house, page.ID, out eRNBLResult result); return result != eRNBLResult.API_SUCCESS; }).Select(page => page.MenuName).ToList());
            }
        }

        [Fact]
        public void AHistoryReadWhoseLaterBlockIsRefusedEndsWithAnErrorAndTheHouseReadsOn()
        {
            // House 4's last 24 hours hold 300 of their 432 bytes: the first block comes, the next is refused.
            m_farm.GetTable(4, 63, out eRNBLResult result);
            Assert.Equal(eRNBLResult.API_ERROR, result);
            // The house reads on, and another house's history too (the read let the engine's history mutex go).
            m_farm.Read(4, 0);
            m_farm.Read(2, 58);
        }

        [Fact]
        public void FromVersion812EachTemperatureSensorShowsUnderItsOwnKey()
        {
            foreach (int house in new[] { 4, 5 })
            {
                DataTable general = m_farm.Read(house, 0).Tables["General"];
                Func<string, string> value = key => general.Select($"ParameterKeyName = '{key}'")[0]["ParameterValue"].ToString();
                Assert.Equal(new[] { "21.5", "23.75" }, new[] { value("Temperature_Sensor_5"), value("Temperature_Sensor_6") });
            }
        }
    }
}
