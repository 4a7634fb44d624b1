/*
 * Exposes RndvScMeCellSpreadSheetCell entities through EntityODataController; the class body is
 * empty, so nothing is customized.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScMeCellSpreadSheetCellController : EntityODataController<RndvScOpenFARAuthorizer, RndvScMeCellSpreadSheetCell>
    {
    }
}
