using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    /// <summary>
    /// Publishes spreadsheet cells and also builds the matching output set.
    /// </summary>
    public class RndvScMeCellSpreadSheetCell_ModelBuilder : ModelBuilderBase<RndvScMeCellSpreadSheetCell>
    {
        /// <summary>
        /// Same eleven-part key as the output set, so a cell and its output share key values.
        /// </summary>
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvScMeCellSpreadSheetCell> typeConfig)
        {
            typeConfig.HasKey(x => x.SC);
            typeConfig.HasKey(x => x.PG);
            typeConfig.HasKey(x => x.PGNODE);
            typeConfig.HasKey(x => x.PA);
            typeConfig.HasKey(x => x.PANODE);
            typeConfig.HasKey(x => x.ME);
            typeConfig.HasKey(x => x.MENODE);
            typeConfig.HasKey(x => x.SS_ID);
            typeConfig.HasKey(x => x.WS_ID);
            typeConfig.HasKey(x => x.ROW_ID);
            typeConfig.HasKey(x => x.ID);
        }

        protected override Microsoft.AspNet.OData.Builder.EntitySetConfiguration<RndvScMeCellSpreadSheetCell> RegisterEntitySet(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvScMeCellSpreadSheetCell>(nameof(RndvScMeCellSpreadSheetCell));
        }

        /// <summary>
        /// Row navigation and history tracking fields are not published.
        /// </summary>
        protected override void IgnoreProperties(EntityTypeConfiguration<RndvScMeCellSpreadSheetCell> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvSpreadSheetRow);

            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }

        /// <summary>
        /// Ensures the output set is registered whenever the cell set is built.
        /// </summary>
        protected override void BuildRelatedEntities(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
        {
            new RndvScMeCellSpreadSheetCellOutput_ModelBuilder().BuildModel(builder);
        }
    }
}
