/*
 * Registers RndvSpIiLy as an OData entity set keyed on five properties, with no property changes
 * of its own.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIiLy_ModelBuilder : ModelBuilderBase<RndvSpIiLy>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIiLy> typeConfig)
        {
            // Repeated HasKey calls build a composite key, so SEQ tells apart entities that share
            // the other four values.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.SEQ);
        }

        protected override EntitySetConfiguration<RndvSpIiLy> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIiLy>("RndvSpIiLy");
        }
    }
}
