/*
 * Configures how the RndvCm entity appears in an OData EDM model. It sets the key, names the set
 * "RndvCm", hides raw, navigation and surrogate properties, and publishes string and multilingual
 * substitutes under the names of the hidden properties. The methods are overrides of
 * ModelBuilderBase hooks. BuildRelatedEntities also runs the RndvCmDc and RndvCmRt builders
 * against the same ODataModelBuilder, so their sets join this model.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Model.EF;
    using System.Diagnostics.CodeAnalysis;

    [ExcludeFromCodeCoverage]
    public class RndvCm_ModelBuilder : ModelBuilderBase<RndvCm>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvCm> typeConfig)
        {
            // CM alone is the key, so an entity is addressed by a single CM value.
            typeConfig.HasKey(x => x.CM);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvCm> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvCm>("RndvCm");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvCm> typeConfig)
        {
            //null-typed properties
            typeConfig.Ignore(x => x.LOG_HS);
            // The original LOG_HS must be ignored before its string twin takes its name, because
            // an EDM type cannot hold two properties called LOG_HS; clients see only the string
            // form.
            typeConfig.Property(x => x.LOG_HS_STR).Name = "LOG_HS";

            typeConfig.Ignore(x => x.ALLOW_MODIFY);
            typeConfig.Property(x => x.ALLOW_MODIFY_STR).Name = "ALLOW_MODIFY";

            typeConfig.Ignore(x => x.ACTIVE);
            typeConfig.Property(x => x.ACTIVE_STR).Name = "ACTIVE";

            //Multilinguals
            typeConfig.Ignore(x => x.SHORT_DESC);
            typeConfig.Property(x => x.SHORT_DESC_MAIN).Name = "SHORT_DESC";
            // Each multilingual field is exposed twice: the main value under the plain name and
            // the computed value under a _TRANSLATED suffix, for example SHORT_DESC and
            // SHORT_DESC_TRANSLATED.
            typeConfig.Property(x => x.SHORT_DESC_COMPUTED).Name = "SHORT_DESC_TRANSLATED";

            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            //Navigation properties
            typeConfig.Ignore(x => x.RndvCmLang);
            typeConfig.Ignore(x => x.RndvLc);
            typeConfig.Ignore(x => x.RndvMtCm);
            typeConfig.Ignore(x => x.RndvSs);
            typeConfig.Ignore(x => x.RndvUsCm);

            //Non-data-model surogate properties
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
            typeConfig.Ignore(x => x.TRANSFERRED);
        }
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvCmDc_ModelBuilder().BuildModel(builder);
            new RndvCmRt_ModelBuilder().BuildModel(builder);
        }
    }
}
