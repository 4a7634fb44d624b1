/*
 * Exposes RndvDcAu records through the inherited OData Get, checked by RndvDcOpenFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvDcAuController : EntityODataController<RndvDcOpenFARAuthorizer, RndvDcAu>
    {
    }
}
