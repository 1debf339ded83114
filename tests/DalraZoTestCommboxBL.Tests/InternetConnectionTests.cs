using DalraZo.TestCommbox.BL.TestTypes;
using Xunit;

namespace DalraZo.TestCommbox.BL.Tests
{
    public class InternetConnectionTests
    {
        [Fact]
        public void InternetTestPassesWhenTheAddressAnswersAndFailsWhenNothingListens()
        {
            string closedUrl;
            using (var server = new LocalHttpServer((path, body) => "ok"))
            {
                var group = new TestableGroup(2, "AP_CommboxTest_InternetConnection_Name", "AP_CommboxTest_InternetConnection", true);
                var test = new TestInternetConnection(1, null, group, server.BaseUrl);
                Assert.True(test.RunTest());
                Assert.Empty(test.lstValidations);
                closedUrl = server.BaseUrl;
            }

            var offline = new TestInternetConnection(2, null, null, closedUrl);
            Assert.False(offline.RunTest());
            Assert.Equal("AP_TestCommbox_InternetConnectionFaild", offline.lstValidations[0].MessageLanguageKey);
        }
    }
}
