/*
 * Exposes RndvUpAu entities as an OData controller through the generic base with
 * RndvUpViewFARAuthorizer, adding nothing.
 */
using Microsoft.AspNet.OData;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvUpAuController : EntityODataController<RndvUpViewFARAuthorizer, RnD.Model.EF.RndvUpAu>
    {
	}

}
