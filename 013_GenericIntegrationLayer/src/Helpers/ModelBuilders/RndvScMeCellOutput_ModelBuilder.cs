/*
 * Sets up RndvScMeCellOutput for the OData model with an eight-part composite key ending in CELL,
 * an entity set named after the type, and SAVE_TP_STR exposed under the SAVE_TP name.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScMeCellOutput_ModelBuilder : ModelBuilderBase<RndvScMeCellOutput>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScMeCellOutput> typeConfig)
        {
            // These calls together form one composite key, so every value must be given to address
            // a single output.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.CELL);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvScMeCellOutput> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScMeCellOutput>(nameof(RndvScMeCellOutput));
        }

        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvScMeCellOutput> typeConfig)
        {
            // Ignoring SAVE_TP leaves its name free, and SAVE_TP_STR then takes it.
            typeConfig.Ignore(x => x.SAVE_TP);
            typeConfig.Property(x => x.SAVE_TP_STR).Name = nameof(RndvScMeCellOutput.SAVE_TP);

            // The RndvScMeCell reference is dropped from the type, so clients cannot navigate to
            // it from here.
            typeConfig.Ignore(x => x.RndvScMeCell);
        }
    }
}
