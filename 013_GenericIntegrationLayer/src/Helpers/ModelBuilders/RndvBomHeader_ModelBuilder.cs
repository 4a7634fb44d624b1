/*
 * Configures the RndvBomHeader entity for the OData model with a seven-part composite key, an
 * entity set named RndvBomHeader, and hidden or renamed properties. BuildRelatedEntities runs the
 * item and usage builders on the same ODataModelBuilder. The item builder then adds the item
 * attribute set, so building the header brings in all three child sets.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvBomHeader_ModelBuilder : ModelBuilderBase<RndvBomHeader>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvBomHeader> typeConfig)
        {
            // Each HasKey call adds one more property to the key instead of replacing it. The key
            // is therefore SP, SP_VERSION, LO, ALTERNATIVE, BOM_USAGE, ICNODE and IINODE together,
            // and all seven are needed to address one header.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.LO);
            typeConfig.HasKey(x => x.ALTERNATIVE);
            typeConfig.HasKey(x => x.BOM_USAGE);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
        }

        protected override EntitySetConfiguration<RndvBomHeader> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvBomHeader>("RndvBomHeader");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvBomHeader> typeConfig)
        {
            // The raw property is hidden so that its _STR companion can be published under the
            // original name.
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";

            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            // With the language, AC and LO navigation dropped, clients cannot expand from a header
            // into those records.
            typeConfig.Ignore(x => x.RndvBomHeaderLang);
            typeConfig.Ignore(x => x.RndvBomHeaderAc);
            typeConfig.Ignore(x => x.RndvLo);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Passing the same builder puts the item and usage sets into one model with the header
            // set.
            new RndvBomItem_ModelBuilder().BuildModel(builder);
            new RndvBomUsage_ModelBuilder().BuildModel(builder);
        }
    }
}
