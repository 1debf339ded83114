using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Velvono.Interfaces;
using Velvono.Interfaces.Models;
using Xunit;

namespace RNBLEngine.Tests
{
    /// <summary>A rescan of some houses, as the gateway's InitializeVelvonoNet asks it (ReScanFarm, not a full one).</summary>
    public class RescanTests : IClassFixture<OneHouseFarm>
    {
        private readonly OneHouseFarm m_farm;

        public RescanTests(OneHouseFarm farm)
        {
            m_farm = farm;
        }

        private eRNBLResult ReadCurve()
        {
            m_farm.GetTable(2, 10, out eRNBLResult result);
            return result;
        }

        [Fact]
        public void ARescanOfAHouseThatDoesNotAnswerEndsWithItNotFoundAndTheOtherHousesStayReadable()
        {
            Assert.Equal(eRNBLResult.API_SUCCESS, ReadCurve());
            var ready = new ManualResetEvent(false);
            OnSiteControllersReadyEventHandler handler = (s, d) => ready.Set();
            m_farm.Engine.OnSiteControllersReady += handler;
            try
            {
                // house 6 is on the line, house 9 is not
                m_farm.Engine.ReScanFarm(new List<int> { 6, 9 }, false);
                Assert.True(ready.WaitOne(60000), "the rescan did not end");
            }
            finally
            {
                m_farm.Engine.OnSiteControllersReady -= handler;
            }
            Assert.Equal(new[] { 2, 6 }, m_farm.SiteControllers.Keys.OrderBy(k => k));
            lock (m_farm.Scan)
                Assert.Contains(m_farm.Scan, s => s.intHouseNumber == 9 && s.eScanUpdateType == eScanUpdateType.PING
                    && s.eScanUpdateResult == eScanUpdateResult.FAILED && s.eScanUpdateMessage == eScanUpdateMessage.CONTROLLER_NOT_FOUND);
            // the house that was read before the rescan is read again at once
            Assert.Equal(eRNBLResult.API_SUCCESS, ReadCurve());
        }

        [Fact]
        public void ARescanOfTheHousesAlreadyLoadedPingsThemAgain()
        {
            int before;
            lock (m_farm.Scan) before = m_farm.Scan.Count;
            var ready = new ManualResetEvent(false);
            OnSiteControllersReadyEventHandler handler = (s, d) => ready.Set();
            m_farm.Engine.OnSiteControllersReady += handler;
            try
            {
                m_farm.Engine.ReScanFarm(new List<int> { 2 }, false);
                Assert.True(ready.WaitOne(60000), "the rescan did not end");
            }
            finally
            {
                m_farm.Engine.OnSiteControllersReady -= handler;
            }
            lock (m_farm.Scan)
                Assert.Contains(m_farm.Scan.Skip(before), s => s.intHouseNumber == 2 && s.eScanUpdateType == eScanUpdateType.PING);
            Assert.Equal(eRNBLResult.API_SUCCESS, ReadCurve());
        }
    }
}
