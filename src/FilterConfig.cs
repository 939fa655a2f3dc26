/*
 * Registers MVC's HandleErrorAttribute as a global filter for unhandled exceptions in controller
 * actions.
 */
using System.Web;
using System.Web.Mvc;

namespace Tracking
{
    public class FilterConfig
    {
        public static void RegisterGlobalFilters(GlobalFilterCollection filters)
        {
            filters.Add(new HandleErrorAttribute());
        }
    }
}
