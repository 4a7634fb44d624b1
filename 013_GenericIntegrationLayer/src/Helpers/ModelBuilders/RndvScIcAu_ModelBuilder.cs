/*
 * Sets up how RndvScIcAu entities appear in the OData model: a five-part key, an entity set named
 * "RndvScIcAu", and the main and computed values published under other names.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScIcAu_ModelBuilder : ModelBuilderBase<RndvScIcAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScIcAu> typeConfig)
        {
            // Each HasKey call adds one more key property, so these five together form a single
            // composite key and every entity address must give all five values.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvScIcAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScIcAu>("RndvScIcAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScIcAu> typeConfig)
        {
            // VALUE is dropped first so its name is free for VALUE_MAIN. Clients then see
            // VALUE_MAIN as VALUE and VALUE_COMPUTED as VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";
            typeConfig.Ignore(x => x.RndvScIc);
            typeConfig.Ignore(x => x.RndvScIcAuLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.WHY);
        }
    }
}
