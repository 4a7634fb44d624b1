/*
 * Sets up RndvRtPp for an OData model with a ten-part composite key and an entity set named after
 * the type, and renames string-form properties. BuildRelatedEntities then configures RndvRtPpAu on
 * the same builder, so both entity sets end up in one model. This key matches the first ten key
 * parts of RndvRtPpAu.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Web;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRtPp_ModelBuilder : ModelBuilderBase<RndvRtPp>
	{
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRtPp> typeConfig)
        {
            // HasKey accumulates, so these ten properties together identify one row.
            typeConfig.HasKey(x => x.RT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.PP);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.CONTEXT_KEY1);
            typeConfig.HasKey(x => x.CONTEXT_KEY2);
            typeConfig.HasKey(x => x.CONTEXT_KEY3);
            typeConfig.HasKey(x => x.CONTEXT_KEY4);
            typeConfig.HasKey(x => x.CONTEXT_KEY5);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvRtPp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRtPp>(nameof(RndvRtPp));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRtPp> typeConfig)
        {
            // Each *_STR property replaces its ignored counterpart under the original name.
            // Clients see FREQ_TP, INVERT_FREQ, INHERIT_AU and DELAY_UNIT as their string forms.
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";
            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";
            // These members are left out of the model and do not appear in responses or metadata.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

		protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Passes the same builder on, so the child entity set is registered alongside this
            // one.
            new RndvRtPpAu_ModelBuilder().BuildModel(builder);
        }
    }
}
