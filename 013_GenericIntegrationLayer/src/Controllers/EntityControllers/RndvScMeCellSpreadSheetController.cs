/*
 * Exposes RndvScMeCellSpreadSheet entities; any route or behavior change belongs in the shared
 * EntityODataController base.
 */
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    public class RndvScMeCellSpreadSheetController : EntityODataController<RndvScOpenFARAuthorizer, RndvScMeCellSpreadSheet>
    {
    }
}
