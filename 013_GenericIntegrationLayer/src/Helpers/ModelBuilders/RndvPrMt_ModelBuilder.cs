/*
 * Exposes the RndvPrMt entity through an OData model with a four-part composite key and an entity
 * set named after the type. Several properties are swapped for string-typed counterparts published
 * under the original names. It also builds RndvPrMtAu on the same builder, whose key extends this
 * one with AU and AUSEQ.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPrMt_ModelBuilder : ModelBuilderBase<RndvPrMt>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPrMt> typeConfig)
        {
            // Composite key of PR, VERSION, MT and SEQ; the same four properties open the
            // RndvPrMtAu key.
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvPrMt> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPrMt>("RndvPrMt");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPrMt> typeConfig)
        {
            // Each pair hides a property and gives its _STR counterpart the freed name, so
            // IGNORE_OTHER and the four pairs below are published as their _STR properties.
            typeConfig.Ignore(x => x.IGNORE_OTHER);
            typeConfig.Property(x => x.IGNORE_OTHER_STR).Name = "IGNORE_OTHER";

            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";

            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

            typeConfig.Ignore(x => x.ALLOW_ADD);
            typeConfig.Property(x => x.ALLOW_ADD_STR).Name = "ALLOW_ADD";

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            // The RndvMt and RndvPr navigation properties stay out of the model, so this set
            // publishes no navigation links.
            typeConfig.Ignore(x => x.RndvMt);
            typeConfig.Ignore(x => x.RndvPr);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Uses the same builder, so building this entity also registers the RndvPrMtAu set.
            new RndvPrMtAu_ModelBuilder().BuildModel(builder);
        }
    }
}
