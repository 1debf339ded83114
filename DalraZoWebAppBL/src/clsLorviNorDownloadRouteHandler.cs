/*
 * Serves file downloads through ASP.NET routing. The route handler gives each request a new
 * clsLorviNorDownloadHttpHandler, which reads the version route value, asks the web database
 * object for the matching file and streams it as an attachment. If the version is blank, no file
 * is found, or the file no longer exists on disk, it answers 404 with a short text body.
 */
using System.IO;
using System.Web;
using System.Web.Routing;
using DalraZo.Contract.LorviNorMessages;
using DalraZo.Core.BaseClasses;

namespace DalraZo.WebAppBL
{
    public class clsLorviNorDownloadRouteHandler : IRouteHandler
    {
        public IHttpHandler GetHttpHandler(RequestContext requestContext)
        {
            return new clsLorviNorDownloadHttpHandler();
        }
    }

    class clsLorviNorDownloadHttpHandler : IHttpHandler
    {
        public void ProcessRequest(HttpContext prmContext)
        {
            FileInfo file = null;

            // ToString throws NullReferenceException when the route has no version value, so the
            // route must always supply one.
            var version = prmContext.Request.RequestContext.RouteData.Values["version"].ToString();
            if (!string.IsNullOrWhiteSpace(version))
                file = clsMngIns_GatewaysRequests_Web.Instace.WebDBObj.GetAvailableLorviNorFile(version);
            
            if (file != null && file.Exists)
            {
                prmContext.Response.Clear();
                prmContext.Response.ClearHeaders();
                prmContext.Response.ClearContent();
                // The file name is sent unquoted, so browsers save it under the name it has on
                // disk.
                prmContext.Response.AddHeader("Content-Disposition", "attachment; filename=" + file.Name);
                prmContext.Response.AddHeader("Content-Length", file.Length.ToString());
                prmContext.Response.ContentType = "text/plain";
                prmContext.Response.Flush();
                // TransmitFile writes the file straight to the response without loading it into
                // memory first.
                prmContext.Response.TransmitFile(file.FullName);
                prmContext.Response.Flush();
            }
            else
            {
                //if file not found
                prmContext.Response.Clear();
                prmContext.Response.ClearHeaders();
                prmContext.Response.ClearContent();
                prmContext.Response.ContentType = "text/plain";
                prmContext.Response.StatusCode = 404;
                prmContext.Response.Write("file not found.");
                prmContext.Response.Flush();
            }
            
            // Both branches end here: further output is suppressed, and CompleteRequest skips the
            // remaining pipeline events so nothing else writes to the response.
            prmContext.Response.SuppressContent = true;
            prmContext.ApplicationInstance.CompleteRequest();
        }
        
        /// <summary>
        /// The handler keeps no instance state, so ASP.NET can reuse one instance for many
        /// requests.
        /// </summary>
        public bool IsReusable { get { return true; } }
    }
}
