/*
 * Gives the OData model its view of RndvWfIcAu in the same three steps as the RndvWfAu builder,
 * with IC and ICNODE added to the key. The set is named RndvWfIcAu, and its value pair is
 * published as VALUE and VALUE_TRANSLATED.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWfIcAu_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvWfIcAu>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfIcAu> typeConfig)
        {
            // Each HasKey call adds to the composite key of WF, IC, ICNODE, AU and AUSEQ, as for
            // RndvScIcAu and RndvWsIcAu.
            typeConfig.HasKey(x => x.WF);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RnD.Model.EF.RndvWfIcAu> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvWfIcAu>("RndvWfIcAu");
        }

        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RnD.Model.EF.RndvWfIcAu> typeConfig)
        {
            // The raw VALUE is dropped before VALUE_MAIN is renamed to VALUE, so a client reading
            // VALUE gets VALUE_MAIN's content. Keeping the Ignore would be needed to stop two
            // properties claiming one name.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = nameof(RnD.Model.EF.RndvWfIcAu.VALUE);
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = nameof(RnD.Model.EF.RndvWfIcAu.VALUE) + "_TRANSLATED";
            // The language collection and the parent RndvWfIc reference are kept out, so the set
            // exposes only its own columns. The history fields below are hidden too.
            typeConfig.Ignore(x => x.RndvWfIcAuLang);
            typeConfig.Ignore(x => x.RndvWfIc);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
