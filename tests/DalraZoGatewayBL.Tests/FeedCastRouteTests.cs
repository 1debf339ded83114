using System.IO;
using System.Text;
using System.Web;
using System.Web.Routing;
using DalraZo.Core;
using Xunit;

namespace DalraZo.GatewayBL.Tests
{
    public class FeedCastRouteTests
    {
        [Fact]
        public void TheFeedCastRouteHandsTheHousesToTheEngineApi()
        {
            var handler = new clsLittleBirdFeedCastRouteHandler();
            string body = "{\"Houses\":[{\"houseID\":3,\"bins\":[{\"binID\":1,\"feed_level\":40}]}]}";
            var output = new StringWriter();
            HttpContext context = new HttpContext(new PostRequest("FeedCast/update", body, output));
            var routeData = new RouteData();
            routeData.Values["method"] = "update";
            // what the routing module does on a matched route (the setter is not public under Mono)
            typeof(HttpRequest).GetProperty("RequestContext").GetSetMethod(true).Invoke(context.Request, new object[] { new RequestContext(new HttpContextWrapper(context), routeData) });

            handler.GetHttpHandler(context.Request.RequestContext).ProcessRequest(context);
            context.Response.Flush();

            Assert.Contains("\"isSuccess\":true", output.ToString());
            Assert.Equal(40, clsRNBLAPI_Gateway.DicLittleBirdHousesData[3].DicBins[1].FeedLevel);
        }

        /// <summary>A POST request as the web site's host hands it to a handler.</summary>
        private class PostRequest : System.Web.Hosting.SimpleWorkerRequest
        {
            private readonly byte[] body;

            public PostRequest(string prmPage, string prmBody, TextWriter prmOutput) : base(prmPage, string.Empty, prmOutput)
            {
                body = Encoding.UTF8.GetBytes(prmBody);
            }

            public override string GetHttpVerbName() { return "POST"; }
            public override byte[] GetPreloadedEntityBody() { return body; }
            public override bool IsEntireEntityBodyIsPreloaded() { return true; }
            public override string GetKnownRequestHeader(int index)
            {
                if (index == HeaderContentLength) return body.Length.ToString();
                if (index == HeaderContentType) return "application/json";
                return base.GetKnownRequestHeader(index);
            }
        }
    }
}
