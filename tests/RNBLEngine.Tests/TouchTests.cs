using Xunit;

namespace RNBLEngine.Tests
{
    /// <summary>Touch mode: the engine on one controller, started by InitializeTouch, with its keep-alive.</summary>
    public class TouchTests : IClassFixture<TouchFarm>
    {
        private readonly TouchFarm m_farm;

        public TouchTests(TouchFarm farm)
        {
            m_farm = farm;
        }

        [Fact]
        public void InitializeTouchLoadsItsOneControllerAndKeepsAlive()
        {
            Assert.Equal(2, m_farm.TouchController.ControllerID);
            Assert.Equal("cControl_AC2000Broiler", m_farm.TouchController.ClassName);
            int keepAlives = m_farm.KeepAlives;
            System.Threading.Thread.Sleep(2500);
            Assert.True(m_farm.KeepAlives > keepAlives);
        }
    }

    /// <summary>Touch mode on an Irrigation: it loads (its program data read, its units from it) and gives its menu.</summary>
    public class IrrigationTouchTests : IClassFixture<IrrigationTouchFarm>
    {
        private readonly IrrigationTouchFarm m_farm;

        public IrrigationTouchTests(IrrigationTouchFarm farm)
        {
            m_farm = farm;
        }

        [Fact]
        public void InitializeTouchLoadsTheIrrigationAndGivesItsMenu()
        {
            Assert.Equal("cControl_Irrigation", m_farm.TouchController.ClassName);
            Assert.Contains(m_farm.Layout(7).SubMenus, m => m.MenuName == "Programs");
        }
    }
}
