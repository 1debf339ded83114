/*
 * Route handler that gives each routed request a new clsLittleBirdFeedCastHttpHandler, which reads
 * its method name from the route data.
 */
using System.Web;
using System.Web.Routing;

namespace DalraZo.GatewayBL
{
    public class clsLittleBirdFeedCastRouteHandler : IRouteHandler
    {
        public IHttpHandler GetHttpHandler(RequestContext requestContext)
        {
            return new clsLittleBirdFeedCastHttpHandler();
        }
    }
}
