using System.Collections.Generic;
using DalraZo.Helpers.Services;
using Newtonsoft.Json;
using Xunit;

namespace DalraZoHelpers.Tests
{
    public class ServiceResponseTests
    {
        [Fact]
        public void ResponseEnvelopeTravelsAsJson()
        {
            var factory = new clsHelper_ServiceResponse<Dictionary<string, int>>.Factory();
            var sent = factory.CreateResponse(new Dictionary<string, int> { { "House1", 7 } });

            var received = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<Dictionary<string, int>>>(JsonConvert.SerializeObject(sent));

            Assert.True(received.isSucceed);
            Assert.Equal(7, received.reponseObj["House1"]);
        }

        [Fact]
        public void ExceptionAndSessionResponsesAreNotSucceeded()
        {
            var factory = new clsHelper_ServiceResponse<string>.Factory();
            var error = JsonConvert.DeserializeObject<clsHelper_ServiceResponse<string>>(JsonConvert.SerializeObject(factory.CreateExceptionResponse(5, "disk full")));
            Assert.False(error.isSucceed);
            Assert.Equal(5, error.ErrorObj.ErrorCode);
            Assert.Equal("disk full", error.exceptionMessage);
            Assert.False(factory.CreateNotInSessionResponse("login").isSucceed);
            Assert.False(factory.CreateNotAuthorizeResponse("no").isAuthorize);
        }
    }
}
