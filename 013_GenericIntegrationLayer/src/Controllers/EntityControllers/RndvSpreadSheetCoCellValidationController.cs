/*
 * Exposes RndvSpreadSheetCoCellValidation entities as an OData controller through the generic base
 * with RndvSpOpenFARAuthorizer, adding no members of its own.
 */
using Microsoft.AspNet.OData;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvSpreadSheetCoCellValidationController : EntityODataController<RndvSpOpenFARAuthorizer, RnD.Model.EF.RndvSpreadSheetCoCellValidation>
    {
	}

}
