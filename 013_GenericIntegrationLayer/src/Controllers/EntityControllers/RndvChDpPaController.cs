/*
 * Exposes RndvChDpPa records through the inherited OData Get, checked by RndvChOpenFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvChDpPaController: EntityODataController<RndvChOpenFARAuthorizer, RndvChDpPa>
    {
    }
}
