/*
 * Describes RndvWfAu to the OData model. Rows are keyed by WF, AU and AUSEQ, and the entity set is
 * named RndvWfAu. VALUE_MAIN and VALUE_COMPUTED are published as VALUE and VALUE_TRANSLATED. The
 * raw VALUE, the RndvWf and language links and the history fields are left out.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWfAu_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvWfAu>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfAu> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so a row is addressed by WF, AU
            // and AUSEQ together.
            typeConfig.HasKey(x => x.WF);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RnD.Model.EF.RndvWfAu> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvWfAu>("RndvWfAu");
        }

        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfAu> typeConfig)
        {
            // The raw VALUE is ignored first because VALUE_MAIN takes over its name, which keeps
            // only one property called VALUE.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = nameof(RnD.Model.EF.RndvWfAu.VALUE);
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = nameof(RnD.Model.EF.RndvWfAu.VALUE) + "_TRANSLATED";
            typeConfig.Ignore(x => x.RndvWf);
            typeConfig.Ignore(x => x.RndvWfAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
