/*
 * Exposes RndvLang records through the inherited OData Get, checked by RndvLangFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvLangController : EntityODataController<RndvLangFARAuthorizer, RndvLang>
    {

    }
}
