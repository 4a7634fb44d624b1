/*
 * Exposes RndvSpIcAu entities through the generic OData controller, guarded by the specification
 * FAR authorizer.
 */
using RALSATO.Helpers.FARAuthorizer;
using RALSATO.Common.Operations;
using Microsoft.AspNet.OData;
using Microsoft.AspNet.OData.Query;
using RnD.Model.EF;
using System.Web.Http;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvSpIcAuController : EntityODataController<RndvSpOpenFARAuthorizer, RndvSpIcAu>
    {
    }
}
