/*
 * Describes RndvIpIePsAu for an OData model. Six HasKey calls build its composite key,
 * RegisterEntitySet exposes it as the RndvIpIePsAu set, and IgnoreProperties hides several members
 * and renames the value members. RndvIpIePs_ModelBuilder creates this builder and runs it as one
 * of its related entities.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIpIePsAu_ModelBuilder : ModelBuilderBase<RndvIpIePsAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIpIePsAu> typeConfig)
        {
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.IE);
            typeConfig.HasKey(x => x.IE_SEQ);
            typeConfig.HasKey(x => x.PR_SEQ);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }


        protected override EntitySetConfiguration<RndvIpIePsAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIpIePsAu>("RndvIpIePsAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIpIePsAu> typeConfig)
        {
            typeConfig.Ignore(x => x.VALUE);

            // This runs after VALUE is ignored, so the outward name VALUE now belongs to
            // VALUE_MAIN, and VALUE_COMPUTED is exposed as VALUE_TRANSLATED.
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            

            typeConfig.Ignore(x => x.RndvIpIePs);
            typeConfig.Ignore(x => x.RndvIpIePsAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

    }
}
