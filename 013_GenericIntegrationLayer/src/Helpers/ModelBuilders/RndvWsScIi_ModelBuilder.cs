/*
 * Exposes RndvWsScIi in the OData model with a seven-part composite key under an entity set of the
 * same name, and publishes the string or main forms of two properties under their original names.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWsScIi_ModelBuilder : ModelBuilderBase<RndvWsScIi>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWsScIi> typeConfig)
        {
            typeConfig.HasKey(x => x.WS);
            typeConfig.HasKey(x => x.ROWNR);
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.IINODE);
        }

        protected override EntitySetConfiguration<RndvWsScIi> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWsScIi>("RndvWsScIi");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWsScIi> typeConfig)
        {
            // Ignoring the original frees its name, so clients read COMMENT_REQUIRED as the _STR
            // value and II_SHORT_DESC as the _MAIN value; unlike RndvWsIi, no translated value is
            // published.
            typeConfig.Ignore(x => x.COMMENT_REQUIRED);
            typeConfig.Property(x => x.COMMENT_REQUIRED_STR).Name = "COMMENT_REQUIRED";
            typeConfig.Ignore(x => x.II_SHORT_DESC);
            typeConfig.Property(x => x.II_SHORT_DESC_MAIN).Name = "II_SHORT_DESC";
            typeConfig.Ignore(x => x.RndvScIi);
            typeConfig.Ignore(x => x.RndvWs);
        }
    }
}
