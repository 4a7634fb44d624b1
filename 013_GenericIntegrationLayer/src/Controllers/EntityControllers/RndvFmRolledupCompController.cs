/*
 * Exposes RndvFmRolledupComp records through the inherited read-only OData Get, checked by
 * RndvFmOpenFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvFmRolledupCompController : EntityODataController<RndvFmOpenFARAuthorizer, RndvFmRolledupComp>
    {
        
    }
}
