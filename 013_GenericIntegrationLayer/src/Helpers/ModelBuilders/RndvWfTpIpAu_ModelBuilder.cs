/*
 * Configures the RndvWfTpIpAu entity for the OData model in the same shape as the RndvWfTpAu
 * builder, with IP and SEQ added to its key. It also registers an entity set named RndvWfTpIpAu
 * and exposes VALUE under two names while hiding several members.
 */
using Microsoft.AspNet.OData.Builder;
using System.Web;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWfTpIpAu_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvWfTpIpAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvWfTpIpAu> typeConfig)
        {
            // The six HasKey calls add up to one composite key, so a single row is addressed only
            // with all six values: WF_TP, WF_TP_VERSION, IP, SEQ, AU and AUSEQ.
            typeConfig .HasKey(x => x.WF_TP);
            typeConfig .HasKey(x => x.WF_TP_VERSION);
            typeConfig .HasKey(x => x.IP);
            typeConfig .HasKey(x => x.SEQ);
            typeConfig .HasKey(x => x.AU);
            typeConfig .HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RnD.Model.EF.RndvWfTpIpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RnD.Model.EF.RndvWfTpIpAu>("RndvWfTpIpAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvWfTpIpAu> typeConfig)
        {
           // Hiding VALUE frees its name for VALUE_MAIN, and VALUE_COMPUTED is published as
           // VALUE_TRANSLATED.
           typeConfig.Ignore(x => x.VALUE);
           typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
           typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvWfTpIp);
            typeConfig.Ignore(x => x.RndvWfTpIpAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            
        }

    }
}
