/*
 * Describes RndvIpAu to the OData EDM model through the ModelBuilderBase hooks. It keys the type
 * on four properties and publishes it as the "RndvIpAu" entity set. It replaces VALUE with a main
 * and a translated column and hides the navigation and history members.
 */
using GenericIntegrationLayer.Helpers;
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using Microsoft.OData.Edm;
using RnD.Common;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvIpAu_ModelBuilder : ModelBuilderBase<RndvIpAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvIpAu> typeConfig)
        {
            // The four HasKey calls build a composite key of IP, VERSION, AU and AUSEQ, and a row
            // is identified only by all four.
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvIpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvIpAu>("RndvIpAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvIpAu> typeConfig)
        {
            // VALUE is hidden so VALUE_MAIN can take the name "VALUE", and VALUE_COMPUTED is
            // exposed as "VALUE_TRANSLATED".
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE" + "_TRANSLATED";
            typeConfig.Ignore(x => x.RndvIp);
            typeConfig.Ignore(x => x.RndvIpAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
