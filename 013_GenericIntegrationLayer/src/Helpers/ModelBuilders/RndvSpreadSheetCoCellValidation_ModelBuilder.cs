/*
 * Exposes RndvSpreadSheetCoCellValidation as an OData entity set of the same name, with no hidden
 * properties.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using Microsoft.OData.Edm;
using RALSATO.Common.Models;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpreadSheetCoCellValidation_ModelBuilder : ModelBuilderBase<RndvSpreadSheetCoCellValidation>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpreadSheetCoCellValidation> typeConfig)
        {
            // Each HasKey call adds one property, so the key is SS_ID, WS_ID, ROW_ID and ID
            // together.
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ROW_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvSpreadSheetCoCellValidation> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpreadSheetCoCellValidation>("RndvSpreadSheetCoCellValidation");
        }
    }
}
