/*
 * Exposes RndvContact records through the inherited OData Get, checked by
 * RndvContactOpenFARAuthorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvContactController : EntityODataController<RndvContactOpenFARAuthorizer, RndvContact>
    {

    }
}
