using System;
using System.Collections.Generic;
using System.Data;
using System.Linq;
using System.Threading;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using Xunit;

namespace RNBLEngine.Tests
{
    /// <summary>
    /// Send-to-all, the operator's confirmations, house info and languages, and shutdown, through RNBLEngine's
    /// IRNBLEngine as the gateway (DalraZoCore) calls them, on a farm of their own (Farm.cs).
    /// </summary>
    public class OperatorTests : IClassFixture<Farm>
    {
        private readonly Farm m_farm;

        public OperatorTests(Farm farm)
        {
            m_farm = farm;
        }

        private static bool Eventually(Func<bool> condition, int milliseconds = 20000)
        {
            for (var until = DateTime.Now.AddMilliseconds(milliseconds); DateTime.Now < until; Thread.Sleep(100))
                if (condition()) return true;
            return condition();
        }

        [Fact]
        public void SendToAllWritesTheBroilersCurveAndRefusesTheBreeder()
        {
            DataSet data = m_farm.GetTable(2, 10, out _);
            data.Tables["Data"].Rows[0]["Heat"] = 25.5;

            var statuses = new List<(int, eRNBLResult, string)>();
            OnSendToAllStatusEventHandler handler = (s, h, res, err) => { lock (statuses) statuses.Add((h, res, err)); };
            m_farm.Engine.OnSendToAllStatus += handler;
            try
            {
                eRNBLResult accepted = eRNBLResult.API_NULL_RESULT;
                var done = new ManualResetEvent(false);
                m_farm.Engine.SendToAll(new SendToAllCallArguments(Guid.NewGuid().ToString(), "test", 2, new List<int> { 2, 3 }, 10, data, 1, (res, h, r, m, id) => { accepted = res; done.Set(); }));
                Assert.True(done.WaitOne(20000), "no SendToAll callback");
                Assert.Equal(eRNBLResult.API_SUCCESS, accepted);
                // The breeder is another controller type; the broiler gets the table.
                Assert.True(Eventually(() => { lock (statuses) return statuses.Any(t => t.Item1 == 2); }), "no send-to-all status of house 2");
                lock (statuses)
                {
                    Assert.Contains((3, eRNBLResult.API_ERROR, "LangKey_SendToAllErr_TypeDiff||3"), statuses);
                    Assert.Contains((2, eRNBLResult.API_SUCCESS, "Transmit Data Success"), statuses);
                }
                Assert.Equal(Farm.Curve(new float[] { 1, 30, 25.5f, 32 }, new float[] { 7, 28, 26, 30 }), m_farm.Table(2, 10));
                m_farm.Engine.CancelSendToAll(new CancelSendToAllCallArguments("test", 2, 10, 1));
            }
            finally
            {
                m_farm.Engine.OnSendToAllStatus -= handler;
            }
        }

        [Fact]
        public void TheOperatorsConfirmationsAreWrittenToThePlatinum()
        {
            m_farm.Engine.ConfirmTempReminder(1);
            m_farm.Engine.ConfirmWarning(1);
            m_farm.Engine.ConfirmSwitchChanges(1);
            // Each confirmation reads its table and writes it back.
            foreach (int command in new[] { 265, 319, 262 })
                Assert.True(Eventually(() => m_farm.RequestsFor(1, command).Any(r => r.Contains("direction UPDATE_CONTROLLER_DATA"))), "no write of table " + command);
        }

        [Fact]
        public void GetHouseInfoDescribesEachControllerAndTheLanguagesAreListed()
        {
            Dictionary<string, string> platinum = m_farm.Engine.GetHouseInfo(1), broiler = m_farm.Engine.GetHouseInfo(2);
            Assert.Equal("PLATINUM_PLUS_PRO_BROILER_PRECISION", platinum["ControllerType"]);
            Assert.Equal("8.01r00", platinum["ControllerVersion"]);
            Assert.Equal("AC2000_BROILER", broiler["ControllerType"]);
            Assert.Equal("7.05r00", broiler["ControllerVersion"]);

            Dictionary<string, int> languages = m_farm.Engine.GetSupportedLanguages();
            Assert.Equal(1, languages["ENGLISH"]);
            Assert.DoesNotContain(languages.Values, v => v == 0);
        }
    }

    /// <summary>Shutdown: the engine lets go of the line, and the stand-in hears no more from it.</summary>
    public class ShutdownTests : IClassFixture<TouchFarm>
    {
        private readonly TouchFarm m_farm;

        public ShutdownTests(TouchFarm farm)
        {
            m_farm = farm;
        }

        private int ReadCurve()
        {
            int before = m_farm.RequestsFor(2, 10).Length;
            var done = new ManualResetEvent(false);
            m_farm.Engine.GetTable(new GetTableCallArguments(Guid.NewGuid().ToString(), "test", 2, 0, 10, 1, (res, h, r, m, id, ds) => done.Set(), true));
            done.WaitOne(5000);
            Thread.Sleep(500);
            return m_farm.RequestsFor(2, 10).Length - before;
        }

        [Fact]
        public void ShutdownStopsTalkingToTheController()
        {
            Assert.True(ReadCurve() > 0, "the table is read from the controller");
            Assert.True(m_farm.Engine.Shutdown());
            Assert.Equal(0, ReadCurve());
        }
    }
}
