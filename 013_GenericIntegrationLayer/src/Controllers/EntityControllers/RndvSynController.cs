/*
 * Exposes RndvSyn entities as an OData controller through the generic base with
 * RndvSpecConfigModuleOpenFARAuthorizer, adding no members.
 */
using Microsoft.AspNet.OData;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvSynController : EntityODataController<RndvSpecConfigModuleOpenFARAuthorizer, RnD.Model.EF.RndvSyn>
    {
	}

}
