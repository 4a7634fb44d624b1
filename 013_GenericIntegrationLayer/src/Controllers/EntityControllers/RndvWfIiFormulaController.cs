/*
 * Exposes RndvWfIiFormula entities as an OData controller through the generic base with
 * RndvWfOpenFARAuthorizer, adding no members.
 */
using Microsoft.AspNet.OData;
using RnD.Model.EF;
using GenericIntegrationLayer.Controllers;
using RALSATO.Helpers.FARAuthorizer;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvWfIiFormulaController : EntityODataController<RndvWfOpenFARAuthorizer, RnD.Model.EF.RndvWfIiFormula>
    {
	}

}
