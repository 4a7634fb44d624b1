/*
 * Configures the RndvWfTpAu entity for the OData model. It sets a four-part composite key, an
 * entity set named RndvWfTpAu, and a property map that exposes two variants of VALUE while hiding
 * the original and several other members.
 */
using Microsoft.AspNet.OData.Builder;
using System.Web;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWfTpAu_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvWfTpAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvWfTpAu> typeConfig)
        {
            // Together the four HasKey calls form one composite key, because each call adds to the
            // earlier ones rather than replacing them.
            typeConfig .HasKey(x => x.WF_TP);
            typeConfig .HasKey(x => x.WF_TP_VERSION);
            typeConfig .HasKey(x => x.AU);
            typeConfig .HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvWfTpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvWfTpAu>("RndvWfTpAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvWfTpAu> typeConfig)
        {
           // VALUE itself is hidden so that VALUE_MAIN can take its name without a clash.
           // VALUE_COMPUTED is published as VALUE_TRANSLATED.
           typeConfig.Ignore(x => x.VALUE);
           typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
           typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvWfTp);
            typeConfig.Ignore(x => x.RndvWfTpAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            
        }

    }
}
