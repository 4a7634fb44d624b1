/*
 * Configures the RndvWtIp entity for the OData model and adds its child entity RndvWtIpAu to the
 * same model. It sets a four-part key and the "RndvWtIp" entity set, exposes string versions of
 * several raw properties under the original names, splits DSP_TITLE into main and translated text,
 * and hides the language collection and history fields.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWtIp_ModelBuilder : ModelBuilderBase<RndvWtIp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWtIp> typeConfig)
        {
            // Chained HasKey calls form a composite key of WT, VERSION, IP and SEQ; the RndvWtIpAu
            // builder extends this same prefix with AU and AUSEQ.
            typeConfig.HasKey(x => x.WT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvWtIp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWtIp>("RndvWtIp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWtIp> typeConfig)
        {
            // Each raw property is ignored first, then its _STR version takes the raw name, so
            // clients read IS_PROTECTED and the other flags as the string values.
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";

            typeConfig.Ignore(x => x.HIDDEN);
            typeConfig.Property(x => x.HIDDEN_STR).Name = "HIDDEN";

            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";

            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Property(x => x.INVERT_FREQ_STR).Name = "INVERT_FREQ";

            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";

            // DSP_TITLE is replaced by DSP_TITLE_MAIN under the original name and
            // DSP_TITLE_COMPUTED as DSP_TITLE_TRANSLATED.
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";

            typeConfig.Ignore(x => x.RndvWtIpLang);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

        }

        /// <summary>
        /// The child builder uses the same ODataModelBuilder, so its entity set is added to this
        /// model.
        /// </summary>
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvWtIpAu_ModelBuilder().BuildModel(builder);
        }
    }
}
