/*
 * Shapes the OData model for RndvStyleDefList with a three-part key and an entity set named after
 * the class. RndvStyleDef_ModelBuilder calls its BuildModel to add it to the same model.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStyleDefList_ModelBuilder : ModelBuilderBase<RndvStyleDefList>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStyleDefList> typeConfig)
        {
            typeConfig.HasKey(x => x.VISUAL_CF);
            typeConfig.HasKey(x => x.PROP_NAME);
            typeConfig.HasKey(x => x.PROP_VALUE);
        }

        protected override EntitySetConfiguration<RndvStyleDefList> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStyleDefList>(nameof(RndvStyleDefList));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStyleDefList> typeConfig)
        {
            // Only RndvStyleDef is excluded; every other property stays in the model.
            typeConfig.Ignore(x => x.RndvStyleDef);
        }
    }
}
