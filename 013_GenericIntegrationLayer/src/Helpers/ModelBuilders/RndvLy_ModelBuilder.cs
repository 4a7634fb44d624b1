/*
 * Describes the RndvLy entity to an ASP.NET OData model builder: its composite key, its entity set
 * name, which members the model leaves out or publishes under other names, and the builders for
 * two related entities. Several members are swapped for their _STR variants, which take over the
 * original names, so clients see ACTIVE, LY_TP, LOG_HS, ALLOW_MODIFY and TRANSFERRED as those
 * string properties.
 */
using Microsoft.AspNet.OData.Builder;

using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvLy_ModelBuilder : ModelBuilderBase<RndvLy>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvLy> typeConfig)
        {
            // Each HasKey call adds one key property, so LY and VERSION together form a composite
            // key, and an OData key lookup has to supply both values.
            typeConfig.HasKey(x => x.LY);
            typeConfig.HasKey(x => x.VERSION);
        }

        protected override EntitySetConfiguration<RndvLy> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvLy>("RndvLy");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvLy> typeConfig)
        {
            typeConfig.Ignore(x => x.ACTIVE);
            // ACTIVE is ignored so that ACTIVE_STR can be published under that name instead;
            // SHORT_DESC, LY_TP, LOG_HS, ALLOW_MODIFY and TRANSFERRED follow the same pattern.
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.RndvIeLy);
            typeConfig.Ignore(x => x.RndvIePp);
            typeConfig.Ignore(x => x.RndvLc);
            typeConfig.Ignore(x => x.RndvLyLang);
            typeConfig.Ignore(x => x.RndvLyTypes);
            typeConfig.Ignore(x => x.RndvSs);
            typeConfig.Ignore(x => x.RndvLyLang);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.LY_TP);
            typeConfig.Property(x => x.LY_TP_STR).Name = "LY_TP";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvLyDetails_ModelBuilder().BuildModel(builder);
            new RndvLyBomHeaderDetails_ModelBuilder().BuildModel(builder);
        }
    }
}
