/*
 * Registers the global MVC filters, then routes controller/action URLs, with the action defaulting
 * to Index.
 */
using System.Web;
using System.Web.Mvc;
using System.Web.Routing;

namespace Tracking
{
    public class Global : HttpApplication
    {
        protected void Application_Start()
        {
            FilterConfig.RegisterGlobalFilters(GlobalFilters.Filters);
            RouteTable.Routes.MapRoute("Default", "{controller}/{action}", new { action = "Index" });
        }
    }
}
