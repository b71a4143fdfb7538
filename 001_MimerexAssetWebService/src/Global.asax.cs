/*
 * Hooks the ASP.NET application lifetime: the API helper is set up once when the application
 * starts and released when it ends, while the session, request, authentication and error handlers
 * do nothing.
 */
using System;
using System.Web;
using Mimerex.AssetWebService;
using System.Web.SessionState;

namespace Mimerex.AssetWebService
{
    public class Global : System.Web.HttpApplication
    {

        protected void Application_Start(object sender, EventArgs e)
        {
            ApiUtils.InitAPI();
        }

        protected void Session_Start(object sender, EventArgs e)
        {

        }

        protected void Application_BeginRequest(object sender, EventArgs e)
        {
        }

        protected void Application_AuthenticateRequest(object sender, EventArgs e)
        {

        }

        protected void Application_Error(object sender, EventArgs e)
        {
        }

        protected void Session_End(object sender, EventArgs e)
        {

        }

        protected void Application_End(object sender, EventArgs e)
        {
            // Pairs with InitAPI in Application_Start and runs once when the application shuts
            // down.
            ApiUtils.DisposeAPI();
        }
    }
}
