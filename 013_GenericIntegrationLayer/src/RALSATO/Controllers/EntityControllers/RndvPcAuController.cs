/*
 * Exposes RndvPcAu and its language rows as OData entity controllers, both guarded by
 * RndvPriceFARAuthorizer, with all behaviour inherited.
 */
namespace RALSATO.Controllers.EntityControllers
{
    using GenericIntegrationLayer.Controllers.EntityControllers;
    using RALSATO.Helpers.FARAuthorizer;
    using RnD.Model.EF;

    public class RndvPcAuController : EntityODataController<RndvPriceFARAuthorizer, RndvPcAu>
    {
    }

    public class RndvPcAuLangController : EntityODataController<RndvPriceFARAuthorizer, RndvPcAuLang>
    {
    }
}
