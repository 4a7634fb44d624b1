/*
 * Shapes the OData model for RndvStPrFreq through the ModelBuilderBase hooks: a twelve-part
 * composite key, an entity set named after the class, and a list of properties hidden or renamed.
 * It does not override BuildRelatedEntities, so it adds no related builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStPrFreq_ModelBuilder : ModelBuilderBase<RndvStPrFreq>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStPrFreq> typeConfig)
        {
            // The key adds PP_VERSION, PR and PR_VERSION to the columns used for RndvStPp, giving
            // twelve parts; all of them must match to identify one row.
            typeConfig.HasKey(x => x.ST);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.PP);
            typeConfig.HasKey(x => x.PP_VERSION);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.CONTEXT_KEY1);
            typeConfig.HasKey(x => x.CONTEXT_KEY2);
            typeConfig.HasKey(x => x.CONTEXT_KEY3);
            typeConfig.HasKey(x => x.CONTEXT_KEY4);
            typeConfig.HasKey(x => x.CONTEXT_KEY5);
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.PR_VERSION);
        }

        protected override EntitySetConfiguration<RndvStPrFreq> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStPrFreq>(nameof(RndvStPrFreq));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStPrFreq> typeConfig)
        {
            typeConfig.Ignore(x => x.FREQ_TP);
            // Ignoring FREQ_TP before the rename keeps two properties from sharing the name
            // FREQ_TP; INVERT_FREQ follows the same pattern.
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
