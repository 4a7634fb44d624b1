/*
 * Exposes the RndvPrMtAu entity through an OData model with a six-part composite key, an entity
 * set named after the type, and properties hidden or renamed so the published shape differs from
 * the EF class.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvPrMtAu_ModelBuilder : ModelBuilderBase<RndvPrMtAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvPrMtAu> typeConfig)
        {
            // Each HasKey call adds one key property, so the six calls form one composite key of
            // PR, VERSION, MT, SEQ, AU and AUSEQ.
            typeConfig.HasKey(x => x.PR);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.SEQ);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvPrMtAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvPrMtAu>("RndvPrMtAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvPrMtAu> typeConfig)
        {
            // VALUE is ignored so that VALUE_MAIN can take its name; clients see VALUE_MAIN as
            // VALUE and VALUE_COMPUTED as VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);

            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            typeConfig.Ignore(x => x.RndvPrMtAuLang);
        }
    }
}
