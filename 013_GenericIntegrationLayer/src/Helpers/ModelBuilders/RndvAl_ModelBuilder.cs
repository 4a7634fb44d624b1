/*
 * Configures how the RndvAl entity appears in an OData model: AL is its only key, its entity set
 * is named RndvAl, and raw columns are hidden so that companion string or language-split
 * properties can take over their public names. The overrides fill in ModelBuilderBase's hooks, and
 * this type registers no related builders.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvAl_ModelBuilder : ModelBuilderBase<RndvAl>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvAl> typeConfig)
        {
            // A single key property, so each entity is addressed by its AL value alone.
            typeConfig.HasKey(x => x.AL);
        }

        protected override EntitySetConfiguration<RndvAl> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvAl>("RndvAl");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvAl> typeConfig)
        {
            // Each pair hides the raw property and gives the freed name to its _STR companion:
            // clients see ACTIVE but get ACTIVE_STR's value. Without the Ignore, two properties
            // would claim the name ACTIVE.
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";

            // The _MAIN property keeps the plain name and the _COMPUTED one gets a _TRANSLATED
            // suffix, so clients see SHORT_DESC and SHORT_DESC_TRANSLATED.
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            // History and tracking fields are left out of the model entirely.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            // With these navigation properties ignored, clients cannot expand from RndvAl into the
            // related records.
            typeConfig.Ignore(x => x.RndvCompAl);
            typeConfig.Ignore(x => x.RndvAlLang);
            typeConfig.Ignore(x => x.RndvSpIiCompAl);
            typeConfig.Ignore(x => x.RndvLoAl);
        }
    }
}
