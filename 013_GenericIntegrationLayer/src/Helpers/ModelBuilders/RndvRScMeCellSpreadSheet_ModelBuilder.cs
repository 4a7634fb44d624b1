/*
 * Registers the RndvRScMeCellSpreadSheet entity in an OData model by overriding ModelBuilderBase
 * hooks: a ten-property composite key, an entity set of the same name, and the RndvRScMeCell
 * navigation property left out.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Common.Enums;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
    public class RndvRScMeCellSpreadSheet_ModelBuilder : ModelBuilderBase<RndvRScMeCellSpreadSheet>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvRScMeCellSpreadSheet> typeConfig)
		{
			// Each HasKey call adds one more property to the key rather than replacing it, so one
			// row is addressed by all ten values together.
			typeConfig.HasKey(x => x.SC);
			typeConfig.HasKey(x => x.PG);
			typeConfig.HasKey(x => x.PGNODE);
			typeConfig.HasKey(x => x.PA);
			typeConfig.HasKey(x => x.PANODE);
			typeConfig.HasKey(x => x.ME);
			typeConfig.HasKey(x => x.MENODE);
			typeConfig.HasKey(x => x.CELL);
			typeConfig.HasKey(x => x.REANALYSIS);
			typeConfig.HasKey(x => x.ID);
		}
		protected override EntitySetConfiguration<RndvRScMeCellSpreadSheet> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvRScMeCellSpreadSheet>("RndvRScMeCellSpreadSheet");
		}
		protected override void IgnoreProperties(EntityTypeConfiguration<RndvRScMeCellSpreadSheet> typeConfig)
		{
			typeConfig.Ignore(x => x.RndvRScMeCell);
		}

	}
}
