/*
 * Overrides OData entity-set action selection for three kinds of request. Any PATCH goes to an
 * action named "Patch" after its route values are replaced by the key segment's name/value pairs.
 * Key-bound actions are matched to the action-map entry named after the operation segment.
 * Key-bound functions get the key route values and then fall back to the base convention, as do
 * all other requests.
 */
namespace GenericIntegrationLayer.Helpers.Custom
{
    using System.Linq;
    using Microsoft.AspNet.OData.Routing;
    using Microsoft.AspNet.OData.Routing.Conventions;
    using Microsoft.OData.UriParser;
    using ODataPath = Microsoft.AspNet.OData.Routing.ODataPath;
    using System.Net.Http;
    using System.Web.Http.Controllers;

    public class CustomEntitySetRoutingConvention : EntitySetRoutingConvention
    {
        public override string SelectAction(ODataPath odataPath, HttpControllerContext controllerContext, ILookup<string, HttpActionDescriptor> actionMap)
        {
            if (controllerContext.Request.Method.ToString() == "PATCH")
            {
                string action = "Patch";

                // Clean the ControllerContext
                controllerContext.RouteData.Values.Clear();

                // Add key segments as route values and ControllerContext
                AddKeySegmentsToControllerContext(odataPath, controllerContext);

                return action;
            }

            if (odataPath.PathTemplate == "~/entityset/key/action")
            {
                AddKeySegmentsToControllerContext(odataPath, controllerContext);
                string content = controllerContext.Request.Content.ReadAsStringAsync().Result;
                OperationSegment operationSegment = (OperationSegment)odataPath.Segments.FirstOrDefault(x => x as OperationSegment != null);
                // Returns the name of the action-map group that equals the operation identifier,
                // e.g. "ChangeStatus" for ~/RndvScPg(...)/ChangeStatus, or null if no action has
                // that name.
                return actionMap.FirstOrDefault(x => x.Key == operationSegment.Identifier).Key;
            }

            if (odataPath.PathTemplate == "~/entityset/key/function")
            {
                AddKeySegmentsToControllerContext(odataPath, controllerContext);
            }

            return base.SelectAction(odataPath, controllerContext, actionMap);
        }

        private static void AddKeySegmentsToControllerContext(ODataPath odataPath, HttpControllerContext controllerContext)
        {
            // Add key to the ControllerContext and route data
            KeySegment keySegment = (KeySegment)(odataPath.Segments.FirstOrDefault(x => x as KeySegment != null));
            // Each key name/value pair becomes a route value, e.g. SC, PG and PGNODE for a
            // composite key. The path must contain a key segment, and a name already in the route
            // values makes Add throw, which the PATCH branch avoids by clearing them first.
            foreach (var key in keySegment.Keys)
            {
                controllerContext.RouteData.Values.Add(key);
            }
        }

        /// <summary>
        /// Passes straight through, so controller selection stays the base convention's.
        /// </summary>
        public override string SelectController(ODataPath odataPath, HttpRequestMessage request)
        {
            return base.SelectController(odataPath, request);
        }
    }
}
