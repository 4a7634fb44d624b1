/*
 * Exposes RndvUsAu entities as an OData controller through the generic base with
 * RndvUsViewFARAuthorizer, adding nothing.
 */
using Microsoft.AspNet.OData;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvUsAuController : EntityODataController<RndvUsViewFARAuthorizer, RnD.Model.EF.RndvUsAu>
    {
	}

}
