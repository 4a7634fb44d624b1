/*
 * Configures the RndvBomItem entity for the OData model with an eight-part composite key and an
 * entity set named RndvBomItem. MAKE_UP is replaced by its string companion, and the tracking
 * fields and the header link are hidden. BuildRelatedEntities adds the item attribute set to the
 * same model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvBomItem_ModelBuilder : ModelBuilderBase<RndvBomItem>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvBomItem> typeConfig)
        {
            // The header's seven key properties plus ITEM_NUMBER, so one header can hold many
            // items that differ only by number.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.LO);
            typeConfig.HasKey(x => x.ALTERNATIVE);
            typeConfig.HasKey(x => x.BOM_USAGE);
            typeConfig.HasKey(x => x.ITEM_NUMBER);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
        }

        protected override EntitySetConfiguration<RndvBomItem> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvBomItem>("RndvBomItem");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvBomItem> typeConfig)
        {
            typeConfig.Ignore(x => x.MAKE_UP);
            typeConfig.Property(x => x.MAKE_UP_STR).Name = "MAKE_UP";

            // With no navigation from an item to its header, items reach their header only through
            // the shared key values.
            typeConfig.Ignore(x => x.RndvBomHeader);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Item attributes join the model whenever this builder runs, including when it runs
            // from the header builder.
            new RndvBomItemAu_ModelBuilder().BuildModel(builder);
        }
    }
}
