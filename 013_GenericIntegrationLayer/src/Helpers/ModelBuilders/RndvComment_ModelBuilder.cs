/*
 * Defines the OData model entry for RndvComment: a key of COMMENT_GROUP plus SEQ, the set name
 * "RndvComment", and the multilingual swap for STD_COMMENT, with the language navigation hidden.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Model.EF;
    using System.Diagnostics.CodeAnalysis;

    [ExcludeFromCodeCoverage]
    public class RndvComment_ModelBuilder : ModelBuilderBase<RndvComment>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvComment> typeConfig)
        {
            typeConfig.HasKey(x => x.COMMENT_GROUP);
            // This second HasKey call adds SEQ to the key rather than replacing COMMENT_GROUP, so
            // an entity is addressed by the pair of values.
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvComment> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvComment>("RndvComment");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvComment> typeConfig)
        {
            //Multilinguals
            typeConfig.Ignore(x => x.STD_COMMENT);
            typeConfig.Property(x => x.STD_COMMENT_MAIN).Name = "STD_COMMENT";
            typeConfig.Property(x => x.STD_COMMENT_COMPUTED).Name = "STD_COMMENT_TRANSLATED";

            //Navigation properties
            typeConfig.Ignore(x => x.RndvCommentLang);
        }
    }
}
