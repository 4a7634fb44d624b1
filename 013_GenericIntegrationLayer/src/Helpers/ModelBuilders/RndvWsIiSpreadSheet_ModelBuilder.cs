/*
 * Registers RndvWsIiSpreadSheet as an OData entity set with a six-part key and, through
 * BuildRelatedEntities, adds the cell entity set to the same builder. Only two members are hidden.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvWsIiSpreadSheet_ModelBuilder : ModelBuilderBase<RndvWsIiSpreadSheet>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWsIiSpreadSheet> typeConfig)
        {
            // Six HasKey calls form a composite key: the three RndvWsIc key properties, extended
            // by II, IINODE and ID.
            typeConfig.HasKey(x => x.WS);
            typeConfig.HasKey(x => x.IC);
            typeConfig.HasKey(x => x.ICNODE);
            typeConfig.HasKey(x => x.II);
            typeConfig.HasKey(x => x.IINODE);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvWsIiSpreadSheet> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvWsIiSpreadSheet>("RndvWsIiSpreadSheet");
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvWsIiSpreadSheet> typeConfig)
        {
            // Ignoring RndvSpreadSheet and RndvWsIi keeps these related objects out of the EDM, so
            // they are not serialized with this set.
            typeConfig.Ignore(x => x.RndvSpreadSheet);
            typeConfig.Ignore(x => x.RndvWsIi);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            // The cell builder receives the same ODataModelBuilder, so RndvWsIiSpreadSheetCell is
            // registered whenever this method runs.
            new RndvWsIiSpreadSheetCell_ModelBuilder().BuildModel(builder);
        }
    }
}
