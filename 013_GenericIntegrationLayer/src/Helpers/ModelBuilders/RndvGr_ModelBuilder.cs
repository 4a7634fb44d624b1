/*
 * Describes how RndvGr appears in the OData model: as the RndvGr entity set keyed on GR. Several
 * raw columns are hidden, and their string, main or computed counterparts are published under the
 * raw names. The three overrides each supply one part of the configuration consumed by
 * ModelBuilderBase<RndvGr>.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvGr_ModelBuilder : ModelBuilderBase<RndvGr>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvGr> typeConfig)
        {
            // GR alone is the key, so a key lookup on this set names a single value.
            typeConfig.HasKey(x => x.GR);
        }

        protected override EntitySetConfiguration<RndvGr> RegisterEntitySet(ODataModelBuilder builder)
        {
            // The string passed here is the entity set name that clients use in the OData URL
            // path.
            return builder.EntitySet<RndvGr>("RndvGr");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvGr> typeConfig)
        {
            //Ignore not needed properties
            typeConfig.Ignore(x => x.ACTIVE);
            // ACTIVE is removed so that ACTIVE_STR can take over its name without two properties
            // sharing it. The ALLOW_MODIFY, TRANSFERRED and LOG_HS pairs below follow the same
            // pattern.
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.TRANSFERRED);
            typeConfig.Property(x => x.TRANSFERRED_STR).Name = "TRANSFERRED";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.SHORT_DESC);
            // SHORT_DESC is replaced by two properties: the main value keeps the original name and
            // the computed value gets a _TRANSLATED suffix. DESCRIPTION is split the same way.
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            // These fields are left out of the published type entirely.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

            //Ignore navigation properties
            typeConfig.Ignore(x => x.RndvGrLang);
            typeConfig.Ignore(x => x.RndvCompGr);

        }
    }
}
