/*
 * Registers RndvSpIiFormula as an OData entity set with a six-part composite key and no property
 * changes of its own.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIiFormula_ModelBuilder : ModelBuilderBase<RndvSpIiFormula>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIiFormula> typeConfig)
        {
            // Each HasKey call adds one more property to the key, so an entity is addressed only
            // by all six values together.
            typeConfig.HasKey(x => x.ID);
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
        }

        protected override EntitySetConfiguration<RndvSpIiFormula> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIiFormula>("RndvSpIiFormula");
        }
    }
}
