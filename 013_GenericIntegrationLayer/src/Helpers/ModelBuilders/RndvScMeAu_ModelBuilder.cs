/*
 * Describes how RndvScMeAu appears in the OData model. The overrides supply its composite key, its
 * entity set name and the properties that are hidden or renamed, and ModelBuilderBase<RndvScMeAu>
 * decides when each hook runs.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvScMeAu_ModelBuilder : ModelBuilderBase<RndvScMeAu>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScMeAu> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so these nine calls form one
            // composite key and an entity is addressed only by all nine values together.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.AU);
            typeConfig.HasKey(x => x.AUSEQ);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvScMeAu> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScMeAu>(nameof(RndvScMeAu));
        }

        protected override void IgnoreProperties(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvScMeAu> typeConfig)
        {
            // Ignoring VALUE frees its name, so nameof(RndvScMeAu.VALUE) gives "VALUE" to
            // VALUE_MAIN and no two properties share it. VALUE_COMPUTED is exposed as
            // VALUE_TRANSLATED.
            typeConfig.Ignore(x => x.VALUE);
            typeConfig.Property(x => x.VALUE_MAIN).Name = nameof(RndvScMeAu.VALUE);
            typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

            typeConfig.Ignore(x => x.RndvScMeAuLang);

            // These history members are left out of the OData type, so clients can neither read
            // them nor query on them.
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.WHY);
        }
    }
}
