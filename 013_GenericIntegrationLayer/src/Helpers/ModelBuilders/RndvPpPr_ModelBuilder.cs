/*
 * Configures the RndvPpPr entity for an OData model. It sets a ten-part composite key and an
 * entity set named RndvPpPr. It hides several properties and swaps in string twins under the
 * original names. Last, it passes the same ODataModelBuilder to a RndvPpPrAu_ModelBuilder. The key
 * is RndvPpPrAu's twelve columns minus AU and AUSEQ.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPpPr_ModelBuilder : ModelBuilderBase<RndvPpPr>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPpPr> typeConfig)
        {
            // Ten HasKey calls accumulate into one composite key; a row is identified only by the
            // full combination from PP to SEQ.
            typeConfig.HasKey(x => x.PP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CONTEXT);
            typeConfig.HasKey(x => x.CONTEXT_KEY1);
            typeConfig.HasKey(x => x.CONTEXT_KEY2);
            typeConfig.HasKey(x => x.CONTEXT_KEY3);
            typeConfig.HasKey(x => x.CONTEXT_KEY4);
            typeConfig.HasKey(x => x.CONTEXT_KEY5);
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvPpPr> RegisterEntitySet(
            ODataModelBuilder builder)
        {
            // The entity set name becomes the URL segment clients query for this type.
            return builder.EntitySet<RndvPpPr>("RndvPpPr");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPpPr> typeConfig)
        {
            // Each pair hides a property and publishes its _STR counterpart under the hidden
            // property's name; for example, FREQ_TP_STR reaches clients as FREQ_TP. The Ignore
            // comes first so the name is not claimed by two properties at once.
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";

            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

            typeConfig.Ignore(x => x.DELAY_UNIT);
            typeConfig.Property(x => x.DELAY_UNIT_STR).Name = "DELAY_UNIT";

            typeConfig.Ignore(x => x.ALLOW_ADD);
            typeConfig.Property(x => x.ALLOW_ADD_STR).Name = "ALLOW_ADD";


            // These are excluded from the model, including RndvContext, RndvPp and RndvPr, so none
            // of them appear in responses or can be used in queries.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.RndvContext);
            typeConfig.Ignore(x => x.RndvPp);
            typeConfig.Ignore(x => x.RndvPr);

        }

        /// <summary>
        /// Hands the same builder to a new RndvPpPrAu_ModelBuilder, so RndvPpPrAu's key, entity set
        /// and property rules land in this model while RndvPpPr is being built.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Register related entities here
            new RndvPpPrAu_ModelBuilder().BuildModel(builder);
        }
    }
}
