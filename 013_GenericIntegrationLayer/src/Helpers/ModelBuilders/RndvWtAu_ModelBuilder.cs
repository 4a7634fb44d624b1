/*
 * Configures the RndvWtAu entity for the OData model: a four-part key, the "RndvWtAu" entity set,
 * VALUE split into main and translated text, and navigation and history fields hidden.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWtAu_ModelBuilder : ModelBuilderBase<RndvWtAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWtAu> typeConfig)
        {
            // Each HasKey call adds another key property, so the key is composite: a row is
            // identified only by its WT, VERSION, AU and AUSEQ values together.
            typeConfig.HasKey(x => x.WT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvWtAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWtAu>("RndvWtAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWtAu> typeConfig)
        {
            // VALUE is hidden and its _MAIN and _COMPUTED parts take the names VALUE and
            // VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.RndvWt);
            typeConfig.Ignore(x => x.RndvWtAuLang);

            // History and tracking fields are kept out of the published entity.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
