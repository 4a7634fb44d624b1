/*
 * Exposes RndvEqAu records through the inherited OData Get, checked by RndvEqOpenFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvEqAuController : EntityODataController<RndvEqOpenFARAuthorizer, RndvEqAu>
    {
    }
}
