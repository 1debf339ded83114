/*
 * Code-behind for an ASP.NET Web Forms page that does no work on load.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using DalraZo.Core.BaseClasses;

namespace DalraZo.WebSite
{
    public partial class GetServerTime : System.Web.UI.Page
    {
        /// <summary>
        /// ASP.NET calls this on each request's load stage; its body is empty.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {

        }
    }
}
