/*
 * Configures RndvStIpAu for the OData model with a six-part key and the same VALUE renaming as
 * RndvStAu; RndvStIp_ModelBuilder.BuildRelatedEntities also builds it on the same builder, so both
 * entity sets end up in one model.
 */
using Microsoft.AspNet.OData.Builder;
using System.Linq.Expressions;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStIpAu_ModelBuilder : ModelBuilderBase<RndvStIpAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStIpAu> typeConfig)
        {
            typeConfig.HasKey(x => x.ST);
            typeConfig.HasKey(x => x.VERSION);
            // IP and SEQ sit between VERSION and AU, so this key holds every part of the RndvStIp
            // key plus AU and AUSEQ.
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvStIpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStIpAu>("RndvStIpAu");
        }


        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStIpAu> typeConfig)
        {

            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
         
            typeConfig.Ignore(x => x.RndvIp);
            typeConfig.Ignore(x => x.RndvStIpAuLang);
            typeConfig.Ignore(x => x.EnableHistory);

            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

        }


    }
}
