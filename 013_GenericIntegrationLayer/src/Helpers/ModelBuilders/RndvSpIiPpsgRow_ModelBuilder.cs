/*
 * Describes how RndvSpIiPpsgRow is exposed in the OData model: the properties that form its key,
 * the entity set name it is published under, and which properties are hidden or renamed.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIiPpsgRow_ModelBuilder : ModelBuilderBase<RndvSpIiPpsgRow>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIiPpsgRow> typeConfig)
        {
            // Each HasKey call adds one more property, so these six together form a composite key,
            // and a row is matched only by all six values.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.PR_SEQ);
        }

        protected override EntitySetConfiguration<RndvSpIiPpsgRow> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIiPpsgRow>("RndvSpIiPpsgRow");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpIiPpsgRow> typeConfig)
        {
            // FREQ_TP is ignored first so that FREQ_TP_STR can take its name without a clash.
            // SHORT_DESC and DESCRIPTION are swapped for their MAIN variants the same way, and the
            // COMPUTED variants appear with a TRANSLATED suffix.
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

        }
    }
}
