using System.IO;
using NET_Wrapper.Embedded;
using NMCCommon;
using Xunit;

namespace NETWrapper.Tests
{
    public class WrapperClassTests : IClassFixture<GatewayFixture>
    {
        private readonly GatewayFixture _fixture;

        public WrapperClassTests(GatewayFixture fixture)
        {
            _fixture = fixture;
        }

        [Fact]
        public void WrittenFileIsReadBackThroughTheGateway()
        {
            Directory.CreateDirectory(Path.Combine(_fixture.DataFolder, "5"));
            var written = new byte[] { 1, 2, 3, 4, 5, 6 };

            Assert.Equal(GwResult.GW_Ok, WrapperClass.Set("5", 0x03010000, 2, written));
            Assert.Equal(GwResult.GW_Ok, WrapperClass.Get("5", 0x03010000, 0, 8, out var read));
            Assert.Equal(new byte[] { 0, 0, 1, 2, 3, 4, 5, 6 }, read);

            Assert.Equal(GwResult.GW_Ok, WrapperClass.FileAttributes("5", 0x03010000, out var attributes));
            Assert.Equal(8u, FileAttributesExtensions.ByteArrayToStructure(attributes).bfa.size);
        }

        [Fact]
        public void DumpedAnswerMapsItsErrNumberToTheGwResult()
        {
            var result = WrapperClass.Get("9", 0x03010000, 0, 8, out var read);

            Assert.Equal(GwResult.GW_NOT_CONNECTED, result);
            Assert.Null(read);
        }
    }
}
