/*
 * Exposes RndvStAu entities as an OData controller through the generic base with
 * RndvQualityConfigModuleOpenFARAuthorizer, adding no members.
 */
using Microsoft.AspNet.OData;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvStAuController : EntityODataController<RndvQualityConfigModuleOpenFARAuthorizer, RnD.Model.EF.RndvStAu>
    {
	}

}
