/*
 * Describes the RndvScMeCellSpreadSheet entity to an OData model builder: its composite key, an
 * entity set named after the type, the RndvSpreadSheet property left out, and the cell type
 * registered on the same builder by its own model builder.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    // RndvScMeCellSpreadSheet ModelBuilder
    public class RndvScMeCellSpreadSheet_ModelBuilder : ModelBuilderBase<RndvScMeCellSpreadSheet>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScMeCellSpreadSheet> typeConfig)
        {
            // Each HasKey call adds another property to the key, so an entity is addressed by all
            // nine values from SC to ID together; rows that differ only in ID are distinct
            // entities.
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.CELL);
            typeConfig.HasKey(x => x.ID);
        }

        protected override EntitySetConfiguration<RndvScMeCellSpreadSheet> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScMeCellSpreadSheet>(typeof(RndvScMeCellSpreadSheet).Name);
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScMeCellSpreadSheet> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvSpreadSheet);
        }

        protected override void BuildRelatedEntities(ODataModelBuilder builder)
        {
            new RndvScMeCellSpreadSheetCell_ModelBuilder().BuildModel(builder);
        }
    }
}
