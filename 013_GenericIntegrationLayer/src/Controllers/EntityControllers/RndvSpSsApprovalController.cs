/*
 * Exposes RndvSpSsApproval records through the inherited OData Get, whose license and access
 * checks are done by RndvSpOpenFARAuthorizer.
 */
using GenericIntegrationLayer.Helpers;
using RALSATO.Helpers.FARAuthorizer;
using Microsoft.AspNet.OData;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvSpSsApprovalController : EntityODataController<RndvSpOpenFARAuthorizer, RndvSpSsApproval>
    {

    }
}
