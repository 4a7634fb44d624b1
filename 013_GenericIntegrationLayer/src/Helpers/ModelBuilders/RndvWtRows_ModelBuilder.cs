/*
 * Exposes RndvWtRows as its own entity set with a three-part key. It shows two flag fields under
 * their original names but with string values, and leaves out the parent link and the history
 * fields.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{

	public class RndvWtRows_ModelBuilder : ModelBuilderBase<RndvWtRows>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvWtRows> typeConfig)
		{
			// The three HasKey calls build one composite key, so a row is identified by WT,
			// VERSION and ROWNR together.
			typeConfig.HasKey(x => x.WT);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.ROWNR);
		}

		protected override EntitySetConfiguration<RndvWtRows> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvWtRows>("RndvWtRows");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvWtRows> typeConfig)
		{
			typeConfig.Ignore(x => x.SC_CREATE);
			typeConfig.Property(x => x.SC_CREATE_STR).Name = "SC_CREATE";

			typeConfig.Ignore(x => x.FIXED_POSITION);
			typeConfig.Property(x => x.FIXED_POSITION_STR).Name = "FIXED_POSITION";

			typeConfig.Ignore(x => x.RndvWt);

			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);
			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
		}
	}
}
