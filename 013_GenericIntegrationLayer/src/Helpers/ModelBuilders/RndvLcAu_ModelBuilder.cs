/*
 * Registers RnD.Model.EF.RndvLcAu with the OData model: a four-property composite key, the
 * RndvLcAu entity set, and a property map that hides some members and publishes others under new
 * names.
 */
using Microsoft.AspNet.OData.Builder;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvLcAu_ModelBuilder : ModelBuilderBase<RnD.Model.EF.RndvLcAu>
	{
		#region Methods

		protected override void RegisterEntityKeys(EntityTypeConfiguration<RnD.Model.EF.RndvLcAu> typeConfig)
		{
			typeConfig.HasKey(x => x.LC);
			typeConfig.HasKey(x => x.VERSION);
			typeConfig.HasKey(x => x.AU);
			typeConfig.HasKey(x => x.AUSEQ);
		}
		protected override EntitySetConfiguration<RnD.Model.EF.RndvLcAu> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RnD.Model.EF.RndvLcAu>("RndvLcAu");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RnD.Model.EF.RndvLcAu> typeConfig)
		{
			// Hiding VALUE frees its name so VALUE_MAIN can be published as VALUE; clients then
			// see VALUE_MAIN's data under VALUE and VALUE_COMPUTED's data under VALUE_TRANSLATED.
			typeConfig.Ignore(x => x.VALUE);
			typeConfig.Property(x => x.VALUE_MAIN).Name = "VALUE";
			typeConfig.Property(x => x.VALUE_COMPUTED).Name = "VALUE_TRANSLATED";

			typeConfig.Ignore(x => x.RndvLcAuLang);
			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);

			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);

		}

		#endregion Methods
	}
}
