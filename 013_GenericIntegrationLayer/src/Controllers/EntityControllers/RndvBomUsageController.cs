/*
 * Exposes RndvBomUsage records through the inherited OData Get, checked by
 * RndvSpOpenFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvBomUsageController : EntityODataController<RndvSpOpenFARAuthorizer, RndvBomUsage>
    {

    }
}
