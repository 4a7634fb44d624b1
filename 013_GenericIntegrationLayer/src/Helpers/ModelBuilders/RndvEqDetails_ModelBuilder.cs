/*
 * Adds RndvEqDetails to the OData model as an entity set keyed by EQ, VERSION and PROPERTY. Its
 * RndvEq property and history fields are hidden, and no related types are registered.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvEqDetails_ModelBuilder : ModelBuilderBase<RndvEqDetails>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEqDetails> typeConfig)
		{
			typeConfig.HasKey(x => x.EQ);
			typeConfig.HasKey(x => x.VERSION);
			// PROPERTY completes the composite key, so within one EQ and VERSION pair each row is
			// addressed by its PROPERTY value.
			typeConfig.HasKey(x => x.PROPERTY);
		}

		protected override EntitySetConfiguration<RndvEqDetails> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvEqDetails>("RndvEqDetails");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvEqDetails> typeConfig)
		{
			typeConfig.Ignore(x => x.RndvEq);
			// These history fields are dropped from the EDM and so never reach clients.
			typeConfig.Ignore(x => x.EnableHistory);
			typeConfig.Ignore(x => x.TR_SEQ);
			typeConfig.Ignore(x => x.EV_SEQ);
			typeConfig.Ignore(x => x.WHAT);
			typeConfig.Ignore(x => x.WHAT_DESCRIPTION);
		}


		protected override void BuildRelatedEntities(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
		{
		}
	}
}
