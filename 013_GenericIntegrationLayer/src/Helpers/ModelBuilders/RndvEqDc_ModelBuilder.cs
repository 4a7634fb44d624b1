/*
 * Registers the RndvEqDc entity set for OData, keyed by EQ, VERSION, DC and DC_VERSION, with its
 * RndvEq and RndvDc properties hidden.
 */
using Microsoft.AspNet.OData.Builder;
using RnD.Model.EF;

namespace GenericIntegrationLayer.Helpers.ModelBuilders
{
	public class RndvEqDc_ModelBuilder : ModelBuilderBase<RndvEqDc>
	{
		protected override void RegisterEntityKeys(EntityTypeConfiguration<RndvEqDc> typeConfig)
		{
			typeConfig.HasKey(x => x.EQ);
			typeConfig.HasKey(x => x.VERSION);
			// DC and DC_VERSION join EQ and VERSION in the key, so addressing one row takes all
			// four values.
			typeConfig.HasKey(x => x.DC);
			typeConfig.HasKey(x => x.DC_VERSION);
		}

		protected override EntitySetConfiguration<RndvEqDc> RegisterEntitySet(ODataModelBuilder builder)
		{
			return builder.EntitySet<RndvEqDc>("RndvEqDc");
		}

		protected override void IgnoreProperties(EntityTypeConfiguration<RndvEqDc> typeConfig)
		{
			typeConfig.Ignore(x => x.RndvEq);
			typeConfig.Ignore(x => x.RndvDc);
		}


		protected override void BuildRelatedEntities(Microsoft.AspNet.OData.Builder.ODataModelBuilder builder)
		{
		}
	}
}
