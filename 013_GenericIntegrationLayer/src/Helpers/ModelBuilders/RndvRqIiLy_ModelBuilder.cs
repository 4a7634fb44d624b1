/*
 * Exposes RndvRqIiLy as the entity set RndvRqIiLy with a four-part composite key; this class hides
 * or renames no properties.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqIiLy_ModelBuilder : ModelBuilderBase<RndvRqIiLy>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvRqIiLy> typeConfig)
        {
            // The calls add to the key rather than replace it, so all four values address one
            // entity.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvRqIiLy> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRqIiLy>("RndvRqIiLy");
        }
    }
}
