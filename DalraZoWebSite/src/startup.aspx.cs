/*
 * Code-behind for an ASP.NET Web Forms page whose load handler does nothing.
 */
using System.Security.Principal;
using DalraZo.Contract.Enums;
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using DalraZo.Core.BaseClasses;

namespace DalraZo.WebSite
{
    public partial class startup : System.Web.UI.Page
    {
        /// <summary>
        /// ASP.NET calls this during each request's load stage; the empty body sets nothing.
        /// </summary>
        protected void Page_Load(object sender, EventArgs e)
        {

        }
    }
}
