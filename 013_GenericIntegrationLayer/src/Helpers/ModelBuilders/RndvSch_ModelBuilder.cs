/*
 * Sets up how RndvSch entities appear in the OData model: a single-property key on SCH, an entity
 * set named "RndvSch", and string or main/computed variants published under the original column
 * names. BuildRelatedEntities adds five related entity types to the same builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;
using RnD.Common.Enums;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSch_ModelBuilder : ModelBuilderBase<RndvSch>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSch> typeConfig)
        {
            // A single key property, so each entity is addressed by its SCH value alone.
            typeConfig.HasKey(x => x.SCH);
        }

        protected override EntitySetConfiguration<RndvSch> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSch>("RndvSch");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSch> typeConfig)
        {
            // The typed property is ignored first, which frees its name, and its _STR variant is
            // then published under that name. For example, ACTIVE_STR is seen by clients as
            // "ACTIVE".
            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";
            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";
            typeConfig.Ignore(x => x.LOG_HS);
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";
            typeConfig.Ignore(x => x.AR);
            typeConfig.Property(x => x.AR_STR).Name = "AR";
            // Translatable text works the same way. SHORT_DESC_MAIN takes the name SHORT_DESC, and
            // SHORT_DESC_COMPUTED is added as SHORT_DESC_TRANSLATED.
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";
            // Navigation collections and history or audit fields are kept out of the exposed
            // entity type.
            typeConfig.Ignore(x => x.RndvSchLang);
            typeConfig.Ignore(x => x.RndvSchAc);
            typeConfig.Ignore(x => x.RndvUs);
            typeConfig.Ignore(x => x.RndvScht);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // All five related builders share this ODataModelBuilder, so their entity sets end up
            // in the same model as RndvSch.
            new RndvSchAu_ModelBuilder().BuildModel(builder);
            new RndvSchEv_ModelBuilder().BuildModel(builder);
            new RndvSchEvIc_ModelBuilder().BuildModel(builder);
            new RndvSchEvIi_ModelBuilder().BuildModel(builder);
            new RndvSchEvTestPlan_ModelBuilder().BuildModel(builder);
        }
    }
}
