/*
 * Exposes RndvScLo entities through the generic OData base controller, adding no actions.
 */
using RALSATO.Helpers.FARAuthorizer;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScLoController : EntityODataController<RndvScOpenFARAuthorizer, RndvScLo>
    {
    }
}
