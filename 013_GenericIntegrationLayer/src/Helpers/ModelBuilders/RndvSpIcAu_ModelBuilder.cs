/*
 * Shapes how RndvSpIcAu appears in the OData model through the ModelBuilderBase hooks. The setup
 * mirrors RndvSpAu_ModelBuilder, with IC and ICNODE added to the key and RndvSpIcAuLang ignored in
 * place of RndvSpAuLang.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIcAu_ModelBuilder : ModelBuilderBase<RndvSpIcAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIcAu> typeConfig)
        {
            // These six HasKey calls build one composite key: SP, SP_VERSION, IC, ICNODE, AU and
            // AUSEQ.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvSpIcAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIcAu>("RndvSpIcAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpIcAu> typeConfig)
        {
            typeConfig.Ignore(x => x.VALUE);
            // Ignoring VALUE first lets VALUE_MAIN be published as VALUE and VALUE_COMPUTED as
            // VALUE_TRANSLATED.
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvSpIcAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
