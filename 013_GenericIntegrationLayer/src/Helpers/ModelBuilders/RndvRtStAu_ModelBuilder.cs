/*
 * Configures RndvRtStAu for an OData model with a six-part composite key of RT, VERSION, ST, SEQ,
 * AU and AUSEQ and an entity set named after the type. VALUE_MAIN and VALUE_COMPUTED are exposed
 * under the names VALUE and VALUE_TRANSLATED.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRtStAu_ModelBuilder : ModelBuilderBase<RndvRtStAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRtStAu> typeConfig)
        {
            typeConfig.HasKey(x => x.RT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.ST);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvRtStAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            // nameof makes the set name RndvRtStAu, so the name follows any rename of the class.
            return builder.EntitySet<RndvRtStAu>(nameof(RndvRtStAu));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvRtStAu> typeConfig)
        {
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            // RndvRt, RndvSt and RndvRtStAuLang are dropped from the model, so this entity set is
            // exposed without those members.
            typeConfig.Ignore(x => x.RndvRt);
            typeConfig.Ignore(x => x.RndvSt);
            typeConfig.Ignore(x => x.RndvRtStAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
