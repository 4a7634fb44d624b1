/*
 * Exposes RndvFrAu records through the inherited OData Get, checked by
 * RndvSpecConfigModuleOpenFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvFrAuController : EntityODataController<RndvSpecConfigModuleOpenFARAuthorizer, RndvFrAu>
    {
    }
}
