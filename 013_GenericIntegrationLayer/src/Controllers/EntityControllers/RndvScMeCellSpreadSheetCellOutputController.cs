/*
 * Exposes RndvScMeCellSpreadSheetCellOutput entities via EntityODataController with
 * RndvScOpenFARAuthorizer as its authorizer type argument.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScMeCellSpreadSheetCellOutputController : EntityODataController<RndvScOpenFARAuthorizer, RndvScMeCellSpreadSheetCellOutput>
    {
    }
}
