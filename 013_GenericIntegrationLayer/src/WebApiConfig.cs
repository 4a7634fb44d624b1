/*
 * Sets up Web API and OData for the service at start-up. Register maps attribute routes and the
 * plain api route, and enables the OData query options with a configurable $top limit. It builds
 * the EDM model through OpcenterModelBuilder and swaps in a custom entity-set routing convention.
 * It then maps the "odata" route with OpcenterBatchHandler, so batches get their own
 * authentication and transactions. Finally it adds the exception filter and the authentication
 * filters and finalises the configuration. The filter setup replaces the default action filter
 * provider with CustomFilterProvider.
 */
namespace GenericIntegrationLayer
{
    using GenericIntegrationLayer.Helpers.Custom;
    using GenericIntegrationLayer.Helpers.ModelBuilders;
    using RALSATO.Common.Helpers.Constants;
    using RALSATO.Helpers;
    using RALSATO.Helpers.Custom;
    using Microsoft.AspNet.OData.Batch;
    using Microsoft.AspNet.OData.Builder;
    using Microsoft.AspNet.OData.Extensions;
    using Microsoft.AspNet.OData.Routing;
    using Microsoft.AspNet.OData.Routing.Conventions;
    using RnD.Security.Filters;
    using System.Collections.Generic;
    using System.Configuration;
    using System.Linq;
    using System.Web.Http;
    using System.Web.Http.Filters;

    public static class WebApiConfig
    {
        public static void Register(HttpConfiguration config)
        {
            config.MapHttpAttributeRoutes();
            // Web API routes
            config.Routes.MapHttpRoute(
                name: "DefaultApi",
                routeTemplate: "api/{controller}/{id}",
                defaults: new { id = RouteParameter.Optional }
            );

            // These options apply to every OData query, and MaxTop gets null when no valid limit
            // is configured.
            config.Select()
                .Expand()
                .Filter()
                .OrderBy()
                .Count()
                .MaxTop(GetMaximumTopFromAppConfigOrDefault());

            ODataModelBuilder modelBuilder = new ODataConventionModelBuilder();
            OpcenterModelBuilder.BuildModel(modelBuilder);
            var model = modelBuilder.GetEdmModel();

            // The route name passed here must match the name used in MapODataServiceRoute below.
            var conventions = ODataRoutingConventions.CreateDefaultWithAttributeRouting("ODataRoute", config);
            // The replacement goes into the same slot because conventions are tried in list order.
            ReplaceConvention<EntitySetRoutingConvention>(conventions, new CustomEntitySetRoutingConvention());

            OpcenterBatchHandler batchHandler = new OpcenterBatchHandler(GlobalConfiguration.DefaultServer);
            config.MapODataServiceRoute(
                "ODataRoute",
                "odata",
                model,
                new DefaultODataPathHandler(),
                conventions,
                batchHandler);

            config.Filters.Add(new OpcenterExceptionFilterAttribute());
            ConfigureAuthenticationFilters(config);
            // EnsureInitialized runs last so that the routes, filters and services registered
            // above are all in place when the configuration is built.
            config.EnsureInitialized();
        }

        private static void ReplaceConvention<T>(IList<IODataRoutingConvention> conventions, IODataRoutingConvention conventionToInsert)
        {
            // A convention of type T must be present: if none is found, IndexOf returns -1 and
            // Insert rejects that index.
            var convention = conventions.FirstOrDefault(x => x is T);
            var index = conventions.IndexOf(convention);
            conventions.Remove(convention);
            conventions.Insert(index, conventionToInsert);
        }

        private static void ConfigureAuthenticationFilters(HttpConfiguration config)
        {
            config.Filters.AddRange(RALSATOAuthenticationHelper.GetFilters());
            config.Services.Add(typeof(IFilterProvider), new CustomFilterProvider());
            var providers = config.Services.GetFilterProviders();
            // The custom provider is added before the default ActionDescriptorFilterProvider is
            // removed. First throws if the default provider is not registered.
            var defaultprovider = providers.First(i => i is ActionDescriptorFilterProvider);
            config.Services.Remove(typeof(IFilterProvider), defaultprovider);
        }

        private static int? GetMaximumTopFromAppConfigOrDefault()
        {
            // The setting is returned only if it exists and parses as an integer. For example
            // "500" gives 500, while "abc" or a missing key gives null.
            int maximumTopDefault = 0;
            if (ConfigurationManager.AppSettings.AllKeys.Any(x => x == AppSettings.MAX_ODATA_TOP))
            {
                string maximumTop = ConfigurationManager.AppSettings[AppSettings.MAX_ODATA_TOP];
                if (int.TryParse(maximumTop, out maximumTopDefault))
                {
                    return maximumTopDefault;
                }
            }

            return null;
        }
    }
}
