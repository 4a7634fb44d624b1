/*
 * Exposes RndvScIiSpreadSheetCell entities through the generic OData base controller, with no
 * actions of its own.
 */
using RALSATO.Helpers.FARAuthorizer;
using Microsoft.AspNet.OData.Routing;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScIiSpreadSheetCellController : EntityODataController<RndvScOpenFARAuthorizer, RndvScIiSpreadSheetCell>
    {
    }
}
