/*
 * Configures the OData model for RndvSpIiSpreadSheetCell: a four-part composite key, an entity set
 * named RndvSpIiSpreadSheetCell, and several properties left out of the model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIiSpreadSheetCell_ModelBuilder : ModelBuilderBase<RndvSpIiSpreadSheetCell>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIiSpreadSheetCell> typeConfig)
        {
            // The four HasKey calls together make one composite key, so cells with the same ID but
            // a different spreadsheet, worksheet or row stay distinct.
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ROW_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvSpIiSpreadSheetCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIiSpreadSheetCell>("RndvSpIiSpreadSheetCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpIiSpreadSheetCell> typeConfig)
        {
            // Ignoring this navigation property keeps the parent row out of the cell entity in the
            // model.
            typeConfig.Ignore(x => x.RndvSpreadSheetRow);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
