/*
 * Exposes RndvWfIiSpreadSheetCell entities as an OData controller through the generic base with
 * RndvWfOpenFARAuthorizer, adding no members of its own.
 */
using Microsoft.AspNet.OData;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvWfIiSpreadSheetCellController : EntityODataController<RndvWfOpenFARAuthorizer, RnD.Model.EF.RndvWfIiSpreadSheetCell>
    {
	}

}
