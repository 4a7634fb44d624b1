/*
 * Registers RndvContactDc in the OData model with DC as its single key under the set name
 * "RndvContactDc". It has no IgnoreProperties override, so it hides or renames none of its own
 * properties.
 */
namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    using Microsoft.AspNet.OData.Builder;
    using RnD.Model.EF;
    using System.Diagnostics.CodeAnalysis;

    [ExcludeFromCodeCoverage]
    public class RndvContactDc_ModelBuilder : ModelBuilderBase<RndvContactDc>
    {

        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvContactDc> typeConfig)
        {
            typeConfig.HasKey(x => x.DC);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvContactDc> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvContactDc>("RndvContactDc");
        }
    }
}
