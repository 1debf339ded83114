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
}
