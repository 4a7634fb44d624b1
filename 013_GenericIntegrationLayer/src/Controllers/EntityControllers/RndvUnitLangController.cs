/*
 * Exposes RndvUnitLang records through the inherited OData Get, checked by the default
 * GrantFARAndLicenseAccess.
 */
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvUnitLangController : EntityODataController<RndvUnitLang>
    {
    }
}
