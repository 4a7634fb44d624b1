using GenericIntegrationLayer.Controllers.EntityControllers;
using RALSATO.Helpers.FARAuthorizer;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Controllers.EntityControllers
{
    /// <summary>
    /// This class represents the OData endpoint for the RndvPlIiSpreadSheetCell.
    /// </summary>
    public class RndvPlIiSpreadSheetCellController : EntityODataController<RndvPlOpenFARAuthorizer, RndvPlIiSpreadSheetCell>
    {
    }
}
