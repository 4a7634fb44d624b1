/*
 * Shapes the OData model for RndvStyleDef: a key of VISUAL_CF and PROP_NAME, an entity set named
 * after the class, RndvCyStyle excluded, and RndvStyleDefList built into the same builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvStyleDef_ModelBuilder : ModelBuilderBase<RndvStyleDef>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvStyleDef> typeConfig)
        {
            // The RndvStyleDefList key extends this one with PROP_VALUE.
            typeConfig.HasKey(x => x.VISUAL_CF);
            typeConfig.HasKey(x => x.PROP_NAME);
        }
        protected override EntitySetConfiguration<RndvStyleDef> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvStyleDef>(nameof(RndvStyleDef));
        }
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvStyleDef> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvCyStyle);
        }
        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // Passes the same builder on, so RndvStyleDefList is added to this model, not a
            // separate one.
            new RndvStyleDefList_ModelBuilder().BuildModel(builder);
        }
    }
}
