/*
 * Registers RndvScMeCellListOutput in the OData model with a nine-part composite key and exposes
 * SAVE_TP_STR under the SAVE_TP name. RndvScMeCellList_ModelBuilder builds it into the same model
 * as its related entity.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScMeCellListOutput_ModelBuilder : ModelBuilderBase<RndvScMeCellListOutput>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScMeCellListOutput> typeConfig)
        {
            // Each call extends the composite key. Two rows that differ only in INDEX_Y are
            // separate entities.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.CELL);
            typeConfig.HasKey(x => x.INDEX_Y);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScMeCellListOutput> typeConfig)
        {
            // SAVE_TP is hidden and its name reused, so nameof(RndvScMeCellListOutput.SAVE_TP)
            // makes SAVE_TP_STR appear as "SAVE_TP".
            typeConfig.Ignore(x => x.SAVE_TP);
            typeConfig.Property(x => x.SAVE_TP_STR).Name = nameof(RndvScMeCellListOutput.SAVE_TP);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvScMeCellListOutput> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScMeCellListOutput>(nameof(RndvScMeCellListOutput));
        }
    }
}
