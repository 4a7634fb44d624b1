/*
 * Registers RndvRtRt in an OData model with a composite key of RT, VERSION, RT_CHILD and SEQ and
 * an entity set named after the type. Several members are swapped for string-form properties under
 * their original names. BuildRelatedEntities adds RndvRtRtAu to the same builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Web;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRtRt_ModelBuilder : ModelBuilderBase<RndvRtRt>
	{
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRtRt> typeConfig)
        {
            // There are four key parts, and RndvRtRtAu repeats them and adds AU and AUSEQ.
            typeConfig.HasKey(x => x.RT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.RT_CHILD);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvRtRt> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRtRt>(nameof(RndvRtRt));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRtRt> typeConfig)
        {
            // Ignoring the original before renaming the *_STR property keeps one property per name
            // in the model. Without the Ignore, two properties would carry the name FREQ_TP.
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";
            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

		protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // The child builder writes into the same ODataModelBuilder, so both entity sets share
            // one model.
            new RndvRtRtAu_ModelBuilder().BuildModel(builder);
        }
    }
}
