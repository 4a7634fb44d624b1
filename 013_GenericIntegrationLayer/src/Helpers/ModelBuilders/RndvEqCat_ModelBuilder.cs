/*
 * Exposes RndvEqCat as an OData entity set keyed by CATEGORY alone, hiding its RndvEq property and
 * adding no related types.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvEqCat_ModelBuilder : ModelBuilderBase<RndvEqCat>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEqCat> typeConfig)
		{
			typeConfig.HasKey(x => x.CATEGORY);
		}

		protected override EntitySetConfiguration<RndvEqCat> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvEqCat>("RndvEqCat");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvEqCat> typeConfig)
		{
			// RndvEq is the only property this builder removes from the model.
			typeConfig.Ignore(x => x.RndvEq);
		}


		protected override void BuildRelatedEntities(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
		{
		}
	}
}
