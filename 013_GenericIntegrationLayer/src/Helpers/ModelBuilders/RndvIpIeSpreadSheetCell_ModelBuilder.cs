/*
 * Describes RndvIpIeSpreadSheetCell for an OData model, with a six-part key and an entity set of
 * the same name. RndvIpIeSpreadSheet_ModelBuilder runs this builder as its related entity.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIpIeSpreadSheetCell_ModelBuilder : ModelBuilderBase<RndvIpIeSpreadSheetCell>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIpIeSpreadSheetCell> typeConfig)
        {
            // The six HasKey calls add up to one composite key, so a client must supply every part
            // to address a single cell.
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ROW_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvIpIeSpreadSheetCell> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIpIeSpreadSheetCell>("RndvIpIeSpreadSheetCell");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIpIeSpreadSheetCell> typeConfig)
        {
            // RndvSpreadSheetRow and the five members after it are left out of the EDM type, so
            // clients can't select or filter on them.
            typeConfig.Ignore(x => x.RndvSpreadSheetRow);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

    }
}
