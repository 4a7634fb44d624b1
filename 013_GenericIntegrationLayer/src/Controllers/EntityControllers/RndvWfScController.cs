/*
 * Exposes RndvWfSc entities as an OData controller through the generic base with
 * RndvWfOpenFARAuthorizer, adding nothing.
 */
using Microsoft.AspNet.OData;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvWfScController : EntityODataController<RndvWfOpenFARAuthorizer, RnD.Model.EF.RndvWfSc>
    {
	}

}
