/*
 * Exposes RndvSpreadSheetOpName entities as an OData controller through the generic base with
 * RndvSpOpenFARAuthorizer, adding no members.
 */
using Microsoft.AspNet.OData;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvSpreadSheetOpNameController : EntityODataController<RndvSpOpenFARAuthorizer, RnD.Model.EF.RndvSpreadSheetOpName>
    {
	}

}
