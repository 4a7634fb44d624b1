/*
 * Describes the RndvPrAu OData entity with a four-part composite key and an entity set of the same
 * name. It hides the raw VALUE, the history members and the navigation links.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common;
using RnD.Common.Attributes;
using RnD.Common.Enums;
using RnD.Model.EF;
using RnD.Security;



namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPrAu_ModelBuilder : ModelBuilderBase<RndvPrAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPrAu> typeConfig)
        {
            // PR, VERSION, AU and AUSEQ together form the key, and each HasKey call adds one part.
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvPrAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPrAu>("RndvPrAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPrAu> typeConfig)
        {
            // VALUE is hidden so that VALUE_MAIN can take its name, and VALUE_COMPUTED is
            // published as VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            // Navigation properties
            typeConfig.Ignore(x => x.RndvPr);
            typeConfig.Ignore(x => x.RndvPrAuLang);
        }
    }
}
