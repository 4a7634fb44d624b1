/*
 * Registers RndvScMeCellSpreadSheetCellOutput in the OData model with an eleven-part composite key
 * and exposes SAVE_TP_STR under the SAVE_TP name. RndvScMeCellSpreadSheetCell_ModelBuilder builds
 * it into the same model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScMeCellSpreadSheetCellOutput_ModelBuilder : ModelBuilderBase<RndvScMeCellSpreadSheetCellOutput>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScMeCellSpreadSheetCellOutput> typeConfig)
        {
            // The key repeats the eleven parts of the spreadsheet cell key, from SC through ID, so
            // each output lines up with exactly one cell key.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ROW_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScMeCellSpreadSheetCellOutput> typeConfig)
        {
            // SAVE_TP is ignored, and nameof(RndvScMeCellSpreadSheetCellOutput.SAVE_TP) gives the
            // name "SAVE_TP" to SAVE_TP_STR.
            typeConfig.Ignore(x => x.SAVE_TP);
            typeConfig.Property(x => x.SAVE_TP_STR).Name = nameof(RndvScMeCellSpreadSheetCellOutput.SAVE_TP);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvScMeCellSpreadSheetCellOutput> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScMeCellSpreadSheetCellOutput>(nameof(RndvScMeCellSpreadSheetCellOutput));
        }
    }
}
