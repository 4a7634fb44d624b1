/*
 * Configures the RndvBomItemAu entity for the OData model with a ten-part composite key, an entity
 * set named RndvBomItemAu, and VALUE split into a main form and a translated form. It is reached
 * from the header builder through the item builder and registers no further builders.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvBomItemAu_ModelBuilder : ModelBuilderBase<RndvBomItemAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvBomItemAu> typeConfig)
        {
            // The item's eight key properties plus AU and AUSEQ, so one item can have several
            // entries for the same AU, told apart by AUSEQ.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.LO);
            typeConfig.HasKey(x => x.ALTERNATIVE);
            typeConfig.HasKey(x => x.BOM_USAGE);
            typeConfig.HasKey(x => x.ITEM_NUMBER);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override EntitySetConfiguration<RndvBomItemAu> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvBomItemAu>("RndvBomItemAu");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvBomItemAu> typeConfig)
        {
            // VALUE is hidden, VALUE_MAIN takes its name, and VALUE_COMPUTED is published as
            // VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.RndvBomItemAuLang);
            // With the link back to RndvBomItem dropped, the two sets relate only through their
            // shared key values.
            typeConfig.Ignore(x => x.RndvBomItem);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
