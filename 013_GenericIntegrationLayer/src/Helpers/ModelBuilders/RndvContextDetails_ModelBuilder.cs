/*
 * Adds RndvContextDetails to the OData model, keyed on CONTEXT and SEQ under the set name
 * "RndvContextDetails". IS_MANDATORY is exposed in string form and DESCRIPTION is split into main
 * and translated variants. Navigation to the parent context and to its language rows is hidden.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Model.EF;
    using System.Diagnostics.CodeAnalysis;

    [ExcludeFromCodeCoverage]
    public class RndvContextDetails_ModelBuilder : ModelBuilderBase<RndvContextDetails>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvContextDetails> typeConfig)
        {
            typeConfig.HasKey(x => x.CONTEXT);
            // SEQ is appended to CONTEXT to form a composite key, so rows that share a CONTEXT are
            // told apart by their SEQ.
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvContextDetails> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvContextDetails>("RndvContextDetails");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvContextDetails> typeConfig)
        {
            //null-typed properties
            typeConfig.Ignore(x => x.IS_MANDATORY);
            typeConfig.Property(x => x.IS_MANDATORY_STR).Name = "IS_MANDATORY";

            //Multilinguals
            typeConfig.Ignore(x => x.DESCRIPTION);
            typeConfig.Property(x => x.DESCRIPTION_MAIN).Name = "DESCRIPTION";
            typeConfig.Property(x => x.DESCRIPTION_COMPUTED).Name = "DESCRIPTION_TRANSLATED";

            //Navigation properties
            typeConfig.Ignore(x => x.RndvContext);
            typeConfig.Ignore(x => x.RndvContextDetailsLang);
        }
    }
}
