/*
 * Supplies the filters for an action, taken from its controller and from the action itself, in the
 * order defined by CustomFilterInfo. configuration is only checked for null; no filters are read
 * from it.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Http.Filters;

namespace RnD.Security.Filters
{
    public class CustomFilterProvider : IFilterProvider
    {

        public IEnumerable<FilterInfo> GetFilters(HttpConfiguration configuration, HttpActionDescriptor actionDescriptor)
        {
            if (configuration == null) throw new ArgumentNullException("Configuration is null");
            if(actionDescriptor == null) throw new ArgumentNullException("ActionDescriptor is null");
            IEnumerable<CustomFilterInfo> actionFilters = actionDescriptor.GetFilters()
                ?.Select(i => new CustomFilterInfo(i, FilterScope.Action));
            IEnumerable<CustomFilterInfo> controllerFilters = actionDescriptor.ControllerDescriptor.GetFilters()
                ?.Select(i => new CustomFilterInfo(i, FilterScope.Controller));
            // Controller filters are concatenated first and OrderBy is stable, so among equally
            // ranked filters the controller ones still come before the action ones.
            return controllerFilters.Concat(actionFilters).OrderBy(i => i)
                .Select(i => i.ConvertToFilterInfo());
        }
    }
}
