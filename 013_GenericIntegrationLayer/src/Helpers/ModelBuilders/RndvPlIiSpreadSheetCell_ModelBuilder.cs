/*
 * Registers the spreadsheet cell entity with an OData model builder as the set
 * "RndvPlIiSpreadSheetCell", gives it a composite key and leaves some members out of the exposed
 * model. The three overrides are hooks of ModelBuilderBase, and this builder is reached from the
 * spreadsheet builder's BuildRelatedEntities.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPlIiSpreadSheetCell_ModelBuilder : ModelBuilderBase<RndvPlIiSpreadSheetCell>
    {
        #region Implementation of ModelBuilderBase

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPlIiSpreadSheetCell> typeConfig)
        {
            // Each HasKey call adds one property to the key, so a cell is identified only by
            // SS_ID, WS_ID, ROW_ID and ID together.
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ROW_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvPlIiSpreadSheetCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPlIiSpreadSheetCell>("RndvPlIiSpreadSheetCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPlIiSpreadSheetCell> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvSpreadSheetRow);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        #endregion
    }
}
