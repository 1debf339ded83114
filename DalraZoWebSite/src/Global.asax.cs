/*
 * Connects the ASP.NET application lifecycle to the shared clsGlobals state and configures SignalR
 * through OWIN. Startup initializes the globals and logs unhandled domain exceptions, and shutdown
 * ends them. Each request may switch to read-only session state and is passed to the gateway
 * activation check. SignalR setup branches on the runtime mode.
 */
using System;
using System.Web;
using System.Web.Security;
using DalraZo.Core.BaseClasses;
using DalraZo.Helpers.Logger;
using Microsoft.Owin;
using Owin;
using DalraZo.Contract.Enums;

namespace DalraZo.WebSite
{
    public class Global : System.Web.HttpApplication
    {
        protected void Application_Start(object sender, EventArgs e)
        {
            // Init runs before the handler is attached, so any logging through
            // clsGlobals.LogManagerObj comes after Init.
            clsGlobals.Init();
            AppDomain.CurrentDomain.UnhandledException += CurrentDomain_UnhandledException;
        }

        void CurrentDomain_UnhandledException(object sender, UnhandledExceptionEventArgs e)
        {
            Exception ex = e.ExceptionObject as Exception;

            if (ex != null)
            {
                // When there is a wrapped exception, only the inner one is logged and the outer
                // wrapper is dropped.
                if (ex.InnerException != null)
                {
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex.InnerException);
                }
                else
                {
                    clsGlobals.LogManagerObj.AddExceptionMessageToLog(ex);
                }
            }

        }

        protected void Session_Start(object sender, EventArgs e)
        {
        }

        protected void Application_BeginRequest(Object sender, EventArgs e)
        {
            // Read-only session state lets concurrent requests to this service read the session
            // without taking its exclusive lock.
            if (Request.Path.Contains("AllServices.svc"))
                System.Web.HttpContext.Current.SetSessionStateBehavior(System.Web.SessionState.SessionStateBehavior.ReadOnly);

            clsGlobals.CheckGatewayActivation(System.Web.HttpContext.Current);
        }

        protected void Application_AuthenticateRequest(Object sender, EventArgs e)
        {
        }

        protected void Application_Error(object sender, EventArgs e)
        {
            clsGlobals.LogManagerObj.AddExceptionMessageToLog(System.Web.HttpContext.Current.Server.GetLastError());

            // Client-disconnect errors are still logged above but are then cleared, and any
            // failure during the check is swallowed.
            try
            {
                if (System.Web.HttpContext.Current.Server.GetLastError() != null)
                {
                    if (System.Web.HttpContext.Current.Server.GetLastError().Message.StartsWith("The client disconnected"))
                    {
                        //If error messages is "The client disconnected", clear the error. It can be Error in Producing response stage
                        //Clear the error from the server
                        Server.ClearError();
                    }
                }
            }
            catch
            {
            }
        }

        protected void Session_End(object sender, EventArgs e)
        {
        }

        protected void Application_End(object sender, EventArgs e)
        {
            clsGlobals.EndApplication();
        }
    }

    /// <summary>
    /// OWIN calls Configuration with the application builder.
    /// </summary>
    public class SignalRStartup
    {
        public void Configuration(IAppBuilder app)
        {
            // In WebSite mode, SignalR's shared JSON serializer is adjusted before InitSignalr
            // does the mapping. Other modes use the default MapSignalR route.
            if (DalraZo.Contract.clsMngStat_AppSettings.RuntimeMode == eRuntimeModes.WebSite)
            {
                DalraZo.WebSite.clsGlobals.InitWebMode();
                Newtonsoft.Json.JsonSerializer jsonSerializer = (Newtonsoft.Json.JsonSerializer)Microsoft.AspNet.SignalR.GlobalHost.DependencyResolver.GetService(typeof(Newtonsoft.Json.JsonSerializer));
                // No $type metadata is written or read. Self-referencing object graphs are skipped
                // instead of throwing.
                jsonSerializer.TypeNameHandling = Newtonsoft.Json.TypeNameHandling.None;
                jsonSerializer.DateTimeZoneHandling = Newtonsoft.Json.DateTimeZoneHandling.Unspecified;
                jsonSerializer.ReferenceLoopHandling = Newtonsoft.Json.ReferenceLoopHandling.Ignore;
                DalraZo.Core.BaseClasses.clsMngIns_GatewaysRequests_Web.Instace.InitSignalr(app);
            }
            else
            {
                app.MapSignalR();
            }
        }
    }
}
