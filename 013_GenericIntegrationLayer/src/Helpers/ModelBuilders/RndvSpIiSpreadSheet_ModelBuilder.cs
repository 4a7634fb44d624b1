/*
 * Configures the OData model for RndvSpIiSpreadSheet and also runs the cell builder on the same
 * builder, so both entity sets are defined together.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;


namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvSpIiSpreadSheet_ModelBuilder : ModelBuilderBase<RndvSpIiSpreadSheet>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvSpIiSpreadSheet> typeConfig)
        {
            // The seven HasKey calls build one composite key, and unlike the Ppsg row key it
            // includes II and ID.
            typeConfig.HasKey(x => x.SP);
            typeConfig.HasKey(x => x.SP_VERSION);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvSpIiSpreadSheet> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvSpIiSpreadSheet>("RndvSpIiSpreadSheet");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvSpIiSpreadSheet> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvSpreadSheet);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // The cell builder is given the same ODataModelBuilder, so its entity set is added to
            // this model rather than to a separate one.
            new RndvSpIiSpreadSheetCell_ModelBuilder().BuildModel(builder);
        }

    }
}
