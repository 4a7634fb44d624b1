/*
 * Exposes the RndvRqIcAu entity through the generic OData controller, authorised like requests.
 */
using RALSATO.Helpers.FARAuthorizer;
using Microsoft.AspNet.OData;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvRqIcAuController : EntityODataController<RndvRqOpenFARAuthorizer, RndvRqIcAu>
    {
    }
}
