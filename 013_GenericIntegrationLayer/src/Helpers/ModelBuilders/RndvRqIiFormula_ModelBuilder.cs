/*
 * Exposes RndvRqIiFormula as the OData entity set RndvRqIiFormula, keyed by five properties
 * registered through the hooks of ModelBuilderBase.
 */
using Microsoft.AspNet.OData.Builder;
using Microsoft.OData.Edm;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRqIiFormula_ModelBuilder : ModelBuilderBase<RndvRqIiFormula>
    {
        protected override void RegisterEntityKeys(Microsoft.AspNet.OData.Builder.EntityTypeConfiguration<RndvRqIiFormula> typeConfig)
        {
            // The five HasKey calls add up to one composite key, and every part is needed to
            // address an entity.
            typeConfig.HasKey(x => x.RQ);
            typeConfig.HasKey(x => x.ID);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
        }

        protected override EntitySetConfiguration<RndvRqIiFormula> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvRqIiFormula>("RndvRqIiFormula");
        }
    }
}
