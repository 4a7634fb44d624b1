/*
 * Describes RndvMtCellSql to an OData model through the ModelBuilderBase hooks: a composite key,
 * an entity set named after the class, and members left out. RndvMtCell_ModelBuilder builds it on
 * the same ODataModelBuilder as one of its related entities.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvMtCellSql_ModelBuilder : ModelBuilderBase<RndvMtCellSql>
    {
        protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvMtCellSql> typeConfig)
        {
            // Each HasKey call adds one key property, so MT, VERSION and CELL together form a
            // single composite key.
            typeConfig.HasKey(x => x.MT);
            typeConfig.HasKey(x => x.VERSION);
            typeConfig.HasKey(x => x.CELL);
        }

        protected override EntitySetConfiguration<RndvMtCellSql> RegisterEntitySet(ODataModelBuilder builder)
        {
            return builder.EntitySet<RndvMtCellSql>(nameof(RndvMtCellSql));
        }

        protected override void IgnoreProperties(EntityTypeConfiguration<RndvMtCellSql> typeConfig)
        {
            typeConfig.Ignore(x => x.RndvMtCell);
            typeConfig.Ignore(x => x.EnableHistory);
            typeConfig.Ignore(x => x.TR_SEQ);
            typeConfig.Ignore(x => x.EV_SEQ);
            typeConfig.Ignore(x => x.WHAT);
            typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
        }
    }
}
