/*
 * Describes the RndvFrIp entity to the OData model, and its BuildRelatedEntities override
 * registers RndvFrIpAu on the same builder. The key here is FR, FR_VERSION, IP, SEQ, CONTEXT; the
 * RndvFrIpAu key repeats these five and adds AU and AUSEQ.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using System.Linq.Expressions;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvFrIp_ModelBuilder : ModelBuilderBase<RndvFrIp>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvFrIp> typeConfig)
        {
            typeConfig.HasKey(x => x.FR);
            typeConfig.HasKey(x => x.FR_VERSION);
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.CONTEXT);
        }

        protected override EntitySetConfiguration<RndvFrIp> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvFrIp>("RndvFrIp");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvFrIp> typeConfig)
        {
            // Each flag follows one pattern: the original is ignored and its _STR counterpart is
            // published under the original name, so clients read INHERIT_AU_STR as INHERIT_AU;
            // ignoring first keeps the two from sharing a name.
            typeConfig.Ignore(x => x.INHERIT_AU);
            typeConfig.Property(x => x.INHERIT_AU_STR).Name = "INHERIT_AU";
            typeConfig.Ignore(x => x.IS_PROTECTED);
            typeConfig.Property(x => x.IS_PROTECTED_STR).Name = "IS_PROTECTED";
            typeConfig.Ignore(x => x.FREQ_TP);
            typeConfig.Property(x => x.FREQ_TP_STR).Name = "FREQ_TP";
            // DSP_TITLE gets the same swap, with the computed variant exposed as
            // DSP_TITLE_TRANSLATED.
            typeConfig.Ignore(x => x.DSP_TITLE);
            typeConfig.Property(x => x.DSP_TITLE_MAIN).Name = "DSP_TITLE";
            typeConfig.Property(x => x.DSP_TITLE_COMPUTED).Name = "DSP_TITLE_TRANSLATED";
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            // INVERT_FREQ and the navigation properties below are removed with no replacement, so
            // they are absent from the entity type.
            typeConfig.Ignore(x => x.INVERT_FREQ);
            typeConfig.Ignore(x => x.RndvIp);
            typeConfig.Ignore(x => x.RndvFr);
            typeConfig.Ignore(x => x.RndvContext);
            typeConfig.Ignore(x => x.RndvFrIpLang);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // A new builder instance adds RndvFrIpAu to the same ODataModelBuilder this type was
            // registered on.
            new RndvFrIpAu_ModelBuilder().BuildModel(builder);
        }
    }
}
