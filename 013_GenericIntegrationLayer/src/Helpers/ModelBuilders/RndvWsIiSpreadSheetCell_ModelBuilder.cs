/*
 * Registers RndvWsIiSpreadSheetCell as an OData entity set keyed on four properties, with its row
 * link and several members kept out of the EDM. It defines no BuildRelatedEntities of its own, and
 * the RndvWsIiSpreadSheet builder adds it to the same model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWsIiSpreadSheetCell_ModelBuilder : ModelBuilderBase<RndvWsIiSpreadSheetCell>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWsIiSpreadSheetCell> typeConfig)
        {
            // Four HasKey calls form the composite key SS_ID, WS_ID, ROW_ID, ID; all four are
            // needed to address a single cell.
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ROW_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvWsIiSpreadSheetCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWsIiSpreadSheetCell>("RndvWsIiSpreadSheetCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWsIiSpreadSheetCell> typeConfig)
        {
            // RndvSpreadSheetRow is ignored so the cell set exposes no link back to its row, and
            // the same five members dropped from RndvWsIc are dropped here.
            typeConfig.Ignore(x => x.RndvSpreadSheetRow);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
