/*
 * Exposes RndvMaterialLang records through the inherited read-only OData Get, checked by
 * RndvMaterialOpenFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvMaterialLangController : EntityODataController<RndvMaterialOpenFARAuthorizer, RndvMaterialLang>
    {

    }
}
