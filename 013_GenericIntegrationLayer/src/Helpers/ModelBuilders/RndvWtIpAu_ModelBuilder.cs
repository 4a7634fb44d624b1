/*
 * Configures the RndvWtIpAu entity for the OData model: a six-part key, the "RndvWtIpAu" entity
 * set, VALUE exposed as main and translated text, and the language collection and history fields
 * hidden.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWtIpAu_ModelBuilder : ModelBuilderBase<RndvWtIpAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWtIpAu> typeConfig)
        {
            // The six HasKey calls build one composite key; two rows that differ only in AUSEQ are
            // separate entities, while all six values must match to address one row.
            typeConfig.HasKey(x => x.WT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.IP);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvWtIpAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWtIpAu>("RndvWtIpAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWtIpAu> typeConfig)
        {
            // VALUE is hidden so that VALUE_MAIN can take its name without a clash, with
            // VALUE_COMPUTED as VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            // The language collection is left out as a navigation property.
            typeConfig.Ignore(x => x.RndvWtIpAuLang);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
