/*
 * Exposes RndvCm records through the inherited OData Get, checked by
 * RndvQualityConfigModuleOpenFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvCmController : EntityODataController<RndvQualityConfigModuleOpenFARAuthorizer, RndvCm>
    {

    }
}
